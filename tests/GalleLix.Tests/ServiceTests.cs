using System;
using System.Collections.Generic;
using System.Linq;
using Mono.Data.Sqlite;
using Sage.Accounting;
using Sage.ObjectStore;
using Xunit;
using Xunit.Abstractions;

[assembly: TestCollectionOrderer("GalleLix.Tests.ServicesLast", "GalleLix.Tests")]

namespace GalleLix.Tests
{
    /// <summary>
    /// Once System.Web has started in this process, ConfigurationManager reads machine.config instead of App.config:
    /// the services, hosted here, run after the tests that read App.config.
    /// </summary>
    public class ServicesLast : ITestCollectionOrderer
    {
        public IEnumerable<ITestCollection> OrderTestCollections(IEnumerable<ITestCollection> testCollections)
        {
            return testCollections.OrderBy(c => c.DisplayName.Contains("ServiceTests"));
        }
    }

    /// <summary>The site with a stocked company "Demo" in its ERP store.</summary>
    public sealed class StockedSite
    {
        public readonly StockedCompany Stock;

        public StockedSite()
        {
            SoapSite.Post("SageSLX.asmx", "http://www.erp-vendor.example/", "HelloWorld", "");
            ObjectStoreDatabase.Path = System.IO.Path.Combine(SoapSite.Folder, "erp.sqlite");
            new Company { Name = "Demo" }.Update();
            ErpStore.SeedCustomerAccounts();
            Stock = new StockedCompany();
            SqliteConnection.ClearAllPools();
        }
    }

    /// <summary>Each service called over SOAP as the CRM calls it, through the web application hosted in this process.</summary>
    public class ServiceTests : IClassFixture<StockedSite>
    {
        private readonly StockedSite _site;

        public ServiceTests(StockedSite site)
        {
            _site = site;
        }

        private static string Header(string ns, string sessionID)
        {
            return "<CheckHeader xmlns=\"" + ns + "\"><UserName>manager</UserName><Password></Password><CompanyName>Demo</CompanyName><SessionId>" + sessionID + "</SessionId></CheckHeader>";
        }

        private static string Between(string text, string tag)
        {
            int start = text.IndexOf("<" + tag + ">");
            Assert.True(start >= 0, text);
            start += tag.Length + 2;
            return text.Substring(start, text.IndexOf("</" + tag + ">", start) - start);
        }

        [Fact]
        public void TheIntegrationServiceOpensAndClosesASession()
        {
            const string ns = "http://www.vendor.example";
            string key = Between(SoapSite.Post("FensaTec.asmx", ns, "OpenSession", "", Header(ns, "")), "SessionKey");
            Assert.Contains("<CloseSessionResponse", SoapSite.Post("FensaTec.asmx", ns, "CloseSession", "<SessionKey>" + key + "</SessionKey>"));
        }

        [Fact]
        public void TheCustomerServiceGivesTheCustomersCredit()
        {
            string answer = SoapSite.Post("Customer.asmx", "http://tempuri.org/", "GetCustomerInformation", "<customerReference>BRO001</customerReference>",
                Header("http://tempuri.org/", "customer"));
            Assert.Equal("100", Between(answer, "AvailableCredit"));
            Assert.Equal("true", Between(answer, "OnHold"));
        }

        [Fact]
        public void TheSalesOrderServiceWorksOutLineValuesAndCreatesAnOrder()
        {
            const string ns = "http://www.erp-vendor.example";
            string line = SoapSite.Post("SageSalesOrderService.asmx", ns, "GetOrderLineValues", "<orderLineValues><Quantity>2</Quantity><UnitPrice>10</UnitPrice>" +
                "<TaxCode>1</TaxCode><UnitDiscount>10</UnitDiscount><UnitDiscountIsPercent>true</UnitDiscountIsPercent><TradingMultipleOfStock>1</TradingMultipleOfStock>" +
                "<PricingMultipleOfStock>1</PricingMultipleOfStock></orderLineValues>", Header(ns, "order"));
            Assert.Equal("18", Between(line, "LineTotal"));

            string order = SoapSite.Post("SageSalesOrderService.asmx", ns, "CreateOrderQuote", "<OrderQuote><Instance>" + _site.Stock.OrderXml().Replace("<orders ", "<orders xmlns='' ") +
                "</Instance></OrderQuote>", Header(ns, "order"));
            Assert.Contains("<EntityName>orders</EntityName>", order);
            Assert.DoesNotContain("FatalError", order);
        }

        [Fact]
        public void TheOrderSummaryOffersTheShippingAddressLineByLineWithItsPostcode()
        {
            Sage.Accounting.SalesLedger.Customer customer = _site.Stock.Customer;
            customer.MainAddress.AddressLine1 = "4 Quay St";
            customer.MainAddress.PostCode = "HU1 2AB";
            customer.Update();
            SqliteConnection.ClearAllPools();

            string page = SoapSite.Get("FensaTec/Orders/Summary.aspx", "account_id=" + customer.PrimaryKey.GetInt64() + "&order_id=1");
            Assert.Matches("<textarea [^>]*tx_shippingAddress[^>]*>\\s*4 Quay St(\\r?\\n){4}HU1 2AB</textarea>", page);
        }

        [Fact]
        public void TheLineItemPageOffersTheStockedProducts()
        {
            string page = SoapSite.Get("FensaTec/Orders/AddLineItemStandard.aspx", "");
            Assert.Matches("<select [^>]*dp_product\"[^>]*>\\s*<option value=\"" + _site.Stock.Widget.PrimaryKey.GetInt64() + "\">Widget</option>", page);
        }

        [Fact]
        public void TheCardServiceGivesTransactionIDsAndAnswersAGatewayErrorWithoutItsSettings()
        {
            const string ns = "http://www.cardservices.example";
            Assert.True(Guid.TryParse(Between(SoapSite.Post("SageCardProcessing.asmx", ns, "GetTransactionID", ""), "GetTransactionIDResult"), out Guid _));
            string answer = SoapSite.Post("SageCardProcessing.asmx", ns, "ProcessTransaction", "<oRequest><CompanyNumber>7</CompanyNumber><CompanyName>Demo</CompanyName>" +
                "<TransactionType>Payment</TransactionType><Amount>25.5</Amount><Currency>GBP</Currency></oRequest>");
            Assert.Equal("29", Between(answer, "ErrorCode"));
        }
    }
}
