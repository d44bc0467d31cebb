using System;
using System.IO;
using CardGatewayHost;
using Sage.MMSAdmin.DBLayer.SAA;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Payments;
using Sage.MMSAdmin.Extensibility;
using Sage.MMSAdmin.OnlinePayment.Protx;
using Sage.MMSAdmin.Util;
using Xunit;

namespace Sage.MMSAdmin.WebService.Tests
{
    public class MerchantAccountsTests
    {
        /// <summary>A company whose payment configuration holds the plugin's settings for the gateway user.</summary>
        static int CompanyPayingAs(Service admin, string vendor, string user, string password)
        {
            var company = new Company();
            company.tblCompany.Rows.Add(0, "Merchant " + user + " " + password);
            int companyId = admin.CompanyAdd(company).ID;
            var pay = new PaymentConfiguration();
            var row = pay.tblPaymentConfiguration.NewtblPaymentConfigurationRow();
            row.PaymentConfigurationID = 0;
            row.PaymentConfigurationName = "Card payments " + user + " " + password;
            row.PaymentConfigurationType = "Protx";
            row.PaymentConfigurationVendorName = vendor;
            row.PaymentConfigurationIsLive = 0;
            row.PaymentConfigurationParameters = SerializationHelper.Serialize(new ProtxPaymentProviderParameters
            {
                ProtxVendorName = vendor, AccountStatus = ProtxAccountStatus.TestAccount, AccountUserName = user, AccountUserPassword = password,
            });
            pay.tblPaymentConfiguration.AddtblPaymentConfigurationRow(row);
            admin.PaymentsCompanyAssignmentUpdate(admin.PaymentsAdd(pay).ID, companyId);
            return companyId;
        }

        [Fact]
        public void MerchantAccountsComeFromTheGatewayForTheCompanysUser()
        {
            // The test gateway's administration address is the plugin's appSetting ProtxTestAdminURL.
            using (var gateway = new CardGateway(18767))
            {
                gateway.AddVendor("vendor7", "adminpw", "Main", "Mail order");
                gateway.Start();
                string plugins = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", "Plugins");
                Directory.CreateDirectory(plugins);
                File.Copy(typeof(ProtxPaymentProviderPlugin).Assembly.Location, Path.Combine(plugins, "Sage.MMSAdmin.OnlinePayment.Protx.dll"), true);
                var provider = new ProtxPaymentProviderPlugin { AdminUser = "vendor7", AdminPassword = "adminpw", VendorName = "vendor7" };
                Assert.False(provider.CreateFullRightsUser("S1", "userpw").HasErrorOccurred);

                Service admin = AdminSession.Open();
                ICyraliaSAAService saa = new CyraliaSAAService();
                MerchantAccountsResponseDetail accounts = saa.GetMerchantAccounts(CompanyPayingAs(admin, "vendor7", "S1", "userpw"));
                Assert.False(accounts.HasErrorOccurred, accounts.ErrorMessage);
                Assert.Equal(new[] { "Main", "Mail order" }, accounts.MerchantAccounts);

                MerchantAccountsResponseDetail refused = saa.GetMerchantAccounts(CompanyPayingAs(admin, "vendor7", "S1", "wrong"));
                Assert.True(refused.HasErrorOccurred);
                Assert.Contains("Authentication failed", refused.ErrorMessage);
                Assert.Null(refused.MerchantAccounts);
            }
        }
    }
}
