/*
 * A mutable property bag that carries one card transaction's data: vendor, type, amount, card and
 * billing details, links to an earlier transaction, and login fields. The settings form fills one
 * instance for a payment and a second one for a refund, then passes each to
 * ProtxCardProcessor.Send. Every property simply reads or writes its backing field. No setter
 * validates, trims or copies anything, so null, empty and out-of-range values are stored exactly
 * as given.
 */
using System;
using Sage.Web.Services.CardProcessing.Common;

namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    public class CardProcessingRequest
    {
        /// <summary>
        /// The settings form sets this to a fresh Guid string for each request. A refund copies the
        /// payment's value into RelatedTransactionId, which is how the two requests are tied
        /// together on this side.
        /// </summary>
        private string _TransactionID;
        public string TransactionID
        {
            get
            {
                return _TransactionID;
            }
            set
            {
                _TransactionID = value;
            }
        }

        private string _Vendor;
        public string Vendor
        {
            get
            {
                return _Vendor;
            }
            set
            {
                _Vendor = value;
            }
        }


        /// <summary>
        /// Holds the request type. The form uses CardTransactionTypeEnum.Payment for its check
        /// payment and CardTransactionTypeEnum.Refund for the refund that undoes it.
        /// </summary>
        private CardTransactionTypeEnum _TransactionType;
        public CardTransactionTypeEnum TransactionType
        {
            get
            {
                return _TransactionType;
            }
            set
            {
                _TransactionType = value;
            }
        }



        private string _Description;
        public string Description
        {
            get
            {
                return _Description;
            }
            set
            {
                _Description = value;
            }
        }


        /// <summary>
        /// Stored as a decimal with no scale or sign check. The form sends 1 together with Currency
        /// "GBP" for both the payment and the refund.
        /// </summary>
        private decimal _Amount;
        public decimal Amount
        {
            get
            {
                return _Amount;
            }
            set
            {
                _Amount = value;
            }
        }



        private string _Currency;
        public string Currency
        {
            get
            {
                return _Currency;
            }
            set
            {
                _Currency = value;
            }
        }


        /// <summary>
        /// Kept as a string so that leading zeros survive and no numeric range applies. Nothing
        /// here checks its length or format.
        /// </summary>
        private string _CardNumber;
        public string CardNumber
        {
            get
            {
                return _CardNumber;
            }
            set
            {
                _CardNumber = value;
            }
        }


        private string _CardHolder;
        public string CardHolder
        {
            get
            {
                return _CardHolder;
            }
            set
            {
                _CardHolder = value;
            }
        }


        /// <summary>
        /// DateTime is a value type, so a request that never sets this holds DateTime.MinValue. The
        /// form's refund request leaves it unset and sets only ExpiryDate.
        /// </summary>
        private DateTime _StartDate;
        public DateTime StartDate
        {
            get{
                return _StartDate;
            }
            set{
                _StartDate = value;
            }
        }


        private DateTime _ExpiryDate;
        public DateTime ExpiryDate
        {
            get{
                return _ExpiryDate;
            }
            set{
                _ExpiryDate = value;
            }
        }

        private string _IssueNumber;
        public string IssueNumber
        {
            get
            {
                return _IssueNumber;
            }
            set
            {
                _IssueNumber = value;
            }
        }


        private string _CardType;
        public string CardType
        {
            get
            {
                return _CardType;
            }
            set
            {
                _CardType = value;
            }
        }


        /// <summary>
        /// The card security code, held as a string with no check on its length.
        /// </summary>
        private string _CV2;
        public string CV2
        {
            get
            {
                return _CV2;
            }
            set
            {
                _CV2 = value;
            }
        }


        private string _BillingAddress;
        public string BillingAddress
        {
            get
            {
                return _BillingAddress;
            }
            set
            {
                _BillingAddress = value;
            }
        }



        private string _BillingPostCode;
        public string BillingPostCode
        {
            get
            {
                return _BillingPostCode;
            }
            set
            {
                _BillingPostCode = value;
            }
        }


        /// <summary>
        /// This field and the next three stay unset for a payment. For a refund, the form copies
        /// them from the earlier payment: ProcessorTransactionId, SecurityKey and AuthNumber from
        /// its response, and the TransactionID from its request.
        /// </summary>
        private string _RelatedProcessorTransactionId;
        public string RelatedProcessorTransactionId
        {
            get
            {
                return _RelatedProcessorTransactionId;
            }
            set
            {
                _RelatedProcessorTransactionId = value;
            }
        }

        private string _RelatedTransactionId;
        public string RelatedTransactionId
        {
            get
            {
                return _RelatedTransactionId;
            }
            set
            {
                _RelatedTransactionId = value;
            }
        }

        private string _RelatedSecurityKey;
        public string RelatedSecurityKey
        {
            get
            {
                return _RelatedSecurityKey;
            }
            set
            {
                _RelatedSecurityKey = value;
            }
        }


        private string _RelatedAuthNumber;
        public string RelatedAuthNumber
        {
            get
            {
                return _RelatedAuthNumber;
            }
            set
            {
                _RelatedAuthNumber = value;
            }
        }


        /// <summary>
        /// Neither request built by the settings form sets Username or Password, so both stay null
        /// there.
        /// </summary>
        private string _Username;
        public string Username
        {
            get
            {
                return _Username;
            }
            set
            {
                _Username = value;
            }
        }


        private string _Password;
        public string Password
        {
            get
            {
                return _Password;
            }
            set
            {
                _Password = value;
            }
        }


        private string _CompanyName;
        public string CompanyName
        {
            get
            {
                return _CompanyName;
            }
            set
            {
                _CompanyName = value;
            }
        }

        /// <summary>
        /// An int, so it reads 0 until it is set.
        /// </summary>
        private int _CompanyNumber;
        public int CompanyNumber
        {
            get
            {
                return _CompanyNumber;
            }
            set
            {
                _CompanyNumber = value;
            }
        }
    }
}
