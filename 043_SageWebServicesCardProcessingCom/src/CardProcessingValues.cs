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
		Abort = 7
	};

	/// <summary>
	/// Card transaction Status catergory
	/// </summary>
	public enum CardTransactionStatusEnum : int
	{
		/// <summary>
		/// OK
		/// </summary>
		OK = 0,
		/// <summary>
		/// Malformed
		/// </summary>
		MALFORMED = 1,
		/// <summary>
		/// Invalid
		/// </summary>
		INVALID = 2,
		/// <summary>
		/// NotAuthed
		/// </summary>
		NOTAUTHED = 3,
		/// <summary>
		/// Rejected
		/// </summary>
		REJECTED = 4,
		/// <summary>
		/// Error
		/// </summary>
		ERROR = 5,
		/// <summary>
		/// ServiceError
		/// </summary>
		SERVICEERROR = 6
	};
	
}
