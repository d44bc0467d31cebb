using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using Sage.MMSAdmin.AddOnPackager;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.Alerts;
using Sage.MMSAdmin.DBSchema.AddOns;
using Sage.MMSAdmin.DBSchema.InformationManagement;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Payments;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using Xunit;

namespace Sage.MMSAdmin.WebService.Tests
{
    public class SiteJobsTests
    {
        [Fact]
        public void FeatureWithTargetAppearsInTheFeatureTree()
        {
            Service admin = AdminSession.Open();
            var groups = new FeatureGroupList();
            groups.tblFeatureGroup.Rows.Add(0, "Sales", 0);
            LockingInfo info;
            int groupId = admin.FeatureGroupAdd(groups, out info);
            int featureId = admin.FeatureAdd("Invoices", Guid.NewGuid().ToString(), groupId, FeatureSourceEnum.Manual, out info);
            Assert.True(featureId > 0);

            var targets = new TargetList();
            var t = targets.tblFeatureTarget.NewtblFeatureTargetRow();
            t.FeatureTargetID = 0;
            t.FeatureTargetFeatureID = featureId;
            t.FeatureTargetGUID = Guid.NewGuid().ToString();
            t.FeatureTargetName = "Enter invoice";
            t.FeatureTargetAction = "Sales.Invoice";
            t.FeatureTargetLauncher = "Desktop";
            t.FeatureTargetFeatureTargetType = (int)TargetType.Form;
            targets.tblFeatureTarget.AddtblFeatureTargetRow(t);
            Assert.True(admin.TargetAdd(targets, out info) > 0);

            var tree = FeatureTreeData.NewMerged(admin.FeatureGetFeatureTreeData());
            var feature = tree.tblFeature.FindByFeatureID(featureId);
            Assert.Equal(new[] { groupId }, feature.FeatureGroupsIDs);
            Assert.Contains(tree.tblFeatureTarget, x => x.FeatureTargetFeatureID == featureId && x.FeatureTargetName == "Enter invoice");
            Assert.Contains("Desktop", admin.FeatureLaunchersList());
        }

        internal static byte[] Package(string guid, string version, string fileName = "addon.htm")
        {
            var manifest = new Manifest
            {
                Guid = guid,
                Name = "Test add-on",
                Version = version,
                Author = "Tests",
                Description = "An add-on made by the tests",
                CreationDate = "2024-01-31",
                DefinesFeatures = new List<Feature>
                {
                    new Feature { Guid = guid.Substring(0, 30) + "ffffff", Name = "Add-on feature", GroupPath = "Add-ons", Targets = new List<Target>
                    {
                        new Target { Guid = Guid.NewGuid().ToString(), Name = "Add-on page", Type = TargetType.Web, Action = "addon.htm" },
                    } },
                },
                Files = new List<Sage.MMSAdmin.ManifestSchema.File> { new Sage.MMSAdmin.ManifestSchema.File { Path = fileName, Type = FileType.Doc } },
            };
            return AddOnTools.CreatePackage(manifest, new Dictionary<string, byte[]> { { fileName, Encoding.UTF8.GetBytes("<html>add-on</html>") } });
        }

