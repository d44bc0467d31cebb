using System;
using System.Windows.Forms;
using AIStoCRMContractMigration.Framework;
using AIStoCRMContractMigration.DataAccess;
using System.Data.SqlClient;

namespace AIStoCRMContractMigration.BusinessLogic
{
    /// <summary>
    /// Application interface.  Exposes all methods for the UI to consume without knowing the backend database.
    /// </summary>
    public class IntegrationCoordinator
    {
        #region Private Members

        private SQLHelper oSQLHelper = new SQLHelper();
        /// <summary>
        /// Also used as a marker: callers compare Message to this text to tell a missing
        /// ACompanyAssoc6000 table apart from other failures.
        /// </summary>
        private const string TABLE_ACOMPANYASSOC_NOT_FOUND = "Table ACompanyAssoc6000 does not exist.";
        /// <summary>
        /// Set only by TestDatabaseConnection or DetermineAISItegrationVersion. Upgrade depends on
        /// it, so one of those must run first on the same instance.
        /// </summary>
        private IntegrationVersion currentIntegration;

        #endregion

        #region Private Methods

        /// <summary>
        /// Verifies the database contains an expected ERPIntegration table
        /// </summary>
        /// <param name="oSqlConnection">An open database connection</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        protected Result VerifyIntegrationERPIntegrationsTableExists(SqlConnection oSqlConnection)
        {
            // The script is expected to return a count of matching tables; less than 1 means the
            // table is missing.
            int successRecord = 0;
            string filePath = string.Empty;
            Result result = new Result();

            filePath = "AIStoCRMContractMigration.Resources.SQL.SelectERPIntegrationsFromSysObjects.sql";

            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, filePath);

            // The query result is not checked for failure before conversion, so any failure is
            // reported as a missing table.
            successRecord = Convert.ToInt32(result.ReturnValue);

            if (successRecord < 1)
            {
                result.Succeeded = false;
                result.Message = "This is not a valid database for Sage 200 CRM version 6.2 or above. The ERPIntegrations table does not exist. Have you configured the integration?";
            }
            else
            {
                result.Succeeded = true;
            }

            return result;
        }

        /// <summary>
        /// Verifies the database is configured not to create unecessary new companies based on existing accounts
        /// </summary>
        /// <param name="oSqlConnection">An open database connection</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        protected Result VerifyIntegrationSettingCreateNewCompanyForEachAccount(SqlConnection oSqlConnection)
        {
            string recordValue = string.Empty;
            string filePath = string.Empty;
            Result result = new Result();

            filePath = "AIStoCRMContractMigration.Resources.SQL.SelectCreateNewCompanyERPIntegrations.sql";

            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, filePath);
            
            if (!result.Succeeded)
            {
                return result;
            }

            // A failed query returns above; a "Y" setting (any case) stops the migration, since
            // companies may already have been created from accounts.
            recordValue = result.ReturnValue.ToString();

            if (recordValue.ToUpper() == "Y")
            {
                result.Succeeded = false;
                result.Message = "The CRM integration is configured to create CRM Companies for each new CRM Account. "
                                 + "To link existing AIS associations you must not have already created Companies from Accounts. "
                                 + "Please review the Company / Account associations that exist in Sage 200 CRM. "
                                 + "You may need to delete the new Companies that have been created. "
                                 + "If you wish to continue, change the CRM integration setting to \"No\" and run this application again.";
            }
            else
            {
                result.Succeeded = true;
            }

