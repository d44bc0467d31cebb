/*
 * Wraps SQL Server access so that each failure becomes a Result object instead of an exception: a
 * success flag, a message for the user, optional exception text in AdditionalDetail, and a
 * ReturnValue. GetConnectionString builds connection strings from the server, database and
 * credentials. OpenDatabaseConnection opens a connection the caller supplies and sorts failures
 * into messages. GetDatabases combines the two to list database names.
 * ExecuteScalarFromSQLInEmbeddedResource loads SQL text from a resource and runs it on a
 * connection the caller has already opened and still owns.
 */
namespace AIStoCRMContractMigration.DataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using AIStoCRMContractMigration.Framework;

    /// <summary>Helper class to deal with SQL database connections.</summary>
    public class SQLHelper
    {
        /// <summary>Executes the scalar from SQL in embedded resource.</summary>
        /// <param name="oSqlConnection">The o SQL connection.</param>
        /// <param name="resourceName">The o resource.</param>
        /// <returns>The output.</returns>
        public virtual Result ExecuteScalarFromSQLInEmbeddedResource(SqlConnection oSqlConnection, string resourceName)
        {
            object outputValue = null;
            string strSQL = string.Empty;
            Result result = new Result();
            SqlCommand oSqlCommand = null;

            // read SQL from resource
            try
            {
                // Any exception while loading the resource becomes a failed Result, so no command
                // is built or run when the SQL text cannot be loaded.
                strSQL = new ResourceHelper().GetFromResources(resourceName);
            }
            catch
            {
                result.Succeeded = false;
                result.Message = String.Format(
                    "Unable to read from embedded resource \"{0}\". This is an internal application error. Please contact Contoso Support.",
                    resourceName);
                return result;
            }

            oSqlCommand = new SqlCommand(strSQL, oSqlConnection);
            // The timeout is in seconds, so the query may run for up to five minutes. An expired
            // timeout surfaces as a SqlException and is reported by the first catch below.
            oSqlCommand.CommandTimeout = 300;
            try
            {
                // ExecuteScalar returns the first column of the first row. Null means the query
                // returned no rows, which is reported as no integrations found. A database NULL
                // comes back as DBNull rather than null, so it passes through as ReturnValue.
                outputValue = oSqlCommand.ExecuteScalar();
                if (outputValue   == null)
                {
                    result.Succeeded = false;
                    result.Message = String.Format(
                        "No integrations can be found in the selected CRM database. Please check you have an integration to upgrade.",
                        resourceName);
                    return result;
                }
            }
            catch (SqlException ex)
            {
                result.Succeeded = false;
                result.Message = String.Format(
                    "Unable to read from the database table. You may need to stop the CRM applications and/or restart SQL Server.");
                result.AdditionalDetail = ex.Message;
                return result;
            }
            catch (InvalidOperationException ex2)
            {
                result.Succeeded = false;
                result.Message = String.Format(
                    "The SQL connection was unexpectedly closed. Please check the database parameters you have specified.");
                result.AdditionalDetail = ex2.Message;
                return result;
            }

            if (outputValue == null)
            {
                result.Succeeded = false;
                result.Message = String.Format(
                    "Unexpectedly received null from database running SQL command from resource \"{0}\". This is an internal application error. Please contact Contoso Support.",
                    resourceName);
                return result;
            }

            result.Succeeded = true;
            // The raw scalar object is stored uncast, so callers must know the type the resource's
            // query returns.
            result.ReturnValue = outputValue;
            return result;
        }

        /// <summary>Retrieves a list of databases.</summary>
        /// <param name="server">The server</param>
        /// <param name="username">The user name.</param>
        /// <param name="password">The password.</param>
        /// <returns>The output.</returns>
        public Result GetDatabases(string server, string username, string password)
        {
            Result result = new Result();
            List<string> databases = new List<string>();
            // The connection is created for this call only, and the using block disposes it on
            // every path, including the early return when opening fails.
            string connectionString = GetConnectionString(server, string.Empty, username, password);
            using (SqlConnection oSqlConnection = new SqlConnection(connectionString))
            {
                // The Result from opening is reused. On success it already has Succeeded set to
                // true and then carries the database list, and on failure it is returned
                // unchanged.
                result = this.OpenDatabaseConnection(oSqlConnection);
                if (!result.Succeeded)
                {
                        return result;
                }

                SqlCommand oSqlCommand = new SqlCommand();
                oSqlCommand.Connection = oSqlConnection;
                oSqlCommand.CommandType = System.Data.CommandType.StoredProcedure;
                // The sp_databases system procedure returns one row per database with the name in
                // column 0. Exceptions from running it are not caught here and reach the caller.
                oSqlCommand.CommandText = "sp_databases";
                SqlDataReader oSqlDataReader = oSqlCommand.ExecuteReader();
                while (oSqlDataReader.Read())
                {
                    databases.Add(oSqlDataReader.GetString(0));
                }
            }

            result.ReturnValue = databases;
            return result;
        }

        /// <summary>Gets the connection string.</summary>
        /// <param name="server">The server.</param>
        /// <param name="database">The database.</param>
        /// <param name="username">The user name.</param>
        /// <param name="password">The password.</param>
        /// <returns>The output</returns>
        public string GetConnectionString(string server, string database, string username, string password)
        {
            string outputValue = string.Empty;

            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            // Each null argument becomes an empty string, so the builder's property setters never
            // receive null.
            builder.DataSource = server ?? string.Empty;
            builder.UserID = username ?? string.Empty;
            builder.Password = password ?? string.Empty;
            builder.InitialCatalog = database ?? string.Empty;
            // The builder quotes values as needed, so a password containing a semicolon or an
            // equals sign does not corrupt the resulting string.
            outputValue = builder.ConnectionString;

            return outputValue;
        }

        /// <summary>Opens a SQL connection.</summary>
        /// <param name="oSqlConnection">The oSQL connection.</param>
        /// <returns>The output.</returns>
        public virtual Result OpenDatabaseConnection(SqlConnection oSqlConnection)
        {
            Result result = new Result();
            try
            {
                // Open throws InvalidOperationException for misuse, such as a connection that is
                // already open, and SqlException for server, network or login failures. Each
                // branch below maps one of these to a Result.
                oSqlConnection.Open();
            }
            catch (InvalidOperationException ex)
            {
                result.Succeeded = false;
                result.Message = String.Format(
                    "Could not establish a connection to the CRM database with the parameters specified. Please check the database parameters you have specified.");
                result.AdditionalDetail = ex.Message;
                return result;
            }
            catch (SqlException ex2)
            {
                result.Succeeded = false;

                // Error 18488 implies password expired("The password of the account has expired.");
                // Error 18487 implies password reset required("The password of the account must be reset.");
                if(ex2.Number == 18487 || ex2.Number == 18488)
                {
                    result.Message = String.Format(
               "Could not establish a connection to the CRM database with the parameters specified. The password has expired or must be reset.");                    
                }
                else
                {
                     result.Message = String.Format(
                    "Could not establish a connection to the CRM database with the parameters specified. Please check the database parameters you have specified.");
                }

                result.AdditionalDetail = ex2.Message;
                return result;
            }

            // Succeeded is set explicitly here because the caller reads only this flag before
            // using the connection.
            result.Succeeded = true;
            return result;
        }
    }
}