        [Fact]
        public void AddOnInstallsAsATaskAndDeploysItsFiles()
        {
            Service admin = AdminSession.Open();
            string guid = Guid.NewGuid().ToString();
            byte[] package = Package(guid, "1.0.0");
            using (var file = new AddOnFile(package))
                Assert.NotNull(admin.AddOnInstallationConflicts(file.GetFile("Manifest.xml")));

            Guid task = Guid.NewGuid();
            admin.AddOnInstall(task.ToString(), package, null);
            Assert.Null(admin.ResultInfoHeader);
            var status = AdminSession.WaitForTask(admin, null, task);
            Assert.True(status.TaskStatus == AsyncTaskStatus.Succeeded, status.IsTaskMessageNull() ? "" : status.TaskMessage);

            Assert.True(admin.CheckIfAddOnInstalled(guid));
            var listed = AddOn.NewMerged(admin.AddOnGetList());
            Assert.Contains(listed.tblAddOn, a => a.AddOnGuid == guid && a.AddOnVersion == "1.0.0");
            Assert.Equal("Test add-on", admin.AddOnGetManifestByGuid(guid).DocumentElement["Name"].InnerText);
            Assert.Equal("<html>add-on</html>", System.IO.File.ReadAllText(Path.Combine(ServerConfigHelper.CyraliaSite, "Layouts", "addon.htm")));

            // Another add-on that ships the same file conflicts with this one.
            string other = Guid.NewGuid().ToString();
            using (var file = new AddOnFile(Package(other, "1.0.0")))
            {
                var conflicts = FileNameConflicts.NewMerged(admin.AddOnInstallationConflicts(file.GetFile("Manifest.xml")));
                Assert.Contains(conflicts.Conflicts, c => c.FileName.EndsWith("addon.htm") && c.Allowed == 0);
            }

            // The same version again is refused by the task.
            Guid again = Guid.NewGuid();
            admin.AddOnInstall(again.ToString(), package, null);
            var refused = AdminSession.WaitForTask(admin, null, again);
            Assert.Equal(AsyncTaskStatus.Failed, refused.TaskStatus);
            Assert.Contains("AddonAlreadyInstalled", refused.TaskMessage);

            int id = listed.tblAddOn.First(a => a.AddOnGuid == guid).AddOnID;
            Guid removal = Guid.NewGuid();
            admin.AddOnUninstall(removal.ToString(), id, null);
            Assert.Equal(AsyncTaskStatus.Succeeded, AdminSession.WaitForTask(admin, null, removal).TaskStatus);
            Assert.False(admin.CheckIfAddOnInstalled(guid));
            Assert.False(System.IO.File.Exists(Path.Combine(ServerConfigHelper.CyraliaSite, "Layouts", "addon.htm")));
        }

        [Fact]
        public void AddOnWithABrokenObjectStoreScriptFailsAndSavesNoPartialMerge()
        {
            Service admin = AdminSession.Open();
            string common = Path.Combine(ServerConfigHelper.CyraliaSite, "Customisations", "Common");
            Directory.CreateDirectory(common);
            string merged = Path.Combine(common, "SageObjectStoreMerged.AddIn");
            var manifest = new Manifest
            {
                Guid = Guid.NewGuid().ToString(), Name = "Object store add-on", Version = "1.0.0", CreationDate = "2024-01-31",
                Files = new List<Sage.MMSAdmin.ManifestSchema.File>
                {
                    new Sage.MMSAdmin.ManifestSchema.File { Path = "good.AddIn", Type = FileType.ObjectStore },
                    new Sage.MMSAdmin.ManifestSchema.File { Path = "broken.AddIn", Type = FileType.ObjectStore },
                },
            };
            byte[] package = AddOnTools.CreatePackage(manifest, new Dictionary<string, byte[]>
            {
                { "good.AddIn", Encoding.UTF8.GetBytes("<ObjectStore><Entity Name=\"Good\"/></ObjectStore>") },
                { "broken.AddIn", Encoding.UTF8.GetBytes("<ObjectStore><Entity Name=\"Broken\">") },
            });

            Guid task = Guid.NewGuid();
            admin.AddOnInstall(task.ToString(), package, null);
            var status = AdminSession.WaitForTask(admin, null, task);
            Assert.Equal(AsyncTaskStatus.Failed, status.TaskStatus);
            Assert.Contains("AddOnInstallationError", status.TaskMessage);
            Assert.False(System.IO.File.Exists(merged));

            int id = AddOn.NewMerged(admin.AddOnGetList()).tblAddOn.First(a => a.AddOnGuid == manifest.Guid).AddOnID;
            Guid removal = Guid.NewGuid();
            admin.AddOnUninstall(removal.ToString(), id, null);
            Assert.Equal(AsyncTaskStatus.Succeeded, AdminSession.WaitForTask(admin, null, removal).TaskStatus);
        }

