using System.Collections.Generic;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using ErpCustomer = Sage.Accounting.SalesLedger.Customer;
using ErpProductGroup = Sage.Accounting.Stock.ProductGroup;
using ErpWarehouse = Sage.Accounting.Stock.Warehouse;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using Xunit;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    /// <summary>
    /// A company with tax codes 0 (0%) and 1 (20%), a customer on the Trade price band and a widget priced 10.00 (standard)
    /// and 8.00 (trade), held in the main warehouse.
    /// </summary>
    public abstract class StockedCompany : ErpTestBase
    {
        protected readonly ErpCustomer _customer;
        protected readonly Sage.Accounting.Stock.StockItem _widget;
        protected readonly Unit _each;
        protected readonly ErpWarehouse _warehouse = new ErpWarehouse { Name = "Main" };

        protected StockedCompany()
        {
            CurrencyISOCode pound = new CurrencyISOCode { Code = "GBP" };
            FinancialCurrency currency = new FinancialCurrency { CurrencyISOCode = pound, CoreCurrencyRate = 1 };
            currency.Update();
            new TaxCode { Code = 0, Name = "Zero rated", TaxRate = 0 }.Update();
            TaxCode standardTax = new TaxCode { Code = 1, Name = "Standard", TaxRate = 20 };
            standardTax.Update();
            PriceBand standard = new PriceBand { Name = "Standard", ThisIsTheStandardBand = true };
            PriceBand trade = new PriceBand { Name = "Trade" };
            standard.Update();
            trade.Update();

            _customer = new ErpCustomer { Reference = "ABB001", Name = "Abbey Ltd", Currency = currency, DefaultTaxCode = standardTax, PriceBandID = trade.PrimaryKey.GetInt64() };
            _customer.Update();

            _each = new Unit { Name = "Each", MultipleOfBaseUnit = 1 };
            _widget = new Sage.Accounting.Stock.StockItem { Code = "WIDGET", Name = "Widget", TaxCode = standardTax, ProductGroup = new ErpProductGroup { Code = "GEN" } };
            StockItemUnit unit = _widget.Units.AddNew();
            unit.Unit = _each;
            unit.MultipleOfBaseUnit = 1;
            _widget.StockItemPrices.AddNew().PriceBand = standard;
            _widget.StockItemPrices[0].Price = 10;
            _widget.StockItemPrices.AddNew().PriceBand = trade;
            _widget.StockItemPrices[1].Price = 8;
            _widget.Update();
            new WarehouseItem { Item = _widget, Warehouse = _warehouse, FreeStockAvailable = 50 }.Update();
        }
    }

    public class PricingTests : StockedCompany
    {
        protected ERPData PriceRequest(decimal quantity)
        {
            ERPData request = new ERPData();
            request.DataList.Add(PriceServiceUtilities.FIELD_ACCOUNTID, (int)_customer.PrimaryKey.GetInt64());
            request.DataList.Add(PriceServiceUtilities.FIELD_PRODUCTID, _widget.PrimaryKey.GetInt64().ToString());
            request.DataList.Add(PriceServiceUtilities.FIELD_UOMID, _each.PrimaryKey.GetInt64().ToString());
            request.DataList.Add(PriceServiceUtilities.FIELD_QUANTITY, quantity);
            request.DataList.Add(PriceServiceUtilities.FIELD_CURRENCY, "GBP");
            request.DataList.Add(PriceServiceUtilities.FIELD_LINETYPE, LineTypeEnum.Standard);
            request.DataList.Add(PriceServiceUtilities.FIELD_ISPROSPECTACCOUNT, false);
            request.DataList.Add(PriceServiceUtilities.FIELD_DONOTREPRICE, false);
            request.DataList.Add(PriceServiceUtilities.FIELD_QUOTEDPRICE, 0m);
            return request;
        }

        [Fact]
        public void CheckPriceTakesTheCustomersPriceBandAndWorksOutTax()
        {
            ERPData price = ((PriceServiceEntity)new EntityFactory().Create("priceserviceentity")).CheckPrice(PriceRequest(3));
            Assert.Equal(8m, price.DataList[PriceServiceUtilities.FIELD_PRICEBEFOREDISCOUNT]);
            Assert.Equal(24m, price.DataList[PriceServiceUtilities.FIELD_QUOTEDPRICETOTAL]);
            Assert.Equal(4.8m, price.DataList[PriceServiceUtilities.FIELD_TAX]);
            Assert.Equal("GBP", price.DataList[PriceServiceUtilities.FIELD_CURRENCY]);
        }

        /// <summary>An order header as the CRM sends it: every value named, totals zero, the given lines.</summary>
        private static ERPData Header(decimal discountPercent, params ERPData[] lines)
        {
            ERPData header = new ERPData();
            foreach (string name in new[] { OrderHeaderUtilities.VALUE_SETTLEMENTDISCPERCENT, OrderHeaderUtilities.VALUE_TOTALBASETAXVALUE,
                OrderHeaderUtilities.VALUE_TOTALCHARGESVALUE, OrderHeaderUtilities.VALUE_TOTALDISCOUNTEDNETVALUE, OrderHeaderUtilities.VALUE_TOTALDISCOUNTVALUE,
                OrderHeaderUtilities.VALUE_TOTALGOODSVALUE, OrderHeaderUtilities.VALUE_TOTALGROSSVALUE, OrderHeaderUtilities.VALUE_TOTALGROSSVALUEINCLSETTDISC,
                OrderHeaderUtilities.VALUE_TOTALNETVALUE })
            {
                header.DataList.Add(name, 0m);
            }
            header.DataList.Add(OrderHeaderUtilities.VALUE_DOCUMENTDISCOUNTPERCENTVALUE, discountPercent);
            header.DataList.Add(OrderHeaderUtilities.VALUE_SETTLEMENTDISCDAYS, 0);
            header.DataList.Add(OrderHeaderUtilities.VALUE_AREPRICESTAXINCLUSIVE, false);
            header.DataList.Add(OrderHeaderUtilities.VALUE_TAXONLYDOCUMENT, false);
            header.DataList.Add(OrderHeaderUtilities.VALUE_DISCOUNTORSURCHARGETYPE, DiscountOrSurchargeTypeEnum.Discount);
            header.DataList.Add(OrderHeaderUtilities.VALUE_LINES, new List<ERPData>(lines));
            return header;
        }

        private static ERPData Line(ERPData line, decimal total)
        {
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETOTALVALUE, total);
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETAXVALUE, 0m);
            line.DataList.Add(OrderHeaderUtilities.VALUE_LINETAXCODE, 1);
            line.DataList[OrderHeaderUtilities.VALUE_LINETYPE] = LineTypeEnum.Standard;
            return line;
        }

        [Fact]
        public void PricingDetailsPriceEachLineAndTotalTheOrder()
        {
            ERPData details = new PriceServiceEntity().GetPricingDetails(Header(10, Line(PriceRequest(3), 24), Line(PriceRequest(2), 16)));
            Assert.Equal(24m, ((List<ERPData>)details.DataList[OrderHeaderUtilities.VALUE_LINES])[0].DataList[PriceServiceUtilities.FIELD_QUOTEDPRICETOTAL]);
            Assert.Equal(36m, details.GetDecimal(OrderHeaderUtilities.VALUE_TOTALDISCOUNTEDNETVALUE));
            Assert.Equal(43.2m, details.GetDecimal(OrderHeaderUtilities.VALUE_TOTALGROSSVALUE));

            OrderDetail orderDetail = new OrderDetail
            {
                AccountId = _customer.PrimaryKey.GetInt64().ToString(), DiscountType = "0", Currency = "GBP",
                LineItemDetails = new[] { new LineItemDetail { LineType = "i", ProductId = _widget.PrimaryKey.GetInt64().ToString(), UomId = _each.PrimaryKey.GetInt64().ToString(), Quantity = 5 } }
            };
            PricingDetail pricing = new PriceServiceEntity().GetPricingDetails(orderDetail);
            Assert.Equal(40m, pricing.NetAmt);
            Assert.Equal(48m, pricing.GrossAmt);
        }

        [Fact]
        public void OrderHeaderIsTotalledPerTaxCodeLessTheDocumentDiscount()
        {
            ERPData header = Header(10, Line(new ERPData(), 100), Line(new ERPData(), 50));
            new OrderHeaderUtilities().EvaulateOrderHeader(header);
            Assert.Equal(150m, header.GetDecimal(OrderHeaderUtilities.VALUE_TOTALNETVALUE));
            Assert.Equal(15m, header.GetDecimal(OrderHeaderUtilities.VALUE_TOTALDISCOUNTVALUE));
            Assert.Equal(27m, header.GetDecimal(OrderHeaderUtilities.VALUE_TOTALBASETAXVALUE));
            Assert.Equal(162m, header.GetDecimal(OrderHeaderUtilities.VALUE_TOTALGROSSVALUE));
        }
    }
}
