using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Sage.Accounting.Stock;
using Sage.Accounting.TaxModule;
using Sage.Web.Services.Framework;
using Xunit;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    public class LookupTests : ErpTestBase
    {
        private static void SeedCustomers()
        {
            Run("CREATE TABLE SLCustomerAccount (SLCustomerAccountID INTEGER PRIMARY KEY, OpLock BLOB, CustomerAccountNumber TEXT, CustomerAccountName TEXT, CustomerAccountShortName TEXT," +
                " AccountBalance NUMERIC, CreditLimit NUMERIC, DefaultNominalAccountNumber TEXT, DefaultNominalCostCentre TEXT, DefaultNominalDepartment TEXT," +
                " AccountIsOnHold INTEGER, AccountOpened DATETIME, DateOfLastTransaction DATETIME, ValueOfCurrentOrdersInSOP NUMERIC);" +
                "INSERT INTO SLCustomerAccount VALUES (1, NULL, 'ABB001', 'Abbey Ltd', 'ABBEY', 100, 500, '1100', '', '', 0, '2020-01-02 00:00:00', NULL, 0);" +
                "INSERT INTO SLCustomerAccount VALUES (2, NULL, 'BRO001', 'Brown plc', 'BROWN', 900, 1000, '1100', '', '', 1, '2021-03-04 00:00:00', NULL, 25);");
        }

        [Fact]
        public void CustomersAreFoundByReferenceThroughTheViewAndAsBusinessObjects()
        {
            SeedCustomers();
            EntityFactory factory = new EntityFactory();

            ERPData information = factory.Create("customer").GetInformation("BRO001");
            Assert.Equal("Brown plc", information.DataList["CustomerAccountName"]);
            Assert.Equal(100.0, System.Convert.ToDouble(information.DataList["AvailableCredit"]));

            ERPData asObject = factory.Create("customer").GetInformationAsObject("ABB001");
            Assert.Equal("Abbey Ltd", ((Sage.Accounting.SalesLedger.Customer)asObject.DataList["Customer"]).Name);
            Assert.Throws<Sage.Accounting.Exceptions.CustomerNotFoundException>(() => factory.Create("customer").GetInformationAsObject("NONE"));
        }

        [Fact]
        public void StockItemsAreFoundByCode()
        {
            TaxCode standard = new TaxCode { Code = 1, Name = "Standard", TaxRate = 20 };
            Sage.Accounting.Stock.StockItem widget = new Sage.Accounting.Stock.StockItem { Code = "WIDGET", Name = "Widget", TaxCode = standard, ProductGroup = new ProductGroup { Code = "GEN", Description = "General" } };
            StockItemUnit each = widget.Units.AddNew();
            each.Unit = new Unit { Name = "Each", MultipleOfBaseUnit = 1 };
            each.MultipleOfBaseUnit = 1;
            widget.Update();

            ERPData found = new EntityFactory().Create("products").GetInformationAsObject("WIDGET");
            ERPData item = (ERPData)found.DataList["StockItem"];
            Assert.Equal("Widget", item.DataList["Name"]);
            Assert.ThrowsAny<System.Exception>(() => new EntityFactory().Create("products").GetInformationAsObject("NONE"));
        }

        [Fact]
        public void DataViewsGiveSchemasCustomisationsPrefixesFieldTypesAndResults()
        {
            SeedCustomers();
            DataView view = new DataView();

            XmlNode schemas = view.GetViewSchemas();
            Assert.NotNull(schemas.SelectSingleNode("Schema[@Name='CustomerDataView']"));
            Assert.NotEmpty(view.GetViewCustomisations());
            Assert.NotNull(view.GetCustomisationForView("CustomerDataView"));
            Assert.NotNull(view.GetViewPrefixInformation("CustomerDataView"));
            Assert.False(string.IsNullOrEmpty(view.GetFieldType("CustomerDataView", "CustomerAccountName")));

            ERPDataList results = view.GetDataViewResults("CustomerDataView", new List<OrderBy> { new OrderBy("CustomerAccountName", false) },
                new List<FilterBy> { new FilterBy { Name = "AccountBalance", Operator = FilterOperator.GreaterThan, Value = "0" } });
            Assert.Equal(new[] { "Brown plc", "Abbey Ltd" }, results.DataList.Select(r => (string)r.DataList["CustomerAccountName"]).ToArray());
        }
    }
}
