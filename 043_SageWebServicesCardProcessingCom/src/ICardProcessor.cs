namespace Sage.Web.Services.CardProcessing.Common
{
	/// <summary>
	/// This interface must be implemented to all card processors who wish 
	/// to be hosted in card processing service.
	/// </summary>
	public interface ICardProcessor
	{
		/// <summary>
		/// Validates card and transaction by locally checking payment and receiving details
		/// </summary>
		/// <param name="oCardProcessingRequest">CardProcessingRequest class</param>
		/// <returns>CardProcessingResponse class</returns>
		CardProcessingResponse Validate(CardProcessingRequest oCardProcessingRequest);

		/// <summary>
		/// Send card and transaction details to host for transaction completeion
		/// </summary>
		/// <param name="oCardProcessingRequest">CardProcessingRequest class</param>
		/// <returns>CardProcessingResponse class</returns>
		CardProcessingResponse Send(CardProcessingRequest oCardProcessingRequest);
	}
}
