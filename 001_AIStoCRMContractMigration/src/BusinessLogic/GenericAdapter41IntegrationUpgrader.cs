/*
 * Gives the shared upgrade routine in the base upgrader the name of the embedded SQL script to
 * run, and adds no other behaviour.
 */
using AIStoCRMContractMigration.Framework;

namespace AIStoCRMContractMigration.BusinessLogic
{
    public class GenericAdapter41IntegrationUpgrader : IntegrationUpgrader
    {
        protected override string ResourceName
        {
            get { return "AIStoCRMContractMigration.SQL.upgrade41-51SQL.txt"; }
        }
    }
}
