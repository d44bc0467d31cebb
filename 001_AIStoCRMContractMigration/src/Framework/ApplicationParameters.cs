namespace AIStoCRMContractMigration.Framework
{
    /// <summary>
    /// The database parameters the wizard pages share.
    /// </summary>
    public class ApplicationParameters
    {
        public string DatabaseServer { get; set; }

        public string DatabaseUsername { get; set; }

        public string DatabasePassword { get; set; }

        public string Database { get; set; }

        public string IntegrationName { get; set; }
    }
}
