using System.Windows.Forms;
using Sage.MMSAdmin.Extensibility;
using Sage.MMSAdmin.OnlinePayment.Protx;
using Sage.MMSAdmin.Util;
using Xunit;

namespace Sage.MMSAdmin.OnlinePayment.Protx.Tests
{
    public class PropertyPageTests
    {
        const string Stored = "<ProtxPaymentProviderParameters><ProtxVendorName>vendor1</ProtxVendorName><AccountStatus>TestAccount</AccountStatus>"
            + "<AccountUserName>S1</AccountUserName><AccountUserPassword>pw</AccountUserPassword><AdminPassword>admin</AdminPassword></ProtxPaymentProviderParameters>";

        static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void PropertyPageShowsAndSavesTheSettings()
        {
            bool dirty = false;
            ISAAOnlinePaymentProviderPlugin plugin;
            BasePropertyForm page = AdminConsoleHost.Program.OpenPropertyPage(typeof(ProtxPaymentProviderPlugin).Assembly.Location, () => dirty = true, out plugin);
            Assert.Equal(SAAPluginType.OnlinePaymentProvider, plugin.PluginType);
            Assert.NotNull(plugin.ProviderIcon);

            page.SetParameters(Stored);
            Assert.Equal("vendor1", Find<TextBox>(page, "txtVendorName").Text);
            Assert.True(Find<Button>(page, "btnLiveAccount").Enabled);
            Assert.False(Find<Button>(page, "btnTestAccount").Enabled);

            dirty = false;
            Find<TextBox>(page, "txtVendorName").Text = "vendor2";
            Assert.True(dirty);
            var saved = SerializationHelper.Deserialize<ProtxPaymentProviderParameters>(page.GetParameters());
            Assert.Equal("vendor2", saved.ProtxVendorName);
            Assert.Equal("admin", saved.AdminPassword);
            Assert.Equal(ProtxAccountStatus.TestAccount, saved.AccountStatus);
        }

        [Fact]
        public void StoredSettingsDecideWhichGatewayTheUrlsComeFrom()
        {
            var plugin = new ProtxPaymentProviderPlugin();
            plugin.SetParameters(Stored);
            Assert.Equal("S1", plugin.AdminUser);
            Assert.False(plugin.LiveAccount);
            URLResponseDetail urls = plugin.GetURLByTransactionType("PAYMENT");
            Assert.True(urls.HasErrorOccurred);
            Assert.Contains("ProtxTestGatewayURL", urls.ErrorMessage);
        }
    }
}