            return result;
        }

        /// <summary>
        /// Verifies the Account table exists in the expected database
        /// </summary>
        /// <param name="oSqlConnection">An open database connection</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        protected Result VerifyIntegrationAccountTableExists(SqlConnection oSqlConnection)
        {
            int successRecord = 0;
            string filePath = string.Empty;
            Result result = new Result();

            filePath = "AIStoCRMContractMigration.Resources.SQL.SelectAccountFromSysObjects.sql";

            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, filePath);
            
            // The script's scalar is taken as a count; less than 1 means the Account table is
            // missing.
            successRecord = Convert.ToInt32(result.ReturnValue);

            if (successRecord < 1)
            {
                result.Succeeded = false;
                result.Message = "This is not a valid database for Sage 200 CRM version 6.2 or above. The Accounts table does not exist. Have you configured the integration?";
            }
            else
            {
                result.Succeeded = true;
            }

            return result;
        }

        /// <summary>
        /// Verifies that Account records exist from previous integrations exist in the Account table
        /// </summary>
        /// <param name="oSqlConnection">An open database connection</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        protected Result VerifyIntegrationAccountTableContainsData(SqlConnection oSqlConnection)
        {
            int successRecord = 0;
            string filePath = string.Empty;
            Result result = new Result();

            filePath = "AIStoCRMContractMigration.Resources.SQL.SelectCountFromAccount.sql";

            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, filePath);

            // A count of zero records fails the check, since there would be nothing to link.
            successRecord = Convert.ToInt32(result.ReturnValue);

            if (successRecord < 1)
            {
                result.Succeeded = false;
                result.Message = "The Account table has no records. There are no Accounts to associate.";
            }
            else
            {
                result.Succeeded = true;
            }

            return result;
        }

        /// <summary>
        /// Verifies the Custom Tables Table ACompanyAssoc6000 exits from the previous integration
        /// </summary>
        /// <param name="oSqlConnection">An open database connection</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        protected Result VerifyIntegrationACompanyAssoc6000TableExists(SqlConnection oSqlConnection)
        {
            int successRecord = 0;
            string filePath = string.Empty;
            Result result = new Result();

            filePath = "AIStoCRMContractMigration.Resources.SQL.SelectACompany6000AssocFromCustomTables.sql";

            // The message is set to the constant only when the count is below 1, so callers can
            // tell this case apart by its text.
            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, filePath);

            successRecord = Convert.ToInt32(result.ReturnValue);

            if (successRecord < 1)
            {
                result.Succeeded = false;
                result.Message = TABLE_ACOMPANYASSOC_NOT_FOUND;
            }
            else
            {
                result.Succeeded = true;
            }

            return result;
        }

        /// <summary>
        /// Verifies the Custom Tables Table CompanyAssociation exits from the previous integration
        /// </summary>
        /// <param name="oSqlConnection">An open database connection</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        protected Result VerifyIntegrationCompanyAssociationTableExists(SqlConnection oSqlConnection)
        {
            int successRecord = 0;
            string filePath = string.Empty;
            Result result = new Result();

            filePath = "AIStoCRMContractMigration.Resources.SQL.SelectCompanyAssociationFromCustomTables.sql";

            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, filePath);

            successRecord = Convert.ToInt32(result.ReturnValue);

            if (successRecord < 1)
            {
                result.Succeeded = false;
                // Reached only when neither association table exists, so the database holds no
                // data from an older adapter.
                result.Message = "The specified CRM database contains no data from any previous integration.";   
            }
            else
            {
                result.Succeeded = true;
            }

            return result;

        }

        #endregion Private Methods

        #region Public Methods

        /// <summary>
        /// Calls the necessary methods to determine if the database connection can be made and verifies the database type
        /// </summary>
        /// <param name="server">The server address for the database</param>
        /// <param name="database">The name of the database</param>
        /// <param name="username">The username</param>
        /// <param name="password">The password</param>
        /// <returns>True if connection successful</returns>
        public Result TestDatabaseConnection(string server, string database, string username, string password)
        {
            Result result = new Result();

            string connectionString = string.Empty;
            
            // Each public method opens its own connection, and the using block disposes it when
            // the method returns.
            connectionString = oSQLHelper.GetConnectionString(server, database, username, password);

            using (SqlConnection oSqlConnection = new SqlConnection(connectionString))
            {
                result = oSQLHelper.OpenDatabaseConnection(oSqlConnection);

                if (!result.Succeeded)
                {
                    return result;
                }

                // Checks run in order and stop at the first failure: integration table, company
                // setting, Account table, then the association tables.
                result = VerifyIntegrationERPIntegrationsTableExists(oSqlConnection);

                if (!result.Succeeded)
                {
                    return result;
                }

                // This setting is read from ERPIntegrations, which is why the table check must
                // come first.
                result = VerifyIntegrationSettingCreateNewCompanyForEachAccount(oSqlConnection);

                if (!result.Succeeded)
                {
                    return result;
                }

                result = VerifyIntegrationAccountTableExists(oSqlConnection);

                if (!result.Succeeded)
                {
                    return result;
                }

                result = VerifyIntegrationAccountTableContainsData(oSqlConnection);

                if (!result.Succeeded)
                {
                    return result;
                }

                result = VerifyIntegrationACompanyAssoc6000TableExists(oSqlConnection);

                if (!result.Succeeded)
                {
                    // A missing ACompanyAssoc6000 table falls back to the CompanyAssociation
                    // check; any other failure is returned as is.
                    if (result.Message == TABLE_ACOMPANYASSOC_NOT_FOUND)
                    {
                        result = VerifyIntegrationCompanyAssociationTableExists(oSqlConnection);

                        if (!result.Succeeded)
                        {
                            return result;
                        }

                        currentIntegration = IntegrationVersion.SpecificAdapter35;
                    }
                    else
                    {
                        return result;
                    }
                }
                else
                {
                    // The ACompanyAssoc6000 branch records the 5.1 version; the fallback
                    // branch records the 3.5 version.
                    currentIntegration = IntegrationVersion.GenericAdapter51;
                }
            }

            // Replaces the message of whichever check ran last with a generic success message.
            result.Succeeded = true;
            result.Message = "Successful connection and database verification.";
            return result;
        }

        /// <summary>
        /// Determines the version of the deteceted AIS Adapter integration.
        /// </summary>
        /// <remarks>
        /// The version of the Adapter can be deducted using already known information about specific tables.<br />
        /// TestDatabaseConnection() must first be called to ensure the database is valid and connection can be made.
        /// </remarks>
        /// <param name="server">The server address for the database</param>
        /// <param name="database">The name of the database</param>
        /// <param name="username">The username</param>
        /// <param name="password">The password</param>
        /// <returns>True if connection successful</returns>
        public Result DetermineAISItegrationVersion(string server, string database, string username, string password)
        {
            Result result = new Result();
            
            string connectionString = string.Empty;

            connectionString = oSQLHelper.GetConnectionString(server, database, username, password);

            using (SqlConnection oSqlConnection = new SqlConnection(connectionString))
            {
                result = oSQLHelper.OpenDatabaseConnection(oSqlConnection);
                if (!result.Succeeded)
                {
                    return result;
                }

                // ACompanyAssoc6000 marks a 5.1 adapter; without it, CompanyAssociation marks a
                // 3.5 adapter. The 4.1 version is never detected here.
                result = VerifyIntegrationACompanyAssoc6000TableExists(oSqlConnection);
                if (result.Succeeded)
                {
                    // ReturnValue now holds the version instead of the table count, and the same
                    // value is stored for Upgrade.
                    result.ReturnValue = IntegrationVersion.GenericAdapter51;
                    currentIntegration = (IntegrationVersion)result.ReturnValue;
                    return result;
                }
                else
                {
                    if (result.Message == TABLE_ACOMPANYASSOC_NOT_FOUND)
                    {
                        result = VerifyIntegrationCompanyAssociationTableExists(oSqlConnection);
                        if (!result.Succeeded)
                        {
                            return result;
                        }
                        else
                        {
                            result.ReturnValue = IntegrationVersion.SpecificAdapter35;
                            currentIntegration = (IntegrationVersion)result.ReturnValue;
                            return result;
                        }
                    }
                    else
                    {
                        return result;
                    }
                }
            }
        }

        /// <summary>
        /// Performs the upgrade on the expected database
        /// </summary>
        /// <param name="server">The server address for the database</param>
        /// <param name="database">The name of the database</param>
        /// <param name="username">The username</param>
        /// <param name="password">The password</param>
        /// <returns>A Result class that contains a Return Value and Success flag</returns>
        /// <exception>An exception of type "System.NullReferenceException" is thrown when you have not determined the integration version prior to calling this method. <br />
        /// Ensure you have called the method "DetermineAISItegrationVersion"</exception>
        public AIStoCRMContractMigration.Framework.Result Upgrade(string server, string database, string username, string password)
        {
            Result result = new Result();

            IntegrationUpgrader upgrader = null;

            string connectionString;

            connectionString = oSQLHelper.GetConnectionString(server, database, username, password);

            using (SqlConnection oSqlConnection = new SqlConnection(connectionString))
            {

                result = oSQLHelper.OpenDatabaseConnection(oSqlConnection);

                if (!result.Succeeded)
                {
                    return result;
                }

                // Create returns null for None, so the upgrade depends on a version having been
                // detected earlier.
                upgrader = IntegrationUpgraderFactory.Create(currentIntegration);

                result = upgrader.Upgrade(oSqlConnection);
            }

            return result;
        }
        #endregion Public Methods


    }
}