        [Fact]
        public void DependencyOnAnInstalledAddOnIsMetByAWildcardVersion()
        {
            Service admin = AdminSession.Open();
            string guid = Guid.NewGuid().ToString();
            Guid task = Guid.NewGuid();
            admin.AddOnInstall(task.ToString(), Package(guid, "1.2.0", guid + ".htm"), null);
            Assert.Equal(AsyncTaskStatus.Succeeded, AdminSession.WaitForTask(admin, null, task).TaskStatus);

            var manifest = new Manifest
            {
                Guid = Guid.NewGuid().ToString(), Name = "Dependent add-on", Version = "1.0.0", CreationDate = "2024-01-31",
                RequiresApplications = new List<Dependency> { new Dependency { Type = DependencyType.AddOn, Guid = guid, Versions = new List<string> { "1.*" } } },
            };
            using (var file = new AddOnFile(AddOnTools.CreatePackage(manifest, null)))
                Assert.Empty(RequirementConflicts.NewMerged(admin.AddOnInstallationConflicts(file.GetFile("Manifest.xml"))).Requires);
        }

        [Fact]
        public void AlertAndPublisherSettingsAreStoredAndReadBack()
        {
            Service admin = AdminSession.Open();
            var alerts = new AlertsList();
            alerts.tblAlertConfiguration.Rows.Add(0, "Backup check", "BackupPlugin", null, 1);
            int alertId = admin.AlertAdd(alerts);
            Assert.True(alertId > 0);
            var edit = AlertForEdit.NewMerged(admin.AlertGetAlertForEditByID(alertId));
            edit.tblAlertEmail.Rows.Add(alertId, "ops@example.test");
            admin.AlertUpdateNotification(edit);
            Assert.Single(AlertForEdit.NewMerged(admin.AlertGetAlertForEditByID(alertId)).tblAlertEmail);

            admin.AlertUpdatePublisherProperties("mailer", "secret", "127.0.0.1", 2525, 60, 300, "alerts@example.test", false);
            AlertConfig.PublisherConfig config = admin.GetPublisherConfiguration();
            Assert.Equal("127.0.0.1", config.SMTPHost);
            Assert.Equal("2525", config.SMTPPort);
            Assert.Equal("False", config.SMTPClientUseSSL);
            // A client that has not logged on is not given the stored mail password.
            Assert.Null(new Service().GetPublisherConfiguration().SMTPPassword);
        }

        [Fact]
        public void ParametersAreUpdatedByName()
        {
            Service admin = AdminSession.Open();
            var ds = new ParametersList();
            ds.tblParameters.Rows.Add("ReportServer", "http://127.0.0.1/reports");
            admin.ParametersUpdate(ds);
            var list = ParametersList.NewMerged(admin.ParametersGetList());
            Assert.Equal("http://127.0.0.1/reports", list.tblParameters.FindByParameterName("ReportServer").ParameterValue);
        }

        [Fact]
        public void PaymentConfigurationIsAssignedToACompany()
        {
            Service admin = AdminSession.Open();
            var company = new Company();
            company.tblCompany.Rows.Add(0, "Payments Ltd");
            int companyId = admin.CompanyAdd(company).ID;

            var pay = new PaymentConfiguration();
            var row = pay.tblPaymentConfiguration.NewtblPaymentConfigurationRow();
            row.PaymentConfigurationID = 0;
            row.PaymentConfigurationName = "Card payments";
            row.PaymentConfigurationType = "Protx";
            row.PaymentConfigurationVendorName = "vendor1";
            row.PaymentConfigurationIsLive = 0;
            pay.tblPaymentConfiguration.AddtblPaymentConfigurationRow(row);
            int payId = admin.PaymentsAdd(pay).ID;
            admin.PaymentsCompanyAssignmentUpdate(payId, companyId);

            var selected = PaymentConfiguration.NewMerged(admin.PaymentsGetListWithSelectedConfiguration(companyId));
            Assert.Contains(selected.tblPaymentCompany, l => l.PaymentCompanyPaymentConfigurationID == payId);
            var provider = new CyraliaPaymentProviderConfigurationService { LogonInfoHeader = AdminSession.Open().LogonInfoHeader };
            Assert.Equal("vendor1", provider.GetVendorName(companyId));
            Assert.False(provider.IsLiveAccount(companyId));

            // The provider named by the configuration is the plugin in the site's plugin folder.
            string plugins = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", "Plugins");
            Directory.CreateDirectory(plugins);
            System.IO.File.Copy(typeof(Sage.MMSAdmin.OnlinePayment.Protx.ProtxPaymentProviderPlugin).Assembly.Location, Path.Combine(plugins, "Sage.MMSAdmin.OnlinePayment.Protx.dll"), true);
            // The plugin's own settings (Sage.MMSAdmin.OnlinePayment.Protx.dll.config) ship beside it and in bin/Plugins.
            Assert.Contains("Protx", admin.PaymentsGetTypes());
            Assert.Equal("http://127.0.0.1:9/gateway", provider.GetPaymentURLByTransactionType(companyId, "REFUND").ServiceURL);
            Assert.Equal(8, provider.GetPaymentProviderURLs(companyId).VendorURLs.Length);
        }

