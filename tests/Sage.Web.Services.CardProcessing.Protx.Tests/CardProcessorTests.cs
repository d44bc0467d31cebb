using System;
using CardGatewayHost;
using Sage.ERPWebServices.SAA.Adapter;
using Sage.Web.Services.CardProcessing.Common;
using Xunit;

namespace Sage.Web.Services.CardProcessing.Protx.Tests
{
    public class CardProcessorTests : IDisposable
    {
        private readonly SaaServiceListener _saa = new SaaServiceListener();
        private readonly CardGateway _gateway = new CardGateway(SaaServiceListener.FreePort());

        public CardProcessorTests()
        {
            _gateway.Start();
            _saa.PaymentUrls["7/Payment"] = _gateway.Url;
            // As the card-processing coordinator does before it uses a processor.
            SAAServiceSettings.Current.Url = _saa.BaseUrl + "CyraliaAdminService.asmx";
            OnlinePaymentConfigurationAPI.Logon("webuser", "secret");
        }

        public void Dispose()
        {
            _gateway.Dispose();
            _saa.Dispose();
        }

        private static CardProcessingRequest Payment()
        {
            return new CardProcessingRequest
            {
                CompanyNumber = 7, TransactionType = CardTransactionTypeEnum.Payment, TransactionID = "ORD-42",
                Vendor = "shop", Amount = 25.5m, Currency = "GBP", Description = "Order 42",
                CardHolder = "A Buyer", CardNumber = "4929000000006", CardType = "VISA", ExpiryDate = new DateTime(2030, 5, 1),
                BillingAddress = "1 High Street", BillingPostCode = "AB1 2CD", CV2 = "123"
            };
        }

        [Fact]
        public void PaymentValidatesIsSentToTheGatewayAndItsReplyParsed()
        {
            CardProcessor processor = new CardProcessor();
            CardProcessingRequest request = Payment();

            // The coordinator goes on to send only when validation reports Success.
            Assert.Equal(CardTransactionStatusEnum.Success, processor.Validate(request).Status);

            CardProcessingResponse declined = processor.Send(request);
            Assert.Equal(CardTransactionStatusEnum.CardAuthorisationFailed, declined.Status);
            Assert.Equal(ErrorCodes.CardAuthorisationFailed, declined.ErrorCode);
            Assert.Contains("declined", declined.StatusDetail);

            _gateway.Authorise = true;
            CardProcessingResponse paid = processor.Send(request);
            Assert.Equal(CardTransactionStatusEnum.Success, paid.Status);
            Assert.Equal("ORD-42", paid.TransactionId);
            Assert.False(string.IsNullOrEmpty(paid.AuthNumber));
            Assert.StartsWith("{", paid.ProcessorTransactionId);
            Assert.Equal("25.5", _gateway.Posts[1]["Amount"]);
            Assert.Equal("0530", _gateway.Posts[1]["ExpiryDate"]);
            Assert.Equal("M", _gateway.Posts[1]["AccountType"]);
        }

        [Fact]
        public void InvalidPaymentFailsValidationWithItsErrorCode()
        {
            CardProcessingRequest request = Payment();
            request.Description = new string('x', 101);

            CardProcessingResponse response = new CardProcessor().Validate(request);

            Assert.Equal(CardTransactionStatusEnum.Failed, response.Status);
            Assert.Equal(ErrorCodes.DescriptionTooLong, response.ErrorCode);
            Assert.False(string.IsNullOrEmpty(response.ErrorMessage));
        }

        [Fact]
        public void TransactionTypeWithoutAGatewayUrlIsNotSent()
        {
            CardProcessingRequest request = Payment();
            request.CompanyNumber = 8;

            CardProcessingResponse response = new CardProcessor().Send(request);

            Assert.Equal(CardTransactionStatusEnum.ConnectionFailed, response.Status);
            Assert.Equal(ErrorCodes.UnableToFindCardProcessorServiceUri, response.ErrorCode);
            Assert.Empty(_gateway.Posts);
        }

        [Fact]
        public void GatewayRejectionOfAMissingFieldIsReportedAsWrongFormat()
        {
            CardProcessingRequest request = Payment();
            request.CardType = "";

            CardProcessingResponse response = new CardProcessor().Send(request);

            Assert.Equal(CardTransactionStatusEnum.RejectedWrongFormat, response.Status);
            Assert.Equal(ErrorCodes.CardProcessorError, response.ErrorCode);
        }
    }
}
