namespace AIStoCRMContractMigration.Framework
{
    /// <summary>
    /// Enum for integration version.
    /// </summary>
    public enum IntegrationVersion
    {
        /// <summary>The default value.</summary>
        None = 0,

        /// <summary>Signifies specific adapter 3.5.</summary>
        SpecificAdapter35 = 1,

        /// <summary>Signifies generic adapter 4.1.</summary>
        GenericAdapter41 = 2,

        /// <summary>Signifies generic adapter 5.1.</summary>
        GenericAdapter51 = 3
    }
}
