using System.Linq;
using System.Windows.Forms;
using ValmeVex.Client.Environment;
using ValmeVex.Client.UI;
using Xunit;

namespace ValmeVex.Client.Tests
{
    public class ClientTests
    {
        private class CalcViewer : AddInBase
        {
            public override AddIns.AddInEnum AddInType { get { return AddIns.AddInEnum.Add_In; } }
        }

        [Fact]
        public void RegisteredAddInsAreFoundByType()
        {
            CalcViewer viewer = new CalcViewer();
            AddIns.RegisterAddIn(viewer);

            Assert.Same(viewer, AddIns.GetAddIn(AddIns.AddInEnum.IACalcVis));
            Assert.Null(AddIns.GetAddIn(AddIns.AddInEnum.DataEntry));
            Assert.Equal("Calculation Viewer", viewer.AddInName);
            AddIns.LoadedAddIns.Remove(viewer);
        }

        [Fact]
        public void EnvironmentSettingsLiveInTheUsersRegistry()
        {
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Environment.Registry.ReporterTopRegKey).DeleteValue("SMTPServer", false);
            // Unset, the server defaults to this machine and is stored.
            Assert.Equal(System.Environment.MachineName, SMTP.SMTPServerName);
            SMTP.SMTPServerName = "127.0.0.1";
            Assert.Equal("127.0.0.1", Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Environment.Registry.ReporterTopRegKey).GetValue("SMTPServer"));

            Terminology.TerminologyEnabled = false;
            Assert.False(Terminology.TerminologyEnabled);
            Terminology.TerminologyEnabled = true;
            Assert.True(Terminology.TerminologyEnabled);
        }

        [Fact]
        public void TheAboutFormShowsProductAndLicenceState()
        {
            using (HelpAboutForm about = new HelpAboutForm(false, true, false, Environment.Registry.ReporterTopRegKey, "{3AFE62F6-C08B-44ec-8860-811C410CB746}", new IAForms.IAForms()))
            {
                about.Show();
                string text = about.Controls.OfType<Label>().Single().Text;
                Assert.StartsWith("Contoso BI For Contoso 200\n", text);
                Assert.Contains("\nEvaluation licence\n", text);
                Assert.Contains("Product ID: {3AFE62F6-C08B-44ec-8860-811C410CB746}", text);
                Assert.EndsWith("Contoso Ltd", text);
                Assert.Equal("About Contoso BI For Contoso 200", about.Text);
                Assert.True(about.HelpButton);
            }
        }
    }
}
