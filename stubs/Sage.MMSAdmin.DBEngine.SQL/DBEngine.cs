// Stand-in for the admin framework's SQL database engine library (Sage.MMSAdmin.DBEngine.SQL):
// connection data, the database-maintenance contract, and helpers that create a database, read
// embedded scripts and run them on SQL Server batch by batch (split on GO). Called members only.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;

namespace Sage.MMSAdmin.DBEngine.SQL
{
    public class DBConnectionData
    {
        public string Server { get; set; }
        public string Database { get; set; }
        public string User { get; set; }
        public string Password { get; set; }

        public DBConnectionData(string server, string database, string user, string password)
        {
            Server = server;
            Database = database;
            User = user;
            Password = password;
        }

        public string ConnectionString
        {
            get
            {
                var b = new SqlConnectionStringBuilder { DataSource = Server ?? string.Empty, Pooling = false };
                if (!string.IsNullOrEmpty(Database))
                    b.InitialCatalog = Database;
                b.UserID = User ?? string.Empty;
                b.Password = Password ?? string.Empty;
                return b.ConnectionString;
            }
        }
    }

    /// <summary>Arguments for creating a database; products derive their own.</summary>
    public class DatabaseCreateArgs
    {
    }

    public interface IDatabaseMaintenance
    {
        void CreateDatabase(DBConnectionData connectData, DatabaseCreateArgs createArgs);
        string UpdateDatabase(DBConnectionData connectData);
        string TestDatabase(DBConnectionData connectData);
        string GetDBVersion(DBConnectionData connectData);
    }

    /// <summary>Base of the product database builders: where the site's files are.</summary>
    public abstract class DBBuilder
    {
        public string RootPath { get; set; }
    }

    public class DBSetupException : Exception
    {
        public DBSetupException(string message) : base(message) { }
        public DBSetupException(string message, Exception inner) : base(message, inner) { }
    }

    public static class DBAuth
    {
        /// <summary>An open connection to the database the data names.</summary>
        public static SqlConnection NewConnection(DBConnectionData data)
        {
            var conn = new SqlConnection(data.ConnectionString);
            conn.Open();
            return conn;
        }
    }

    public static class DBUtils
    {
        static DBConnectionData Master(DBConnectionData data)
        {
            return new DBConnectionData(data.Server, "master", data.User, data.Password);
        }

        public static void CreateDatabase(DBConnectionData data)
        {
            using (SqlConnection conn = DBAuth.NewConnection(Master(data)))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "CREATE DATABASE [" + data.Database.Replace("]", "]]") + "]";
                cmd.ExecuteNonQuery();
            }
        }

        public static bool CheckDbExists(DBConnectionData data)
        {
            using (SqlConnection conn = DBAuth.NewConnection(Master(data)))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT COUNT(*) FROM sys.databases WHERE name = @name";
                cmd.Parameters.AddWithValue("@name", data.Database);
                return Convert.ToInt32(cmd.ExecuteScalar()) > 0;
            }
        }

        public static bool CheckMMSAdminExists(DBConnectionData data)
        {
            using (SqlConnection conn = DBAuth.NewConnection(Master(data)))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT COUNT(*) FROM sys.server_principals WHERE name = @name";
                cmd.Parameters.AddWithValue("@name", data.User);
                return Convert.ToInt32(cmd.ExecuteScalar()) > 0;
            }
        }

        /// <summary>Creates a SQL login with sysadmin rights, connecting with the given administrator.</summary>
        public static void CreateMMSAdminAccount(DBConnectionData admin, string login, string password)
        {
            using (SqlConnection conn = DBAuth.NewConnection(Master(admin)))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "DECLARE @sql nvarchar(max) = N'CREATE LOGIN ' + QUOTENAME(@login) + N' WITH PASSWORD = ' + QUOTENAME(@pwd, '''') + N', CHECK_POLICY = OFF; ALTER SERVER ROLE sysadmin ADD MEMBER ' + QUOTENAME(@login); EXEC (@sql);";
                cmd.Parameters.AddWithValue("@login", login);
                cmd.Parameters.AddWithValue("@pwd", password ?? string.Empty);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>The embedded resource prefix + name, as text.</summary>
        public static string ReadSQLScriptFromResource(Assembly assembly, string scriptName, string resourcePrefix)
        {
            return ReadSQLScriptFromResource(assembly, resourcePrefix + scriptName);
        }

        public static string ReadSQLScriptFromResource(Assembly assembly, string resourceName)
        {
            using (Stream s = assembly.GetManifestResourceStream(resourceName))
            {
                if (s == null)
                    throw new DBSetupException("Script resource not found: " + resourceName);
                using (var r = new StreamReader(s, Encoding.UTF8, true))
                    return r.ReadToEnd();
            }
        }

        public static void RunSQLScript(DBConnectionData data, string script)
        {
            using (SqlConnection conn = DBAuth.NewConnection(data))
            using (SqlCommand cmd = conn.CreateCommand())
                RunSQLScript(cmd, script);
        }

        /// <summary>Runs each batch of the script (batches are separated by lines holding only GO).</summary>
        public static void RunSQLScript(SqlCommand cmd, string script)
        {
            foreach (string batch in SplitBatches(script))
            {
                cmd.CommandText = batch;
                cmd.ExecuteNonQuery();
            }
        }

        public static List<string> SplitBatches(string script)
        {
            var batches = new List<string>();
            foreach (string part in Regex.Split(script ?? string.Empty, @"^\s*GO\s*(?:--.*)?$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                if (part.Trim().Length > 0)
                    batches.Add(part.Trim());
            return batches;
        }
    }
}
