using System.Collections.Generic;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;
using ErpTaxCode = Sage.Accounting.TaxModule.TaxCode;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework.Data;
using Xunit;
using ErpCustomer = Sage.Accounting.SalesLedger.Customer;
using ProductGroup = Sage.Accounting.Stock.ProductGroup;

namespace GalleLix.Tests
{
    /// <summary>A stocked company in the current ERP store: a widget priced 10.00 (standard band) and 8.00 (the customer's
    /// trade band), tax code 1 at 20%, held in the Main warehouse.</summary>
    public class StockedCompany
    {
        public readonly ErpCustomer Customer;
        public readonly Sage.Accounting.Stock.StockItem Widget;
        public readonly Unit Each = new Unit { Name = "Each", MultipleOfBaseUnit = 1 };
        public readonly Sage.Accounting.Stock.Warehouse Warehouse = new Sage.Accounting.Stock.Warehouse { Name = "Main" };

        public StockedCompany()
        {
            FinancialCurrency currency = new FinancialCurrency { CurrencyISOCode = new CurrencyISOCode { Code = "GBP" }, CoreCurrencyRate = 1 };
            currency.Update();
            new ErpTaxCode { Code = 0, Name = "Zero rated", TaxRate = 0 }.Update();
            ErpTaxCode standardTax = new ErpTaxCode { Code = 1, Name = "Standard", TaxRate = 20 };
            standardTax.Update();
            PriceBand standard = new PriceBand { Name = "Standard", ThisIsTheStandardBand = true };
            PriceBand trade = new PriceBand { Name = "Trade" };
            standard.Update();
            trade.Update();
            Customer = new ErpCustomer { Reference = "TRA001", Name = "Trade Ltd", Currency = currency, DefaultTaxCode = standardTax, PriceBandID = trade.PrimaryKey.GetInt64() };
            Customer.Update();
            Widget = new Sage.Accounting.Stock.StockItem { Code = "WIDGET", Name = "Widget", TaxCode = standardTax, ProductGroup = new ProductGroup { Code = "GEN" } };
            StockItemUnit unit = Widget.Units.AddNew();
            unit.Unit = Each;
            unit.MultipleOfBaseUnit = 1;
            Widget.StockItemPrices.AddNew().PriceBand = standard;
            Widget.StockItemPrices[0].Price = 10;
            Widget.StockItemPrices.AddNew().PriceBand = trade;
            Widget.StockItemPrices[1].Price = 8;
            Widget.Update();
            new WarehouseItem { Item = Widget, Warehouse = Warehouse, FreeStockAvailable = 50 }.Update();
        }

        /// <summary>An order of three widgets as the CRM sends it.</summary>
        public string OrderXml()
        {
            return "<orders state='created' crmid='9001'><accountid>" + Customer.PrimaryKey.GetInt64() + "</accountid><currency>GBP</currency>" +
                "<billaddress>1 High Street</billaddress><shipaddress>2 Dock Road</shipaddress><orderitems state='created'><orderitems state='created' crmid='line1'>" +
                "<productid>" + Widget.PrimaryKey.GetInt64() + "</productid><uomid>" + Each.PrimaryKey.GetInt64() + "</uomid><quantity>3</quantity><listprice>8</listprice>" +
                "<linetype>i</linetype><erplocation>" + Warehouse.PrimaryKey.GetInt64() + "</erplocation><linenumber>1</linenumber><donotreprice>false</donotreprice>" +
                "</orderitems></orderitems></orders>";
        }
    }

    /// <summary>Prices and order values on a stocked company.</summary>
    public class OrderAndPricingTests : ErpStore
    {
        private readonly StockedCompany _stock;

        public OrderAndPricingTests()
        {
            _stock = new StockedCompany();
        }

