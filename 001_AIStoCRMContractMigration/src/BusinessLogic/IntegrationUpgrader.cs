/*
 * Base for the version-specific upgraders. Each subclass names one embedded SQL script, and
 * Upgrade runs it as a scalar query and turns the returned number into a user message. Subclasses
 * may override Upgrade to add steps after calling this one.
 */
using System;
using System.Windows.Forms;
using AIStoCRMContractMigration.Framework;
using AIStoCRMContractMigration.DataAccess;
using System.Data.SqlClient;

namespace AIStoCRMContractMigration.BusinessLogic
{
    public abstract class IntegrationUpgrader
    {
        protected SQLHelper oSQLHelper = new SQLHelper();

        protected abstract string ResourceName { get; }

        public virtual Result Upgrade(SqlConnection oSqlConnection)
        {
            int successRecord = 0;

            Result result = new Result();
            
            result = oSQLHelper.ExecuteScalarFromSQLInEmbeddedResource(oSqlConnection, ResourceName);
            
            if (!result.Succeeded)
            {
                return result;
            }
           
            // The scalar is taken as the count of linked companies, and a null scalar converts to
            // 0. For example, 3 gives "3 Companies and Accounts sucessfully linked.", while 0 or
            // less gives the no-companies message.
            successRecord = Convert.ToInt32(result.ReturnValue);

            if (successRecord < 1)
            {
                result.Message = string.Format("There were no previously linked Companies to migrate.");
            }
            else
            {
                result.Message = string.Format("{0} Companies and Accounts sucessfully linked.", successRecord);
            }

            return result;
        }
    }
}
