using System;

namespace Sage.Web.Services.CardProcessing.Common
{
	/// <summary>
	/// all parameters for card processing could be sent using this class
	/// </summary>
	public class CardProcessingRequest
	{
		//general
		//vendorID, last processed transaction id, transaction type, transaction description, amount
		private string _TransactionID;
		/// <summary>
		/// Each property is a plain field with no checks, so any value, including null or empty, is
		/// stored as given.
		/// </summary>
		private string _Vendor;
		private CardTransactionTypeEnum _TransactionType;
		private string _Description;
		private decimal _Amount;
        /// <summary>
        /// Currency is the only one of the general fields that the shared validator requires.
        /// </summary>
        private string _Currency;

		//card
		private string _CardNumber;
		private string _CardHolder;
		/// <summary>
		/// DateTime.MinValue is the unset value; the shared validator treats an ExpiryDate of
		/// MinValue as missing.
		/// </summary>
		private DateTime _StartDate;
		private DateTime _ExpiryDate;
		private string _IssueNumber;
		private string _CardType;
		/// <summary>
		/// CV2, IssueNumber and StartDate are not checked by the shared validator.
		/// </summary>
		private string _CV2;
		private string _BillingAddress;
		private string _BillingPostCode;

        //Batch
        private string _RelatedProcessorTransactionId;
		/// <summary>
		/// The Related fields describe an earlier transaction and are left empty for a new payment.
		/// </summary>
		private string _RelatedTransactionId;
		private string _RelatedSecurityKey;		
		private string _RelatedAuthNumber;

        //Security
        private string _Username;
        /// <summary>
        /// The password is held as plain text in this object for as long as the request lives.
        /// </summary>
        private string _Password;
        private string _CompanyName;
        /// <summary>
        /// CompanyNumber is an int, so zero is its unset value.
        /// </summary>
        private int _CompanyNumber;

		/// <summary>
		/// Transaction ID of the request
		/// </summary>
		public string TransactionID
		{
			get{return _TransactionID;}
			set {_TransactionID = value;}
		}

		/// <summary>
		/// Vendor who is making the transaction request
		/// </summary>
		public string Vendor
		{
			get{return _Vendor;}
			set {_Vendor = value;}
		}

		/// <summary>
		/// Type of transaction 
		/// </summary>
		public CardTransactionTypeEnum TransactionType
		{
			get{return _TransactionType;}
			set{_TransactionType = value;}
		}

		/// <summary>
		/// Description of transaction
		/// </summary>
		public string Description
		{
			get{return _Description;}
			set{_Description = value;}
		}

		/// <summary>
		/// Amount to be transacted
		/// </summary>
		public decimal Amount
		{
			get{return _Amount;}
			set{_Amount = value;}
		}

        /// <summary>
        /// Currency to be transacted in
        /// </summary>
        public string Currency
        {
            get { return _Currency; }
            set { _Currency = value; }
        }

		/// <summary>
		/// Card number
		/// </summary>
		public string CardNumber
		{
			get{return _CardNumber;}
			set{_CardNumber = value;}
		}

		/// <summary>
		/// CardHolder name
		/// </summary>
		public string CardHolder
		{
			get{return _CardHolder;}
			set{_CardHolder = value;}
		}

		/// <summary>
		/// Card start date if applicable
		/// </summary>
		public DateTime StartDate
		{
			get{return _StartDate;}
			set{_StartDate = value;}
		}

		/// <summary>
		/// Card expiry date
		/// </summary>
		public DateTime ExpiryDate
		{
			get{return _ExpiryDate;}
			set{_ExpiryDate = value;}
		}

		/// <summary>
		/// Card issue number if applicable
		/// </summary>
		public string IssueNumber
		{
			get{return _IssueNumber;}
			set{_IssueNumber = value;}
		}

		/// <summary>
		/// CardType like Visa, Master, Switch, Visa Credit, Ect
		/// </summary>
		public string CardType
		{
			get{return _CardType;}
			set{_CardType = value;}
		}

		/// <summary>
		/// CV2, digits on card back
		/// </summary>
		public string CV2
		{
			get{return _CV2;}
			set{_CV2 = value;}
		}

		/// <summary>
		/// card holder billing address
		/// </summary>
		public string BillingAddress
		{
			get{return _BillingAddress;}
			set{_BillingAddress = value;}
		}

		/// <summary>
		/// card holder billing post code
		/// </summary>
		public string BillingPostCode
		{
			get{return _BillingPostCode;}
			set{_BillingPostCode = value;}
		}

        /// <summary>
        /// Processor transaction id of previous transaction.  This parameter is required
        /// for refund, repeat and void transactions.  Should be left empty for payment 
        /// and deferred transactions
        /// </summary>
        public string RelatedProcessorTransactionId
        {
            get { return _RelatedProcessorTransactionId; }
            set { _RelatedProcessorTransactionId = value; }
        }

		/// <summary>
		/// previous processed transaction ID for Refund, repeat and
		/// Void transaction
		/// </summary>
		public string RelatedTransactionId
		{
			get{return _RelatedTransactionId;}
			set{_RelatedTransactionId = value;}
		}

		/// <summary>
		/// previous processed transaction Security key for Refund, repeat and
		/// Void transaction
		/// </summary>
		public string RelatedSecurityKey
		{
			get{return _RelatedSecurityKey;}
			set{_RelatedSecurityKey = value;}
		}

		/// <summary>
		/// previous processed transaction AuthNumber for Refund, repeat and
		/// Void transaction
		/// </summary>
		public string RelatedAuthNumber
		{
			get{return _RelatedAuthNumber;}
			set{_RelatedAuthNumber = value;}
		}

        /// <summary>
		/// Credentials for company making the transaction
		/// </summary>
        public string Username
        {
            get { return _Username; }
            set { _Username = value; }
        }

        /// <summary>
        /// Credentials for company making the transaction
        /// </summary>
        public string Password
        {
            get { return _Password; }
            set { _Password = value; }
        }

        /// <summary>
        /// Credentials for company making the transaction
        /// </summary>
        public string CompanyName
        {
            get { return _CompanyName; }
            set { _CompanyName = value; }
        }

        /// <summary>
        /// Credentials for company making the transaction
        /// </summary>
        public int CompanyNumber
        {
            get { return _CompanyNumber; }
            set { _CompanyNumber = value; }
        }

	}
}
