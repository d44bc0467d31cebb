/*
 * Runs the inherited script upgrade, then a second embedded script for form launch settings, and
 * merges both outcomes into one result. A failure from either step is returned unchanged. The
 * combined message is built only when both steps succeed.
 */
using System;
using AIStoCRMContractMigration.Framework;
using System.Data.SqlClient;

namespace AIStoCRMContractMigration.BusinessLogic
{
    public class GenericAdapter51IntegrationUpgrader : IntegrationUpgrader
    {
        protected override string ResourceName
        {
            get { return "AIStoCRMContractMigration.Resources.SQL.Upgrade51-62.sql"; }
        }

        public override Result Upgrade(SqlConnection oSqlConnection)
        {
            Result result = new Result();

            int successCount;
                        
            string intialMessage = string.Empty;

            result = base.Upgrade(oSqlConnection);

            if (!result.Succeeded)
            {
                return result;
            }

            successCount = Convert.ToInt32(result.ReturnValue);

            // The base step's message is kept here because result is replaced by the second
            // script's result on the next call.
            intialMessage = result.Message;

            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, "AIStoCRMContractMigration.Resources.SQL.UpgradeFormLaunchSettings.sql");

            if (!result.Succeeded)
            {
                return result;
            }

            // ReturnValue now holds the scalar from the form launch script, which is reported as
            // the port. The base step's count message is put in front of it.
            result.Message = intialMessage + string.Format(" The default port for the Sage Form Launcher has been set to {0}. "
                            + "Please ensure that the Sage Task Launcher Listener on each client PC is set to listen on "
                            + "this port.", result.ReturnValue);

            return result;
        }
    }
}