        [Fact]
        public void DataSourceAndModelAreAddedForInformationManagement()
        {
            Service admin = AdminSession.Open();
            var source = new DataSourceForEdit();
            var connection = source.tblConnectionInfo.NewtblConnectionInfoRow();
            connection.ConnectionInfoType = "SQL Server";
            connection.ConnectionInfoParameters = "Data Source=localhost";
            source.tblConnectionInfo.AddtblConnectionInfoRow(connection);
            var s = source.tblDataSource.NewtblDataSourceRow();
            s.DataSourceID = 0;
            s.DataSourceName = "Sales data";
            s.DataSourceUseCompanyConnectionString = 0;
            s.DataSourceDefaultConnectionInfoID = connection.ConnectionInfoID;
            source.tblDataSource.AddtblDataSourceRow(s);
            int sourceId = admin.IMAddDataSource(source).ID;

            var models = new ModelList();
            models.tblModel.Rows.Add(0, "Sales model", "", 1, sourceId);
            Assert.NotNull(admin.IMAddModel(models));
            Assert.Contains(ModelList.NewMerged(admin.IMGetListOfModels()).tblModel, m => m.ModelName == "Sales model" && m.ModelDataSourceID == sourceId);
            var edit = DataSourceForEdit.NewMerged(admin.IMGetDataSourceForEdit(sourceId));
            Assert.Equal("Data Source=localhost", edit.tblConnectionInfo[0].ConnectionInfoParameters);
        }

        [Fact]
        public void SiteStatusShowsTheRefusedLicence()
        {
            VersionInfo configVersion, serviceVersion;
            SiteState state = new Service().SiteStatus(out configVersion, out serviceVersion);
            Assert.True(state.HasFlag(SiteState.NoConfigFile));
            Assert.Equal(12, serviceVersion.Major);
            Assert.False(new Service().IsAppRegistered());
            string msg;
            Assert.Equal(Sage.MMSAdmin.Licensing.ValidationErrors.InvalidCode, new Service().ValidateCode("ABCD-1234", out msg));
        }

        [Fact]
        public void ConfigDatabaseCreationRunsUpToTheConnection()
        {
            var admin = new Service();
            Guid task = Guid.NewGuid();
            admin.ConfigDBStartCreate(task, "127.0.0.1,1", "NewConfig", "S");
            var status = AdminSession.WaitForTask(AdminSession.Open(), "127.0.0.1,1", task);
            Assert.Equal(AsyncTaskStatus.Failed, status.TaskStatus);
            Assert.DoesNotContain("ArgumentNull", status.TaskMessage);
        }

        [Fact]
        public void CompanyDatabaseCreationRunsUpToTheConnection()
        {
            Service admin = AdminSession.Open();
            Guid task = Guid.NewGuid();
            admin.CompanyDBStartCreate(task, "127.0.0.1,1", "NewCompany", "S", 2024, 1);
            var status = AdminSession.WaitForTask(admin, "127.0.0.1,1", task);
            Assert.Equal(AsyncTaskStatus.Failed, status.TaskStatus);
            Assert.DoesNotContain("ArgumentNull", status.TaskMessage);
        }
    }
}
