using System.Collections.Generic;
using System.Windows.Forms;
using CardGatewayHost;
using Sage.MMSAdmin.Extensibility;
using Sage.MMSAdmin.Util;
using Xunit;

namespace Sage.MMSAdmin.OnlinePayment.Protx.Tests
{
    public class AccountActivationTests
    {
        /// <summary>Presses the button and closes the message box it shows; returns the box's caption.</summary>
        static string Press(BasePropertyForm page, string button)
        {
            var captions = new List<string>();
            var closer = new Timer { Interval = 100 };
            closer.Tick += (s, e) =>
            {
                foreach (Form box in new List<Form>(System.Linq.Enumerable.OfType<Form>(Application.OpenForms)))
                    if (box != page && box.Visible)
                    {
                        captions.Add(box.Text);
                        box.Close();
                    }
            };
            closer.Start();
            ((Button)page.Controls.Find(button, true)[0]).PerformClick();
            closer.Dispose();
            return Assert.Single(captions);
        }

        [Fact]
        public void TestAccountButtonCreatesTheGatewayUserTheSettingsKeep()
        {
            // The test gateway's administration address is the plugin's appSetting ProtxTestAdminURL.
            using (var gateway = new CardGateway(18768))
            {
                gateway.AddVendor("vendor1", "admin", "Main");
                gateway.Start();
                ISAAOnlinePaymentProviderPlugin plugin;
                BasePropertyForm page = AdminConsoleHost.Program.OpenPropertyPage(typeof(ProtxPaymentProviderPlugin).Assembly.Location, () => { }, out plugin);
                page.SetParameters("<ProtxPaymentProviderParameters><ProtxVendorName>vendor1</ProtxVendorName><AccountStatus>NoAccount</AccountStatus>"
                    + "<AdminPassword>admin</AdminPassword></ProtxPaymentProviderParameters>");

                page.Show();
                // The gateway refuses a wrong admin password, and the page stays at its first step.
                page.Controls.Find("txtLivePassword", true)[0].Text = "wrong";
                Assert.Equal("Payment gateway error", Press(page, "btnTestAccount"));
                Assert.True(page.Controls.Find("btnTestAccount", true)[0].Enabled);

                page.Controls.Find("txtLivePassword", true)[0].Text = "admin";
                Assert.Equal("Information", Press(page, "btnTestAccount"));
                var saved = SerializationHelper.Deserialize<ProtxPaymentProviderParameters>(page.GetParameters());
                Assert.Equal(ProtxAccountStatus.TestAccount, saved.AccountStatus);
                Assert.Equal(20, saved.AccountUserName.Length);

                // The plugin, given the saved settings, works at the gateway as the new user.
                plugin.SetParameters(page.GetParameters());
                Assert.Equal(new[] { "Main" }, plugin.GetMerchantAccounts().MerchantAccounts);
                page.Close();
            }
        }
    }
}
