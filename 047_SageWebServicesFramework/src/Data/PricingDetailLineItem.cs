/*
 * Carries one line item's pricing values as plain get/set properties over private fields, so
 * XmlSerializer can write and read it as XML in the namespace set on the class. No property
 * validates, rounds or derives anything: totals, sums, rates and tax are stored exactly as the
 * caller assigns them, and nothing keeps them consistent with one another.
 */
using System.Xml.Serialization;

namespace Sage.Web.Services.Framework.Data
{
    /// <summary>
    /// The namespace applies when this type is the root of the serialized document; when it appears
    /// as a member of another serialized type, that type's mapping decides the element namespace.
    /// </summary>
    [XmlRoot(Namespace = "http://www.vendor.example")]
    public class PricingDetailLineItem
    {
        /// <summary>
        /// The private fields are not serialized themselves; each public property becomes an
        /// element named after it, and string properties left null are omitted from the output.
        /// </summary>
        private string _lineItemIdField;
        /// <summary>
        /// Decimal fields start at zero, so an unset amount serializes as 0 rather than being
        /// absent.
        /// </summary>
        private decimal _discountField;
        private decimal _discountSumField;
        private decimal _listPriceField;
        private decimal _quotedPriceField;
        private decimal _quotedPriceTotalField;
        private string _synchMessageField;
        private string _repricingStatusField;
        private decimal _taxRateField;
        private decimal _discountRateField;
        private decimal _taxField;
        private string _lineTypeField;
        private string _descriptionField;

        public string LineItemId
        {
            get
            {
                return _lineItemIdField;
            }
            set
            {
                _lineItemIdField = value;
            }
        }

        public decimal Discount
        {
            get { return _discountField; }
            set { _discountField = value; }
        }

        public decimal DiscountSum
        {
            get
            {
                return _discountSumField;
            }
            set
            {
                _discountSumField = value;
            }
        }

        public decimal ListPrice
        {
            get
            {
                return _listPriceField;
            }
            set
            {
                _listPriceField = value;
            }
        }

        public decimal QuotedPrice
        {
            get
            {
                return _quotedPriceField;
            }
            set
            {
                _quotedPriceField = value;
            }
        }

        /// <summary>
        /// Stored independently of QuotedPrice; nothing here multiplies or sums to produce it.
        /// </summary>
        public decimal QuotedPriceTotal
        {
            get
            {
                return _quotedPriceTotalField;
            }
            set
            {
                _quotedPriceTotalField = value;
            }
        }

        public string SynchMessage
        {
            get
            {
                return _synchMessageField;
            }
            set
            {
                _synchMessageField = value;
            }
        }

        public string RepricingStatus
        {
            get
            {
                return _repricingStatusField;
            }
            set
            {
                _repricingStatusField = value;
            }
        }

        public decimal TaxRate
        {
            get
            {
                return _taxRateField;
            }
            set
            {
                _taxRateField = value;
            }
        }

        public decimal DiscountRate
        {
            get
            {
                return _discountRateField;
            }
            set
            {
                _discountRateField = value;
            }
        }

        /// <summary>
        /// Not computed from TaxRate; a caller changing one must update the other itself.
        /// </summary>
        public decimal Tax
        {
            get
            {
                return _taxField;
            }
            set
            {
                _taxField = value;
            }
        }

        public string LineType
        {
            get { return _lineTypeField; }
            set { _lineTypeField = value; }
        }

        public string Description
        {
            get
            {
                return _descriptionField;
            }

            set
            {
                _descriptionField = value;
            }
        }
    }

}
