using System;
using Sage.Web.Services.CardProcessing.Common;
using Xunit;

namespace Sage.Web.Services.CardProcessing.Common.Tests
{
    public class CardValidationTests
    {
        private static CardProcessingRequest CompleteRequest()
        {
            CardProcessingRequest request = new CardProcessingRequest();
            request.CardHolder = "A Holder";
            request.CardType = "VISA";
            request.CardNumber = "4929000000006";
            request.ExpiryDate = new DateTime(2030, 12, 1);
            request.Currency = "GBP";
            return request;
        }

        [Fact]
        public void CompleteCardDetailsPassWithoutError()
        {
            CardProcessingResponse response = new CardDetailsValidator().Validate(CompleteRequest(), new CardProcessingResponse());
            Assert.Equal(0, response.ErrorCode);
            Assert.NotEqual(CardTransactionStatusEnum.INVALID, response.Status);
        }

        [Fact]
        public void FirstMissingDetailGivesItsCodeAndMessage()
        {
            CardProcessingRequest request = CompleteRequest();
            request.CardNumber = "";
            request.Currency = null;
            CardProcessingResponse response = new CardDetailsValidator().Validate(request, new CardProcessingResponse());
            Assert.Equal(CardTransactionStatusEnum.INVALID, response.Status);
            Assert.Equal(CardProcessingErrorProvider.CardNumberError, response.ErrorCode);
            Assert.Equal(CardProcessingErrorProvider.GetErrorMessage(CardProcessingErrorProvider.CardNumberError), response.ErrorMessage);
        }

        [Fact]
        public void EveryErrorNumberHasItsOwnMessage()
        {
            Assert.Equal(29, CardProcessingErrorProvider.ConfigurationError);
            for (short n = 1; n <= CardProcessingErrorProvider.ConfigurationError; n++)
                Assert.False(string.IsNullOrEmpty(CardProcessingErrorProvider.GetErrorMessage(n)), "Error" + n);
            Assert.Null(CardProcessingErrorProvider.GetErrorMessage(99));
        }
    }
}
