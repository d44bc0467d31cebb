using System;

namespace Sage.Web.Services.CardProcessing.Common
{
	/// <summary>
	/// Card transaction type
	/// </summary>
	public enum CardTransactionTypeEnum : int
	{
		/// <summary>
        /// Transaction type Payment
		/// </summary>
		Payment = 0,
		/// <summary>
        /// Transaction type Refund
        /// </summary>
        Refund = 1,
		/// <summary>
        /// Transaction type Deferred
        /// </summary>
        Deferred = 2,
		/// <summary>
        /// Transaction type Repeat
        /// </summary>
        Repeat = 3,
		/// <summary>
        /// Transaction type deferred repeat
        /// </summary>
        RepeatDeferred = 4,
		/// <summary>
		/// Release a deferred transaction
		/// </summary>
		Release = 5,
		/// <summary>
		/// Cancels a referred transaction
		/// </summary>
		Void = 6,
		/// <summary>
		/// Abort a pending deferred transaction
		/// </summary>
		Abort = 7,
		/// <summary>
		/// Card details check without a payment
		/// </summary>
		Validation = 8,
		/// <summary>
		/// Repeat of an earlier payment, as the accounting card log names it
		/// </summary>
		RepeatPayment = 9,
		/// <summary>
		/// Cancels a payment
		/// </summary>
		PaymentCancel = 10,
		/// <summary>
		/// Cancels a refund
		/// </summary>
		RefundCancel = 11,
		/// <summary>
		/// Voids a transaction
		/// </summary>
		VoidTransaction = 12,
		/// <summary>
		/// Cancels a void
		/// </summary>
		VoidTransactionCancel = 13
	};

	/// <summary>
	/// Card transaction Status catergory
	/// </summary>
	public enum CardTransactionStatusEnum : int
	{
		/// <summary>
		/// OK: the request is valid and not yet sent, or the gateway authorised it. The
		/// processors and the coordinator read it as NotProcessed, Success or Successful.
		/// </summary>
		OK = 0,
		NotProcessed = OK,
		Success = OK,
		Successful = OK,
		/// <summary>
		/// Malformed
		/// </summary>
		MALFORMED = 1,
		RejectedWrongFormat = MALFORMED,
		/// <summary>
		/// Invalid
		/// </summary>
		INVALID = 2,
		Failed = INVALID,
		/// <summary>
		/// NotAuthed
		/// </summary>
		NOTAUTHED = 3,
		CardAuthorisationFailed = NOTAUTHED,
		/// <summary>
		/// Rejected
		/// </summary>
		REJECTED = 4,
		RejectedAVSCV2Check = REJECTED,
		/// <summary>
		/// Error
		/// </summary>
		ERROR = 5,
		RejectedSystemError = ERROR,
		/// <summary>
		/// ServiceError
		/// </summary>
		SERVICEERROR = 6,
		UnexpectedError = SERVICEERROR,
		/// <summary>
		/// The gateway or its configuration could not be reached
		/// </summary>
		ConnectionFailed = 7,
		GatewayError = ConnectionFailed,
		/// <summary>
		/// The gateway referred the payment
		/// </summary>
		Referred = 8
	};
	
}