        [Fact]
        public void CheckPriceAndPricingDetailsTakeTheCustomersBand()
        {
            Pricing pricing = new Pricing { AccountId = _stock.Customer.PrimaryKey.GetInt64().ToString(), ProductId = _stock.Widget.PrimaryKey.GetInt64().ToString(),
                UomId = _stock.Each.PrimaryKey.GetInt64().ToString(), Quantity = 3, Currency = "GBP", LineType = "i" };
            Pricing price = _integration.CheckPrice(pricing, _header);
            Assert.Equal(8m, price.ListPrice);
            Assert.Equal(4.8m, price.Tax);

            OrderDetailInformation order = new OrderDetailInformation { AccountId = pricing.AccountId, Currency = "GBP", LineItemDetails = new[]
            {
                new Sage.Web.Services.Framework.Data.LineItemDetail { LineType = "i", ProductId = pricing.ProductId, UomId = pricing.UomId, Quantity = 2 }
            } };
            PricingDetail details = _integration.GetPricingDetails(order, _header, null);
            Assert.True(details.Result, details.ErrorMessage);
            Assert.Equal(16m, details.NetAmt);
        }

        [Fact]
        public void PriceServiceInformationPricesAStockCodeForAnAccountNumber()
        {
            Sage.Web.Services.PriceServiceResponse price = _integration.GetPriceServiceInformation(new CyraliaSessionContext(1, "Demo"),
                new Sage.Web.Services.PriceServiceInformation { CustomerAccountNumber = "TRA001", StockItemCode = "WIDGET", Quantity = 3 });
            Assert.Equal(8m, price.PriceBeforeDiscount);
            Assert.Equal(0m, price.DiscountPercent);
        }

        [Fact]
        public void AFailedOrderAnswersTheErpsMessageAndLeavesNoQuote()
        {
            TransactionResult result = Execute("orders", _stock.OrderXml().Replace("<uomid>" + _stock.Each.PrimaryKey.GetInt64() + "</uomid>", ""));
            Assert.Equal(TransactionStatus.FatalError, result.Status);
            Assert.Equal("Unit of measure must be specified.", result.Message);
            SOPOrderReturns documents = new SOPOrderReturns();
            documents.Find();
            Assert.True(documents.IsEmpty);
        }

        [Fact]
        public void AQuoteTakesTheCustomersLineDiscountOffEachUnit()
        {
            _stock.Customer.LineDiscountPercent = 5;
            _stock.Customer.Update();
            TransactionResult result = Execute("quotes", _stock.OrderXml().Replace("orders", "quotes").Replace("orderitems", "quoteitems").Replace("<listprice>8<", "<listprice>10<"));
            Assert.True(result.Status == TransactionStatus.Success, result.Message);

            SOPOrderReturn quote = new SOPOrderReturns().First;
            Assert.Equal(28.5m, quote.TotalNetValue);
            Assert.Equal(5.7m, quote.TotalTaxValue);
        }

        [Fact]
        public void AProductFamilyLineGoesToTheCrmAsAnInventoryItem()
        {
            Assert.Equal(TransactionStatus.Success, Execute("orders", _stock.OrderXml()).Status);
            SOPOrderReturnLine line = new SOPOrders().First.Lines[0];
            line.StockItemType = StockItemTypeEnum.ProductFamily;
            line.Update();

            ChangeLog log = _integration.GetChangeLog(new CyraliaSessionContext(1, "Demo"), "orders", null, null);
            Assert.Equal("i", log.ChangeLogInstances[0].Instance.SelectSingleNode("orderitems/orderitems/linetype").InnerText);
        }

        [Fact]
        public void AnOrderHeaderIsTotalledFromItsLines()
        {
            OrderHeader header = new OrderHeader { DiscountOrSurchargeType = DiscountOrSurchargeTypeEnum.Discount, Lines = new List<OrderLine>
            {
                new OrderLine { TaxCode = 1, LineTotalValue = 24, LineType = LineTypeEnum.Standard },
                new OrderLine { TaxCode = 1, LineTotalValue = 16, LineType = LineTypeEnum.Standard }
            } };
            OrderHeader evaluated = _integration.EvaulateOrderHeader(new CyraliaSessionContext(1, "Demo"), header);
            Assert.Equal(40m, evaluated.TotalNetValue);
            Assert.Equal(48m, evaluated.TotalGrossValue);
        }
    }
}
