using System;
using System.Collections;
using System.IO;
using System.Linq;
using BICubeUpdate;
using Microsoft.AnalysisServices;
using Xunit;

namespace BICubeUpdate.Tests
{
    /// <summary>
    /// The cube attribute updates, run against the stand-in OLAP server serving a cube data file
    /// and a settings file that the tests write. One class: the AMO connection of 035 is shared.
    /// </summary>
    public class FunctionsTests : IDisposable
    {
        const string CubeXml = @"<Olap><Catalog Name='Acme BI'>
  <Cube Name='Sales'>
    <Dimension Name='Customer'><Level Name='Name'/><Member Name='Brown Ltd'/></Dimension>
    <Dimension Name='Product'><Level Name='Code'/><Member Name='P1'/></Dimension>
    <Dimension Name='SOP Invoice Analysis'><Level Name='Line'/><Member Name='L1'/></Dimension>
    <Measure Name='Amount'/><Row Customer='Brown Ltd' Product='P1' Amount='10'/>
  </Cube>
  <Cube Name='Purchases'>
    <Dimension Name='Supplier'><Level Name='Name'/><Member Name='Grey plc'/></Dimension>
    <Dimension Name='POP Invoice Analysis'><Level Name='Line'/><Member Name='L1'/></Dimension>
    <Measure Name='Amount'/><Row Supplier='Grey plc' Amount='4'/>
  </Cube>
</Catalog></Olap>";

        const string SettingsXml = @"<CyraliaBI><Company CompanyNumber='7' Name='Acme'><CubeDatabase Name='Acme BI'/>
  <SalesAnalysisCodes><AnalysisCode><Name>Region</Name></AnalysisCode><AnalysisCode><Name>Sales/Rep</Name></AnalysisCode></SalesAnalysisCodes>
  <PurchaseAnalysisCodes><AnalysisCode><Name>Buyer</Name></AnalysisCode></PurchaseAnalysisCodes>
  <SearchCategoryNames><SearchCategoryName><Name>Colour</Name></SearchCategoryName></SearchCategoryNames>
</Company></CyraliaBI>";

        readonly string cubeFile = Path.Combine(Path.GetTempPath(), "bicube-" + Guid.NewGuid().ToString("N") + ".xml");
        readonly string settingsFile = Path.Combine(Path.GetTempPath(), "bisettings-" + Guid.NewGuid().ToString("N") + ".xml");

        public FunctionsTests()
        {
            File.WriteAllText(cubeFile, CubeXml);
            File.WriteAllText(settingsFile, SettingsXml);
        }

        public void Dispose()
        {
            ValmeVex.Server.AnalysisServices.Disconnect();
            File.Delete(cubeFile);
            File.Delete(settingsFile);
        }

        Database CubeDatabase { get { return ValmeVex.Server.AnalysisServices.GetDatabaseInstance(cubeFile, "Acme BI"); } }

        static string[] Attributes(Database db, string dimension)
        {
            return db.Dimensions.FindByName(dimension).Attributes
                .Where(a => a.KeyColumns.Count > 0 && a.ID.Contains(" "))
                .Select(a => a.ID + "=" + a.Name + "@" + a.KeyColumns[0].TableID + "." + a.KeyColumns[0].ColumnID).ToArray();
        }

        [Fact]
        public void AnalysisCodesFromTheSettingsBecomeCustomerAndSupplierAttributes()
        {
            Functions.UpdateAnalysisCodes(cubeFile, "7", settingsFile);

            Database db = CubeDatabase;
            // Punctuation is dropped from the names the settings hold.
            Assert.Equal(new[] { "Analysis Code1=Region@DWHCustomer.AnalysisCode1", "Analysis Code2=SalesRep@DWHCustomer.AnalysisCode2" }, Attributes(db, "Customer"));
            Assert.Equal(new[] { "Analysis Code1=Buyer@DWHSupplier.AnalysisCode1" }, Attributes(db, "Supplier"));
            DateTime processed = db.Cubes.FindByName("Sales").LastProcessed;
            Assert.NotEqual(DateTime.MinValue, processed);
            Assert.NotEqual(DateTime.MinValue, db.Cubes.FindByName("Purchases").LastProcessed);

            // Unchanged names leave the dimension and its cubes alone; a removed code drops its attribute.
            Functions.UpdateSalesAnalysisCodes(cubeFile, "7", settingsFile);
            Assert.Equal(processed, CubeDatabase.Cubes.FindByName("Sales").LastProcessed);
            File.WriteAllText(settingsFile, SettingsXml.Replace("<AnalysisCode><Name>Sales/Rep</Name></AnalysisCode>", ""));
            Functions.UpdateSalesAnalysisCodes(cubeFile, "7", settingsFile);
            Assert.Equal(new[] { "Analysis Code1=Region@DWHCustomer.AnalysisCode1" }, Attributes(CubeDatabase, "Customer"));
        }

        [Fact]
        public void SearchCategoriesBecomeProductAttributes()
        {
            Functions.UpdateSearchCategories(cubeFile, "7", settingsFile);

            Database db = CubeDatabase;
            Assert.Equal(new[] { "Search Category Value1=Colour@dbo_DWHProduct.SearchCategoryValue1" }, Attributes(db, "Product"));
            Assert.NotEqual(DateTime.MinValue, db.Cubes.FindByName("Sales").LastProcessed);
            Assert.Equal(DateTime.MinValue, db.Cubes.FindByName("Purchases").LastProcessed);
        }

        [Fact]
        public void AnalysisCodeNamesGoToTheSalesAndPurchaseFactDimensions()
        {
            LorriNo.CyraliaData data = new LorriNo.CyraliaData("");
            data.SOPAnalysisCodeNames = new ArrayList { "Rep", "Area" };
            data.POPAnalysisCodeNames = new ArrayList { "Buyer" };

            Functions.UpdateAnalysisCodeNames(cubeFile, "Acme BI", data);

            Database db = CubeDatabase;
            Assert.Equal(new[] { "Analysis Code1=Rep@dbo_DWHSOPProfitabilityFact.AnalysisCode1", "Analysis Code2=Area@dbo_DWHSOPProfitabilityFact.AnalysisCode2" }, Attributes(db, "SOP Invoice Analysis"));
            Assert.Equal(new[] { "Analysis Code1=Buyer@dbo_DWHPOPInvoiceCreditFact.AnalysisCode1" }, Attributes(db, "POP Invoice Analysis"));
        }

        [Fact]
        public void ACompanyMissingFromTheSettingsFailsBeforeTheServerIsTouched()
        {
            Assert.Throws<NullReferenceException>(() => Functions.UpdateSearchCategories(cubeFile, "8", settingsFile));
            Assert.False(ValmeVex.Server.AnalysisServices.GetServer().Connected);
        }
    }
}
