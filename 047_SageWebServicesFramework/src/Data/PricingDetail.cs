/*
 * Describes a pricing result for an order or quote, shaped for XmlSerializer: discount, gross, net
 * and tax amounts, a success flag with an error message, and per-line entries. Every property
 * passes straight through to its private field. The serialized element names therefore come from
 * the property names, not the field names.
 */
using System;
using System.Xml.Serialization;

namespace Sage.Web.Services.Framework.Data
{
    /// <summary>
    /// Places the root element in the namespace given here. A reader that deserializes with
    /// XmlSerializer must expect the same namespace, or the root element will not match.
    /// </summary>
    [XmlRootAttribute (Namespace = "http://www.sage.example")]
    public class PricingDetail
    {
        #region Auto-generated code

        /// <summary>
        /// Backs OrderQuoteId even though the field names the two ids in the opposite order. Trace
        /// serialized data by the property name.
        /// </summary>
        private string _quoteOrderIdField;
        /// <summary>
        /// All decimal amounts start at zero, so an amount that was never set cannot be told apart
        /// from a real zero.
        /// </summary>
        private decimal _discountAmtField;
        private decimal _discountPCField;
        private string _discountTypeField;
        private decimal _grossAmtField;
        private decimal _lineItemDiscField;
        private decimal _netAmtField;
        private string _referenceField;
        private decimal _noDiscAmtField;
        private decimal _taxField;
        /// <summary>
        /// Backs PricingListId; the serialized element takes the property's name.
        /// </summary>
        private string _priceListIdField;
        /// <summary>
        /// Starts false, so Result reports false until something sets it; ErrorMessage starts null.
        /// </summary>
        private Boolean _resultField;
        private string _errorMessageField;
        /// <summary>
        /// Null until assigned. XmlSerializer leaves a null array out of the output instead of
        /// writing an empty element.
        /// </summary>
        private PricingDetailLineItem[] _pricingDetailLineItemField;

        /// <remarks/>
        public string OrderQuoteId
        {
            get
            {
                return this._quoteOrderIdField;
            }
            set
            {
                this._quoteOrderIdField = value;
            }
        }

        /// <remarks/>
        public decimal DiscountAmt
        {
            get
            {
                return this._discountAmtField;
            }
            set
            {
                this._discountAmtField = value;
            }
        }

        /// <remarks/>
        public decimal DiscountPC
        {
            get
            {
                return this._discountPCField;
            }
            set
            {
                this._discountPCField = value;
            }
        }

        /// <remarks/>
        public string DiscountType
        {
            get
            {
                return this._discountTypeField;
            }
            set
            {
                this._discountTypeField = value;
            }
        }

        /// <remarks/>
        public decimal GrossAmt
        {
            get
            {
                return this._grossAmtField;
            }
            set
            {
                this._grossAmtField = value;
            }
        }

        /// <remarks/>
        public decimal LineItemDisc
        {
            get
            {
                return this._lineItemDiscField;
            }
            set
            {
                this._lineItemDiscField = value;
            }
        }

        /// <remarks/>
        public decimal NetAmt
        {
            get
            {
                return this._netAmtField;
            }
            set
            {
                this._netAmtField = value;
            }
        }

        /// <remarks/>
        public string Reference
        {
            get
            {
                return this._referenceField;
            }
            set
            {
                this._referenceField = value;
            }
        }

        /// <remarks/>
        public decimal NoDiscAmt
        {
            get
            {
                return this._noDiscAmtField;
            }
            set
            {
                this._noDiscAmtField = value;
            }
        }

        /// <remarks/>
        public decimal Tax
        {
            get
            {
                return this._taxField;
            }
            set
            {
                this._taxField = value;
            }
        }

        /// <remarks/>
        public string PricingListId
        {
            get
            {
                return this._priceListIdField;
            }
            set
            {
                this._priceListIdField = value;
            }
        }

        /// <remarks/>
        public bool Result
        {
            get
            {
                return this._resultField;
            }
            set
            {
                this._resultField = value;
            }
        }

        /// <remarks/>
        public string ErrorMessage
        {
            get
            {
                return this._errorMessageField;
            }
            set
            {
                this._errorMessageField = value;
            }
        }

        /// <remarks/>
        [XmlArrayItem("ChangeLogEntry")]
        public PricingDetailLineItem[] PricingDetailLineItems
        {
            // Each array element is written as a ChangeLogEntry child of the
            // PricingDetailLineItems element, as the XmlArrayItem attribute sets. Readers must
            // expect that element name, not the item type's name.
            get
            {
                return this._pricingDetailLineItemField;
            }
            set
            {
                this._pricingDetailLineItemField = value;
            }
        }

        #endregion
    }
}
