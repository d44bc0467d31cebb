using AIStoCRMContractMigration.Framework;

namespace AIStoCRMContractMigration.BusinessLogic
{
    /// <summary>
    /// Upgrader for a 3.5 specific adapter: its script links the companies of the CompanyAssociation
    /// table.
    /// </summary>
    public class SpecificAdapter35IntegrationUpgrader : IntegrationUpgrader
    {
        protected override string ResourceName
        {
            get { return "AIStoCRMContractMigration.Resources.SQL.Upgrade35-62.sql"; }
        }
    }
}
