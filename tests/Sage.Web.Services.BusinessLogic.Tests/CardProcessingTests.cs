using System;
using System.Linq;
using CardGatewayHost;
using System.Collections.Generic;
using Sage.Accounting.Common;
using Sage.Common.DataAccess;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.CardProcessing.Common;
using Xunit;
using Xunit.Abstractions;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    /// <summary>The card gateway and the admin site's SAA services, one pair for the tests of the class.</summary>
    public sealed class CardServices : IDisposable
    {
        public CardServices()
        {
            // The card processors are registered from App.config before the first SOAP call (see CardProcessingLast).
            Assert.NotNull(InjectionFactory<ICardProcessor>.CreateInstance("Protx"));
            Gateway = new CardGateway(18766);
            // The SAA service address of App.config.
            Saa = new SaaListener("http://127.0.0.1:18765/saa/");
            Gateway.Start();
            Saa.Answers["GetServiceAddress/AdminService"] = Saa.BaseUrl + "CyraliaAdminService.asmx";
            Saa.Answers["GetVendorName/7"] = "shop";
            Saa.Answers["GetPaymentProviderName/7"] = "Protx";
            Saa.Answers["GetPaymentURLByTransactionType/7/Payment"] = Gateway.Url;
        }

        public CardGateway Gateway { get; private set; }
        internal SaaListener Saa { get; private set; }

        public void Dispose()
        {
            Gateway.Dispose();
            Saa.Dispose();
        }
    }

    /// <summary>
    /// Outside a web host, once a SOAP call has started Mono's System.Web, ConfigurationManager reads machine.config
    /// instead of App.config: this collection runs after the others have read their settings.
    /// </summary>
    public class CardProcessingLast : ITestCollectionOrderer
    {
        public IEnumerable<ITestCollection> OrderTestCollections(IEnumerable<ITestCollection> testCollections)
        {
            return testCollections.OrderBy(c => c.DisplayName.Contains("CardProcessingTests"));
        }
    }

    public class CardProcessingTests : ErpTestBase, IClassFixture<CardServices>
    {
        private readonly CardGateway _gateway;

        public CardProcessingTests(CardServices services)
        {
            _gateway = services.Gateway;
            _gateway.Authorise = false;
        }

        private static CardProcessingRequest Payment()
        {
            return new CardProcessingRequest
            {
                Username = "webuser", Password = "secret", CompanyNumber = 7, TransactionType = CardTransactionTypeEnum.Payment, TransactionID = "ORD-42",
                Amount = 25.5m, Currency = "GBP", Description = "Order 42", CardHolder = "A Buyer", CardNumber = "4929000000006", CardType = "VISA",
                ExpiryDate = new DateTime(2030, 5, 1), BillingAddress = "1 High Street", BillingPostCode = "AB1 2CD", CV2 = "123"
            };
        }

        [Fact]
        public void PaymentIsLoggedAsACardEntrySentAndTheEntryUpdatedOrRemoved()
        {
            CardProcessingRequest request = Payment();
            CardProcessingCoordinator coordinator = new CardProcessingCoordinator(request);

            CardProcessingResponse declined = coordinator.ProcessRequest();
            Assert.Equal(CardTransactionStatusEnum.CardAuthorisationFailed, declined.Status);
            Assert.Empty(Store.Find<CardEntry>(new Sage.ObjectStore.Query()));

            _gateway.Authorise = true;
            CardProcessingResponse paid = coordinator.ProcessRequest();
            Assert.Equal(CardTransactionStatusEnum.Success, paid.Status);
            Assert.Equal("shop", request.Vendor);
            CardEntry entry = Store.Find<CardEntry>(new Sage.ObjectStore.Query()).Single();
            Assert.Equal(paid.CPTranID, entry.PrimaryKey.GetInt64());
            Assert.Equal("Protx", entry.CPCardProcessor);
            Assert.Equal(25.5m, entry.Value);
            Assert.Equal(paid.AuthNumber, entry.AuthNumber);
            Assert.Equal(paid.ProcessorTransactionId, entry.CardProcessorTranCode);
        }
    }
}
