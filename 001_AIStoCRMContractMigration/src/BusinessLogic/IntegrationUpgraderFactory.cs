/*
 * Maps a detected integration version to the upgrader subclass that applies that version's SQL
 * script.
 */
using AIStoCRMContractMigration.Framework;

namespace AIStoCRMContractMigration.BusinessLogic
{
    public abstract class IntegrationUpgraderFactory
    {
        public static IntegrationUpgrader Create(IntegrationVersion version)
        {
            IntegrationVersion intVersion = version;
            switch (intVersion)
            {
                case IntegrationVersion.SpecificAdapter35:
                    return new SpecificAdapter35IntegrationUpgrader();

                case IntegrationVersion.GenericAdapter41:
                    return new GenericAdapter41IntegrationUpgrader();

                case IntegrationVersion.GenericAdapter51:
                    return new GenericAdapter51IntegrationUpgrader();

                // None and any value not listed above return null. A caller must therefore hold a
                // known version before calling Upgrade on the returned object.
                case IntegrationVersion.None:
                default:
                    return null;
            }
        }
    }
}
