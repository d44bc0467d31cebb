using System.Reflection;
using System.Resources;


namespace Sage.Web.Services.CardProcessing.Common
{
	/// <summary>
	/// Card processing Error provider
	/// </summary>
	/// <remarks>
	/// User class for managing error messages and numbers, all messges are stored
	/// in the Errors resource.
	/// Error constants stores all numbers for card processing
	/// </remarks>
	public class CardProcessingErrorProvider
	{

		/// <summary>
		/// These numbers map to resource keys "Error" plus the number, for example 13 reads
		/// "Error13". Renumbering a constant changes which message it gets.
		/// </summary>
		public const short VendorIDError = 1;
		public const short AmountOutfRangeError = 2;
		public const short DescriptionTooLongError = 3;
		public const short CardHolderTooLongError = 4;
		public const short AddressTooLongError = 5;
		public const short PostCodeTooLongError = 6;
		public const short ExpiryDateFormatError = 7;
		public const short StartDateFormatError = 8;
        public const short RelatedProcessorTransactionIDError = 9;
		public const short RelatedTransactionIDError = 10;
		public const short RelatedSecurityKeyError = 11;
		public const short RelatedAuthorisationNumberError = 12;
		public const short CardHolderError = 13;
		public const short CardTypeError = 14;
		public const short CardNumberError = 15;
		public const short ExpiryDateError = 16;
		public const short CV2Error = 17;
		public const short AddressError = 18;
		public const short PostCodeError = 19;
		public const short CurrencyError =20;
		public const short GeneralError =21;
		public const short DeclinedError =22;
		public const short RejectedRequestError =23;
		public const short UnknownTransactionTypeError =24;
		public const short AmountError =25;
		public const short DescriptionError =26;
		public const short StartDateError =27;
		public const short IssueNumberError =28;
        /// <summary>
        /// Zero is not used, because a response with ErrorCode 0 is taken to have no error.
        /// </summary>
        public const short ConfigurationError = 29;

        /// <summary>
        /// The codes by name, as the web service sets them.
        /// </summary>
        public enum ErrorCodes { GatewayConnectionException = 29 }
		
		

		/// <summary>
		/// Get Card processing error message, for given error number.
		/// </summary>
		/// <param name="errorNumber">ErrorNumber</param>
		/// <returns>Error Message string</returns>
		public static string GetErrorMessage(short errorNumber)
		{
			string errorMessage;
			// This must match the default namespace plus the name of the Errors resource file
			// embedded in this assembly.
			string resource = "Sage.Web.Services.CardProcessing.Common.Errors";

			try
			{
				// The manager reads from the assembly that holds this class, not from the caller's
				// assembly.
				ResourceManager resourceManager = new ResourceManager(resource, System.Reflection.Assembly.GetExecutingAssembly());
				// GetString returns null when no entry exists for the number, so an unknown code
				// can give a null message rather than an empty one.
				errorMessage = resourceManager.GetString("Error" + errorNumber.ToString());
			}
			catch
			{
				// Any failure in the lookup, such as a missing resource, yields an empty message
				// instead of an exception.
				errorMessage = "";
			}
			return errorMessage;
		}

	}
}
