using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBLayer.SAA;
using Sage.MMSAdmin.DBSchema.Alerts;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.Extensibility;
using Xunit;

namespace Sage.MMSAdmin.WebService.Tests
{
    /// <summary>The site-access, alerts and payment-provider services, as their endpoints publish them.</summary>
    public class ServiceContractsTests
    {
        const string Saa = "http://vendor.example/Site200/SAA";

        internal static string Between(string text, string tag)
        {
            int start = text.IndexOf("<" + tag + ">");
            Assert.True(start >= 0, text);
            start += tag.Length + 2;
            return text.Substring(start, text.IndexOf("</" + tag + ">", start) - start);
        }

        [Fact]
        public void SiteAccessLogonLooksUpAndChangesPassword()
        {
            string logon = SoapHost.Post("CyraliaSAAService.asmx", Saa, "Logon", "<userName>Manager</userName><passwordPlainText></passwordPlainText>");
            Assert.Equal("Manager", Between(logon, "UserLoginName"));
            Assert.Contains("<RoleName>Administrators</RoleName>", SoapHost.Post("CyraliaSAAService.asmx", Saa, "GetRolesForUser", "<userID>1</userID>"));
            Assert.Contains("<LoginName>Manager</LoginName>", SoapHost.Post("CyraliaSAAService.asmx", Saa, "GetUsers", ""));
            Assert.Equal("12", Between(SoapHost.Post("CyraliaSAAService.asmx", Saa, "ServiceVersionInfo", ""), "Major"));

            Assert.Equal("Failed", Between(SoapHost.Post("CyraliaSAAService.asmx", Saa, "PasswordChange", "<userName>Manager</userName><newPassword>second</newPassword><oldPassword>wrong</oldPassword>"), "PasswordChangeResult"));
            Assert.Equal("ValidPassword", Between(SoapHost.Post("CyraliaSAAService.asmx", Saa, "PasswordChange", "<userName>Manager</userName><newPassword>second</newPassword><oldPassword></oldPassword>"), "PasswordChangeResult"));
            Assert.Contains("<SessionID>", SoapHost.Post("CyraliaSAAService.asmx", Saa, "Logon", "<userName>Manager</userName><passwordPlainText>second</passwordPlainText>"));
            SoapHost.Post("CyraliaSAAService.asmx", Saa, "PasswordChange", "<userName>Manager</userName><newPassword></newPassword><oldPassword>second</oldPassword>");
        }

        [Fact]
        public void ServiceAddressesAreBuiltFromTheRequest()
        {
            string admin = SoapHost.Post("CyraliaSAAService.asmx", Saa, "GetServiceAddress", "<service>AdminService</service>");
            Assert.Equal("http://localhost/site/CyraliaAdminService.asmx", Between(admin, "GetServiceAddressResult"));
        }

        const string Admin = "http://vendor.example/MMS/Admin";

        [Fact]
        public void AdminModeIsSetInTheSiteConfiguration()
        {
            string session = Between(SoapHost.Post("CyraliaAdminService.asmx", Admin, "Login", "<loginName>Manager</loginName><passwordPlainText></passwordPlainText>"), "SessionID");
            string header = "<LogonInfo xmlns=\"" + Admin + "\"><SessionID>" + session + "</SessionID><UserName>Manager</UserName></LogonInfo>";
            Assert.Equal("true", Between(SoapHost.Post("CyraliaAdminService.asmx", Admin, "SiteAdminModeSet", "<disableSite>true</disableSite>", header), "SiteAdminModeSetResult"));
            Assert.Contains("DisableSiteMode", SoapHost.Post("CyraliaAdminService.asmx", Admin, "SiteStatus", ""));
            Assert.DoesNotContain("<LoginName>", SoapHost.Post("CyraliaSAAService.asmx", Saa, "GetUsers", ""));
            SoapHost.Post("CyraliaAdminService.asmx", Admin, "SiteAdminModeSet", "<disableSite>false</disableSite>", header);
            Assert.Contains("<LoginName>", SoapHost.Post("CyraliaSAAService.asmx", Saa, "GetUsers", ""));
        }

        [Fact]
        public void AddOnManagerListsTheAddOnsAndHandsOutTheirFiles()
        {
            Service admin = AdminSession.Open();
            string guid = Guid.NewGuid().ToString();
            Guid task = Guid.NewGuid();
            admin.AddOnInstall(task.ToString(), SiteJobsTests.Package(guid, "2.0.0", "aom.htm"), null);
            Assert.Equal(AsyncTaskStatus.Succeeded, AdminSession.WaitForTask(admin, null, task).TaskStatus);

            ICyraliaAOMService aom = new CyraliaSAAService();
            List<Sage.MMSAdmin.DBLayer.AOM.AddOnValidationInfo> invalid;
            var addOn = aom.GetUserAddOns("Manager", new List<string> { "Administrators" }, out invalid).Find(a => a.AddOnGuid == guid);
            Assert.Equal(new[] { "aom.htm" }, addOn.Files);
            Assert.Equal("<html>add-on</html>", System.Text.Encoding.UTF8.GetString(aom.FileGet("Manager", "aom.htm", guid)));
        }

        [Fact]
        public void PublishedAlertIsPendingUntilItsHistoryIsWritten()
        {
            Service admin = AdminSession.Open();
            var alerts = new AlertsList();
            alerts.tblAlertConfiguration.Rows.Add(0, "Disk space", "DiskPlugin", "<limit>10</limit>", 1);
            int configId = admin.AlertAdd(alerts);

            ICyraliaAlertsService service = new CyraliaAlertsService();
            Assert.Contains(service.GetAlertsConfigurations(), c => c.AlertConfigurationID == configId);
            service.PublishAlert(new PublishedAlertItem { AlertConfigurationID = configId, Subject = "Low disk", Message = "5% left" });
            PublishedAlertItem pending = service.GetPendingsAlerts().Find(a => a.AlertConfigurationID == configId);
            Assert.Equal("Low disk", pending.Subject);
            service.AddAlertHistory(new PublishedAlertHistoryItem { AlertID = pending.AlertID, Sent = true });
            Assert.DoesNotContain(service.GetPendingsAlerts(), a => a.AlertID == pending.AlertID);
        }

        [Fact]
        public void PaymentProviderServiceLogsOnAndHandsOutTheServiceAccount()
        {
            Service admin = AdminSession.Open();
            admin.PaymentsServiceAccountUpdate("Manager", "");
            var provider = new CyraliaPaymentProviderConfigurationService();
            UserInfo user = provider.Login("Manager", "");
            Assert.NotNull(user);
            provider.LogonInfoHeader = new LogonInfo { SessionID = user.SessionID, UserName = "Manager" };
            Assert.Equal("Manager", provider.GetRemoteUserCredentials().LoginName);

            var anonymous = new CyraliaPaymentProviderConfigurationService();
            Assert.Null(anonymous.GetRemoteUserCredentials());
            Assert.Equal(Sage.MMSAdmin.AdminAPI.ResultCode.LogonInfoHeaderIncorrect, anonymous.ResultInfoHeader.ResultID);
        }
    }
}
