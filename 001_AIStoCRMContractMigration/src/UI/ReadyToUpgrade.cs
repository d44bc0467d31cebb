namespace AIStoCRMContractMigration.UI
{
    /// <summary>
    /// The wizard page after the database parameters.
    /// </summary>
    public class ReadyToUpgrade : WizardContent
    {
        public ReadyToUpgrade(IWizard wizard)
            : base(wizard)
        {
        }
    }
}
