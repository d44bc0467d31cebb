using System.Collections.Generic;
using System.Reflection;
using AIStoCRMContractMigration;
using AIStoCRMContractMigration.BusinessLogic;
using AIStoCRMContractMigration.DataAccess;
using AIStoCRMContractMigration.Framework;
using System.Data.SqlClient;
using Xunit;

namespace AIStoCRMContractMigration.Tests
{
    /// <summary>
    /// Answers behind the connection: opening succeeds, and each embedded script (which must exist)
    /// returns the scalar given for it; a script with no answer fails as a database error does.
    /// </summary>
    class ScriptAnswers : SQLHelper
    {
        const string Prefix = "AIStoCRMContractMigration.Resources.SQL.";
        readonly Dictionary<string, object> answers = new Dictionary<string, object>();

        public ScriptAnswers Answer(string script, object value)
        {
            answers[Prefix + script + ".sql"] = value;
            return this;
        }

        public override Result OpenDatabaseConnection(SqlConnection oSqlConnection)
        {
            return new Result { Succeeded = true };
        }

        public override Result ExecuteScalarFromSQLInEmbeddedResource(SqlConnection oSqlConnection, string resourceName)
        {
            Assert.NotNull(typeof(SQLHelper).Assembly.GetManifestResourceStream(resourceName));
            object value;
            if (!answers.TryGetValue(resourceName, out value))
            {
                return new Result { Succeeded = false, Message = "Unable to read from the database table." };
            }
            return new Result { Succeeded = true, ReturnValue = value };
        }

        public static ScriptAnswers Adapter51Database()
        {
            return new ScriptAnswers()
                .Answer("SelectERPIntegrationsFromSysObjects", 1)
                .Answer("SelectCreateNewCompanyERPIntegrations", "N")
                .Answer("SelectAccountFromSysObjects", 1)
                .Answer("SelectCountFromAccount", 40)
                .Answer("SelectACompany6000AssocFromCustomTables", 1);
        }

