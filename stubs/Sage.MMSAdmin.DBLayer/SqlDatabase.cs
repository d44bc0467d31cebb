// Data layer stand-in: listing the databases of a SQL Server instance (see Store.cs).
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Sage.MMSAdmin.DBLayer
{
    public enum DBKind
    {
        All = 0,
        Config = 1,
        Company = 2,
    }

    public static class SqlDatabase
    {
        /// <summary>Names of the user databases on a server.</summary>
        public static string[] GetSqlDatabases(string server, DBKind kind, bool integratedSecurity, string user, string password)
        {
            var b = new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = "master", IntegratedSecurity = integratedSecurity, Pooling = false };
            if (!integratedSecurity)
            {
                b.UserID = user ?? string.Empty;
                b.Password = password ?? string.Empty;
            }
            var names = new List<string>();
            using (var conn = new SqlConnection(b.ConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT name FROM sys.databases WHERE database_id > 4 ORDER BY name";
                    using (SqlDataReader r = cmd.ExecuteReader())
                        while (r.Read())
                            names.Add(r.GetString(0));
                }
            }
            return names.ToArray();
        }
    }
}
