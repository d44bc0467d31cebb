using System;
using System.Resources;


namespace Sage.Web.Services.CardProcessing.Common
{
	/// <summary>
	/// Card details validator
	/// </summary>
	public class CardDetailsValidator
	{
		/// <summary>
		/// Validate card processing Request
		/// </summary>
		/// <param name="oRequest">CardProcessingRequest</param>
		/// <param name="oResponse">CardProcessingResponse</param>
		/// <returns>CardProcessingResponse</returns>
		public CardProcessingResponse Validate(CardProcessingRequest oRequest, CardProcessingResponse oResponse)
		{
			//set default status
			CardTransactionStatusEnum status = CardTransactionStatusEnum.INVALID;

			//validate card holder
            if (string.IsNullOrEmpty(oRequest.CardHolder))
				oResponse.ErrorCode = CardProcessingErrorProvider.CardHolderError;

			//validate card type
            else if (string.IsNullOrEmpty(oRequest.CardType))
				oResponse.ErrorCode = CardProcessingErrorProvider.CardTypeError;

			//validate card number
            else if (string.IsNullOrEmpty(oRequest.CardNumber))
				oResponse.ErrorCode = CardProcessingErrorProvider.CardNumberError;

			//validate expiry date
            else if (DateTime.MinValue.Equals(oRequest.ExpiryDate))
				oResponse.ErrorCode = CardProcessingErrorProvider.ExpiryDateError;

			//validate currency 
            else if (string.IsNullOrEmpty(oRequest.Currency))
				oResponse.ErrorCode = CardProcessingErrorProvider.CurrencyError;

			else
				//success
				status = CardTransactionStatusEnum.OK;

			
			//look up error message if any
			if(oResponse.ErrorCode != 0)
			{
				// Only the first failing check sets a code, in the order holder, type, number,
				// expiry, currency, so a request with several gaps reports just one error. A
				// nonzero code already on the response is looked up too, even when every check
				// passed.
				oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
				// StatusDetail is blanked so no earlier text sits beside the validation error.
				oResponse.StatusDetail = "";
			}

				
				
				//return status
				oResponse.Status = status;

			// The same response object passed in is changed and returned; Status is always
			// overwritten, as OK or INVALID.
			return oResponse;
		}
	}
}
