using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using Xunit;

namespace LorriNo.Tests
{
    /// <summary>
    /// The per-company settings file (RootPath/Databases/BISettings.xml; RootPath is the test's
    /// folder) and the settings control. One class: the tests share the file.
    /// </summary>
    public class BISettingsTests : IDisposable
    {
        public BISettingsTests()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(BISettings.NewSettingsFile));
            File.Delete(BISettings.NewSettingsFile);
            File.Delete(BISettings.OldSettingsFile);
        }

        readonly SaaServiceFake saa = new SaaServiceFake(7, "Acme Ltd");

        public void Dispose()
        {
            saa.Dispose();
            File.Delete(BISettings.NewSettingsFile);
        }

        static XmlDocument File_() { XmlDocument d = new XmlDocument(); d.Load(BISettings.NewSettingsFile); return d; }

        [Fact]
        public void SettingsAreCreatedSavedLoadedRenamedAndDeleted()
        {
            BISettings settings = new BISettings("Acme Ltd", "7");
            Assert.Equal("<CyraliaBI />", File_().DocumentElement.OuterXml);
            Assert.False(settings.LoadSettings());

            settings.CubeDatabaseName = "Acme BI";
            settings.DataWarehouseName = "AcmeDWH";
            settings.SearchCategory1 = "Colour";
            settings.SearchCategory3 = "Size";
            settings.SalesDiscountBand1 = "5";
            settings.CurrentMonth = "March";
            settings.CurrentYear = "2026";
            Assert.True(settings.UpdateSettings());

            BISettings loaded = new BISettings("Acme Ltd", "7");
            Assert.True(loaded.LoadSettings());
            Assert.Equal("Acme BI", loaded.CubeDatabaseName);
            Assert.Equal("AcmeDWH", loaded.DataWarehouseName);
            // Blank slots are closed up on save.
            Assert.Equal(new[] { "Colour", "Size", "" }, new[] { loaded.SearchCategory1, loaded.SearchCategory2, loaded.SearchCategory3 });
            Assert.Equal("5", loaded.SalesDiscountBand1);
            Assert.Equal("March", loaded.CurrentMonth);

            Assert.True(loaded.ChangeCubeName("Acme Cubes"));
            Assert.True(loaded.ChangeDataWarehouseName("AcmeWarehouse"));
            Assert.True(loaded.ChangeCompanyName("Acme Group"));
            XmlElement company = (XmlElement)File_().SelectSingleNode("/CyraliaBI/Company[@CompanyNumber='7']");
            Assert.Equal("Acme Group", company.GetAttribute("Name"));
            Assert.Equal("Acme Cubes", company.SelectSingleNode("CubeDatabase/@Name").Value);
            Assert.Equal("AcmeWarehouse", company.SelectSingleNode("DWHDB/@Name").Value);

            // The next start takes the company's name from the site's company list again.
            new BISettings("Acme Ltd", "7");
            Assert.Equal("Acme Ltd", ((XmlElement)File_().SelectSingleNode("/CyraliaBI/Company")).GetAttribute("Name"));
            Assert.All(saa.UsersAsked, u => Assert.Equal("Manager", u));

            Assert.True(loaded.DeleteSettings());
            Assert.False(new BISettings("Acme Ltd", "7").LoadSettings());
        }

        [Fact]
        public void AnOldSettingsFileIsConvertedByCompanyName()
        {
            File.WriteAllText(BISettings.OldSettingsFile, "<CyraliaBI><Company Name='Acme Ltd'><CubeDatabase Name='Acme BI'/></Company><Company Name='Gone Ltd'/></CyraliaBI>");

            BISettings settings = new BISettings("Acme Ltd", "7");

            Assert.False(File.Exists(BISettings.OldSettingsFile));
            Assert.True(settings.LoadSettings());
            Assert.Equal("Acme BI", settings.CubeDatabaseName);
            Assert.Equal("", ((XmlElement)File_().SelectSingleNode("/CyraliaBI/Company[@Name='Gone Ltd']")).GetAttribute("CompanyNumber"));
        }

        [Fact]
        public void ValidationReportsTheFirstFault()
        {
            BISettings settings = new BISettings("Acme Ltd", "7");
            string error;

            settings.SalesDiscountBand1 = "5";
            settings.SalesDiscountBand2 = "20";
            settings.SalesDiscountBand3 = "10";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Error in ordering of Discount Bands", error);

            settings.SalesDiscountBand3 = "";
            settings.PurchaseDiscountBand1 = "x";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Discount Bands must be numeric integer values or blank", error);

            settings.PurchaseDiscountBand1 = "-1";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Negative Discount Bands are not allowed", error);

            settings.PurchaseDiscountBand1 = "";
            settings.SalesAnalysisCode1 = settings.SalesAnalysisCode4 = "Region";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Analysis codes can only be selected once", error);

            settings.SalesAnalysisCode4 = "";
            settings.SearchCategory2 = settings.SearchCategory9 = "Colour";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Search Categories can only be selected once", error);

            settings.SearchCategory9 = "";
            settings.CurrentFinancialPeriod = "3";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Current Financial Period needs both Period and Year to be set.", error);

            settings.CurrentFinancialPeriod = "";
            settings.CurrentYear = "2026";
            Assert.False(settings.ValidateSettings(out error));
            Assert.Equal("Current Calendar Month needs both Month and Year to be set.", error);

            settings.CurrentMonth = "May";
            Assert.True(settings.ValidateSettings(out error));
            Assert.Equal("", error);
        }

        [Fact]
        public void TheControlShowsTheSettingsAndSavesOnlyValidOnes()
        {
            BISettings settings = new BISettings("Acme Ltd", "7");
            settings.SalesDiscountBand1 = "5";
            settings.CurrentMonth = "March";
            settings.CurrentYear = DateTime.Today.Year.ToString();

            using (Form form = new Form())
            using (MessageBoxCloser boxes = new MessageBoxCloser())
            {
                BISettingsControl control = new BISettingsControl();
                form.Controls.Add(control);
                form.Show();
                // The ERP's lists can't be read here (no OLE DB), so they hold only the blank entry.
                control.LoadSettings(settings);

                ComboBox month = Descendants(control).OfType<ComboBox>().Single(c => c.Name == "curMonthComboBox");
                Assert.Equal("March", month.SelectedItem);
                TextBox band1 = Descendants(control).OfType<DiscountBands>().First().Controls.OfType<TextBox>().First();
                Assert.Equal("5", band1.Text);
                ComboBox code1 = Descendants(control).OfType<AnalysisCodes>().First().Controls.OfType<ComboBox>().First();
                Assert.Equal(new object[] { "" }, code1.Items.Cast<object>().ToArray());

                settings.SalesDiscountBand2 = "1";
                Assert.False(control.SaveSettings());
                Assert.Equal(new[] { "Error in ordering of Discount Bands" }, boxes.Texts);
                Assert.Null(File_().SelectSingleNode("/CyraliaBI/Company"));

                settings.SalesDiscountBand2 = "10";
                Assert.True(control.SaveSettings());
                BISettings saved = new BISettings("Acme Ltd", "7");
                Assert.True(saved.LoadSettings());
                Assert.Equal("10", saved.SalesDiscountBand2);
            }
        }

        static System.Collections.Generic.IEnumerable<Control> Descendants(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control d in Descendants(c)) yield return d;
            }
        }
    }
}
