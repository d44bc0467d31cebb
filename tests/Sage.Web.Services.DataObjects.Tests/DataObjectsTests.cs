using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Accounting.TradeLedger;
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
        public void ChangesArePagedTenAtATimeWhenNoPageSizeIsConfigured()
        {
            for (int i = 1; i <= 12; i++)
            {
                new Sage.Accounting.Stock.Warehouse { Name = "Warehouse " + i.ToString("00") }.Update();
            }

            ERPDataList first = new Warehouse().GetChanges(new CyraliaApplication(), CyraliaDataWrapper.FIRSTTOKEN);
            Assert.Equal(10, first.DataList.Count);
            Assert.False(first.AtEnd);

            ERPDataList next = new Warehouse().GetChanges(new CyraliaApplication(), first.DataList.Last().Token);
            Assert.Equal(new[] { "Warehouse 11", "Warehouse 12" }, next.DataList.Select(d => d.DataList[Warehouse.CHANGE_NAME]).ToArray());
            Assert.True(next.AtEnd);
        }

        [Fact]
        public void ContactWithoutASalutationIsSentWithAnEmptyOne()
        {
            TraderContact contact = new TraderContact { FirstName = "Ann", LastName = "Abbey" };
            contact.Update();

            ERPData data = new CustomerContactDataWrapper().ProcessEntity(contact, "1");

            Assert.Equal(string.Empty, data.DataList[Person.CHANGE_SALUTATION]);
            Assert.Equal("Ann Abbey", data.DataList[Person.CHANGE_CONTACTNAME]);
        }

        [Fact]
        public void DeletedDeliveryAddressIsSentAsADeletion()
        {
            new DeleteLog { EntityName = DeleteLog.DELMSG_CUSTOMERDELIVERYADDRESS, ForeignID = "7", ParentKey = "1" }.Update();

            ERPData deletion = new CustomerDeliveryAddressDataWrapper().GetDeleted(new CyraliaApplication(), CyraliaDataWrapper.FIRSTTOKEN, null).DataList.Single();

            Assert.Equal(ERPChangeTypeEnum.ChangeDelete, deletion.ChangeType);
            Assert.Equal("7", deletion.DataList[ERPData.FOREIGN_ID]);
        }

        private static ERPData PricingLine(LineTypeEnum lineType, decimal total)
        {
            ERPData line = new ERPData();
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETYPE, lineType);
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETOTALVALUE, total);
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETAXVALUE, 0m);
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETAXCODE, 1);
            return line;
        }

        [Fact]
        public void PricingDetailsKeepEachLineOnceAndTotalTheFreeTextLine()
        {
            new TaxCode { Code = 0, Name = "Zero rated", TaxRate = 0 }.Update();
            new TaxCode { Code = 1, Name = "Standard", TaxRate = 20 }.Update();
            ERPData header = new ERPData();
            foreach (string name in new[] { OrderHeaderUtilities.VALUE_SETTLEMENTDISCPERCENT, OrderHeaderUtilities.VALUE_TOTALBASETAXVALUE,
                OrderHeaderUtilities.VALUE_TOTALCHARGESVALUE, OrderHeaderUtilities.VALUE_TOTALDISCOUNTEDNETVALUE, OrderHeaderUtilities.VALUE_TOTALDISCOUNTVALUE,
                OrderHeaderUtilities.VALUE_TOTALGOODSVALUE, OrderHeaderUtilities.VALUE_TOTALGROSSVALUE, OrderHeaderUtilities.VALUE_TOTALGROSSVALUEINCLSETTDISC,
                OrderHeaderUtilities.VALUE_TOTALNETVALUE, OrderHeaderUtilities.VALUE_DOCUMENTDISCOUNTPERCENTVALUE })
            {
                header.DataList.Add(name, 0m);
            }
            header.DataList.Add(OrderHeaderUtilities.VALUE_SETTLEMENTDISCDAYS, 0);
            header.DataList.Add(OrderHeaderUtilities.VALUE_AREPRICESTAXINCLUSIVE, false);
            header.DataList.Add(OrderHeaderUtilities.VALUE_TAXONLYDOCUMENT, false);
            header.DataList.Add(OrderHeaderUtilities.VALUE_DISCOUNTORSURCHARGETYPE, DiscountOrSurchargeTypeEnum.Discount);
            header.DataList.Add(PriceServiceUtilities.FIELD_LINEITEMS, new List<ERPData> { PricingLine(LineTypeEnum.Comment, 0), PricingLine(LineTypeEnum.FreeText, 30) });

            new PriceServiceUtilities().GetPricingDetails(header);

            Assert.Equal(new object[] { LineTypeEnum.Comment, LineTypeEnum.FreeText },
                ((List<ERPData>)header.DataList[PriceServiceUtilities.FIELD_LINEITEMS]).Select(l => l.DataList[OrderHeaderUtilities.VALUE_LINETYPE]).ToArray());
            Assert.Equal(30m, header.GetDecimal(OrderHeaderUtilities.VALUE_TOTALNETVALUE));
            Assert.Equal(36m, header.GetDecimal(OrderHeaderUtilities.VALUE_TOTALGROSSVALUE));
        }

        [Fact]
        public void AQuoteLineSentToShowOnCustomerDocumentsKeepsItsDescription()
        {
            FinancialCurrency currency = new FinancialCurrency { CurrencyISOCode = new CurrencyISOCode { Code = "GBP" }, CoreCurrencyRate = 1 };
            currency.Update();
            Sage.Accounting.SalesLedger.Customer customer = new Sage.Accounting.SalesLedger.Customer { Reference = "TRA001", Name = "Trade Ltd", Currency = currency };
            customer.Update();
            DataChange line = new DataChange(OrderQuote.CHANGE_QUOTEITEMS, ERPTransactionActionEnum.Created);
            line.ChangeList.Add(SOPOrderQuoteLine.CHANGE_LINETYPE, LineTypeEnum.Comment);
            line.ChangeList.Add(SOPOrderQuoteLine.VALUE_DESCRIPTION, "Deliver to the rear door");
            line.ChangeList.Add(SOPOrderQuoteLine.CHANGE_SHOWONCUSTOMERDOCS, "true");
            DataChange items = new DataChange(OrderQuote.CHANGE_QUOTEITEMS, ERPTransactionActionEnum.Created);
            items.ChangeList.Add(OrderQuote.CHANGE_QUOTEITEMS, new List<DataChange> { line });
            DataChange quote = new DataChange("quotes", ERPTransactionActionEnum.Created);
            quote.ChangeList.Add(SOPOrderQuote.CHANGE_CUSTOMERDBKEY, customer.PrimaryKey.GetInt64());
            quote.ChangeList.Add(SOPOrderQuote.CHANGE_CURRENCY, "GBP");
            quote.ChangeList.Add(SOPOrderQuote.CHANGE_BILLADDRESS, new[] { "1 High Street" });
            quote.ChangeList.Add(SOPOrderQuote.CHANGE_SOPDOCDELADDRESS, new[] { "1 High Street" });
            quote.ChangeList.Add(OrderQuote.CHANGE_QUOTEITEMS, new List<DataChange> { items });

            ERPTransactionResult result = new SOPQuote().Create(quote, "9001");

            Assert.True(result.Status == ERPTransactionStatusEnum.Success, result.Message);
            Sage.Accounting.SOP.SOPOrderReturnLine saved = new Sage.Accounting.SOP.SOPOrderReturns().First.Lines[0];
            Assert.Equal("Deliver to the rear door", saved.ItemDescription);
            Assert.True(saved.ShowOnCustomerDocs);
        }

        [Fact]
        public void CardProcessorNotRegisteredIsRefusedWithTheConfigurationMessage()
        {
            Exception error = Assert.Throws<Exception>(() => CardProcessorFactory.Create("NoSuchGateway"));
            Assert.Contains("ensure web.config and system admin are configured", error.Message);
        }
    }
}
