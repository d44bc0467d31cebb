using System;
using System.IO;
using Mono.Data.Sqlite;
using Sage.Accounting.TaxModule;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Xunit;

// The tests share the ERP store's static path, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sage.Web.Services.DataObjects.Tests
{
    public class DataObjectsTests : IDisposable
    {
        private readonly string _database = Path.Combine(Path.GetTempPath(), "erp-" + Guid.NewGuid().ToString("N") + ".sqlite");

        public DataObjectsTests()
        {
            ObjectStoreDatabase.Path = _database;
        }

        public void Dispose()
        {
            SqliteConnection.ClearAllPools();
            File.Delete(_database);
        }

        private static ERPData Line(bool discountIsPercent, decimal discount)
        {
            ERPData line = new ERPData();
            line.DataList.Add(OrderLineValuesUtilities.VALUE_LINEQUANTITY, "4");
            line.DataList.Add(OrderLineValuesUtilities.VALUE_UNITPRICE, "12.50");
            line.DataList.Add(OrderLineValuesUtilities.VALUE_TAXCODE, "1");
            line.DataList.Add(OrderLineValuesUtilities.VALUE_UNITDISCOUNTISPERCENT, discountIsPercent.ToString());
            line.DataList.Add(OrderLineValuesUtilities.VALUE_UNITDISCOUNT, discount.ToString());
            line.DataList.Add(OrderLineValuesUtilities.VALUE_TRADINGMULTIPLEOFSTOCKUNIT, "1");
            line.DataList.Add(OrderLineValuesUtilities.VALUE_PRICINGMULTIPLEOFSTOCKUNIT, "1");
            return line;
        }

        [Fact]
        public void LineValuesTakeAPercentOrAnAmountOffEachUnitAndTaxTheTotal()
        {
            new TaxCode { Code = 1, Name = "Standard", TaxRate = 20 }.Update();

            ERPData percent = Line(true, 10);
            OrderLineValuesUtilities.CalculateValues(percent);
            Assert.Equal(1.25m, percent.DataList[OrderLineValuesUtilities.VALUE_UNITDISCOUNTVALUE]);
            Assert.Equal(45m, percent.DataList[OrderLineValuesUtilities.VALUE_LINETOTAL]);
            Assert.Equal(9m, percent.DataList[OrderLineValuesUtilities.VALUE_LINETAXVALUE]);

            ERPData amount = Line(false, 2.5m);
            OrderLineValuesUtilities.CalculateValues(amount);
            Assert.Equal(20m, amount.DataList[OrderLineValuesUtilities.VALUE_UNITDISCOUNTPERCENT]);
            Assert.Equal(40m, amount.DataList[OrderLineValuesUtilities.VALUE_LINETOTAL]);
        }

        [Fact]
        public void CardProcessorNotRegisteredIsRefusedWithTheConfigurationMessage()
        {
            Exception error = Assert.Throws<Exception>(() => CardProcessorFactory.Create("NoSuchGateway"));
            Assert.Contains("ensure web.config and system admin are configured", error.Message);
        }
    }
}