        public IntegrationCoordinator Coordinator()
        {
            IntegrationCoordinator coordinator = new IntegrationCoordinator();
            typeof(IntegrationCoordinator).GetField("oSQLHelper", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(coordinator, this);
            return coordinator;
        }

        public IntegrationUpgrader Upgrader(IntegrationVersion version)
        {
            IntegrationUpgrader upgrader = IntegrationUpgraderFactory.Create(version);
            typeof(IntegrationUpgrader).GetField("oSQLHelper", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(upgrader, this);
            return upgrader;
        }
    }

    public class MigrationTests
    {
        [Fact]
        public void FormStartsWithItsResourcesAndUpgradeOff()
        {
            using (SQLUpgrade form = new SQLUpgrade())
            {
                Assert.NotNull(form.Icon);
                Assert.NotEmpty(form.Controls.Find("disclaimerLabel", true)[0].Text);
                Assert.False(form.Controls.Find("runSQLButton", true)[0].Enabled);
            }
        }

        [Fact]
        public void VerifyAndUpgradeStopAtTheConnectionWithoutSqlServer()
        {
            IntegrationCoordinator coordinator = new IntegrationCoordinator();
            string expected = "Could not establish a connection to the CRM database with the parameters specified. Please check the database parameters you have specified.";

            Result verify = coordinator.TestDatabaseConnection("localhost,1", "CRM", "sa", "secret");
            Result upgrade = coordinator.Upgrade("localhost,1", "CRM", "sa", "secret");

            Assert.False(verify.Succeeded);
            Assert.Equal(expected, verify.Message);
            Assert.False(upgrade.Succeeded);
            Assert.Equal(expected, upgrade.Message);
        }

        [Fact]
        public void VerifyAcceptsAnAdapter51DatabaseAndDetectsItsVersion()
        {
            IntegrationCoordinator coordinator = ScriptAnswers.Adapter51Database().Coordinator();

            Result verify = coordinator.TestDatabaseConnection("crm", "CRM", "sa", "secret");
            Result version = coordinator.DetermineAISItegrationVersion("crm", "CRM", "sa", "secret");

            Assert.True(verify.Succeeded);
            Assert.Equal("Successful connection and database verification.", verify.Message);
            Assert.True(version.Succeeded);
            Assert.Equal(IntegrationVersion.GenericAdapter51, version.ReturnValue);
        }

        [Fact]
        public void VersionFallsBackToCompanyAssociationOrFindsNoAdapter()
        {
            ScriptAnswers database = ScriptAnswers.Adapter51Database().Answer("SelectACompany6000AssocFromCustomTables", 0);

            Result noAdapter = database.Coordinator().DetermineAISItegrationVersion("crm", "CRM", "sa", "secret");
            database.Answer("SelectCompanyAssociationFromCustomTables", 1);
            Result adapter35 = database.Coordinator().DetermineAISItegrationVersion("crm", "CRM", "sa", "secret");

            Assert.False(noAdapter.Succeeded);
            Assert.Equal("The specified CRM database contains no data from any previous integration.", noAdapter.Message);
            Assert.True(adapter35.Succeeded);
            Assert.Equal(IntegrationVersion.SpecificAdapter35, adapter35.ReturnValue);
        }

        [Theory]
        [InlineData("SelectERPIntegrationsFromSysObjects", 0, "The ERPIntegrations table does not exist.")]
        [InlineData("SelectCreateNewCompanyERPIntegrations", "y", "configured to create CRM Companies for each new CRM Account")]
        [InlineData("SelectAccountFromSysObjects", 0, "The Accounts table does not exist.")]
        [InlineData("SelectCountFromAccount", 0, "The Account table has no records.")]
        public void VerifyStopsAtTheFirstFailedCheck(string script, object answer, string expected)
        {
            Result verify = ScriptAnswers.Adapter51Database().Answer(script, answer).Coordinator()
                .TestDatabaseConnection("crm", "CRM", "sa", "secret");

            Assert.False(verify.Succeeded);
            Assert.Contains(expected, verify.Message);
        }

        [Fact]
        public void FactoryChoosesTheUpgraderOfEachVersion()
        {
            Assert.IsType<SpecificAdapter35IntegrationUpgrader>(IntegrationUpgraderFactory.Create(IntegrationVersion.SpecificAdapter35));
            Assert.IsType<GenericAdapter41IntegrationUpgrader>(IntegrationUpgraderFactory.Create(IntegrationVersion.GenericAdapter41));
            Assert.IsType<GenericAdapter51IntegrationUpgrader>(IntegrationUpgraderFactory.Create(IntegrationVersion.GenericAdapter51));
            Assert.Null(IntegrationUpgraderFactory.Create(IntegrationVersion.None));
        }

        [Fact]
        public void UpgradeAfterVerifyRunsTheDetectedUpgraderOnTheConnection()
        {
            IntegrationCoordinator coordinator = ScriptAnswers.Adapter51Database().Coordinator();
            coordinator.TestDatabaseConnection("crm", "CRM", "sa", "secret");

            // The upgrader's own SQLHelper runs its script on the connection, which no server opened.
            Result upgrade = coordinator.Upgrade("crm", "CRM", "sa", "secret");

            Assert.False(upgrade.Succeeded);
            Assert.StartsWith("The SQL connection was unexpectedly closed.", upgrade.Message);
        }

        [Fact]
        public void Adapter51UpgradeReportsTheLinksAndTheLauncherPort()
        {
            Result upgrade = new ScriptAnswers()
                .Answer("Upgrade51-62", 12)
                .Answer("UpgradeFormLaunchSettings", 9091)
                .Upgrader(IntegrationVersion.GenericAdapter51).Upgrade(null);

            Assert.True(upgrade.Succeeded);
            Assert.StartsWith("12 Companies and Accounts sucessfully linked. The default port for the Sage Form Launcher has been set to 9091.", upgrade.Message);
            Assert.Equal(9091, upgrade.ReturnValue);
        }

        [Fact]
        public void Adapter35UpgradeReportsWhenNothingWasLinked()
        {
            Result upgrade = new ScriptAnswers().Answer("Upgrade35-62", 0)
                .Upgrader(IntegrationVersion.SpecificAdapter35).Upgrade(null);

            Assert.True(upgrade.Succeeded);
            Assert.Equal("There were no previously linked Companies to migrate.", upgrade.Message);
        }
    }
}
