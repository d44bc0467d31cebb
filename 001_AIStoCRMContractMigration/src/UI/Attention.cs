namespace AIStoCRMContractMigration.UI
{
    /// <summary>
    /// The wizard page before the database parameters.
    /// </summary>
    public class Attention : WizardContent
    {
        public Attention(IWizard wizard)
            : base(wizard)
        {
        }
    }
}
