/*
 * Carries the header of an order or quote, meaning account, discounts, status, currency, pricing
 * list, tax rate and similar values, together with its line items. Each is a plain get/set
 * property over a private field. No property validates or derives anything, and nothing links one
 * field to another, so any agreement between DiscountAmt, DiscountPC and DiscountType is up to the
 * caller.
 */
using System;

namespace Sage.Web.Services.Framework.Data
{
    public class OrderDetail
    {
        #region Properties
        private string _AccountId;
        public string AccountId
        {
            get { return _AccountId; }
            set { _AccountId = value; }
        }
        private string _OrderQuoteId;
        public string OrderQuoteId
        {
            get { return _OrderQuoteId; }
            set { _OrderQuoteId = value; }
        }
        /// <summary>
        /// Starts false until set, as DoNotReprice does.
        /// </summary>
        private bool _IsQuote;
        public bool IsQuote
        {
            get { return _IsQuote; }
            set { _IsQuote = value; }
        }
        private decimal _DiscountAmt;
        public decimal DiscountAmt
        {
            get { return _DiscountAmt; }
            set { _DiscountAmt = value; }
        }
        private decimal _DiscountPC;
        public decimal DiscountPC
        {
            get { return _DiscountPC; }
            set { _DiscountPC = value; }
        }
        private string _DiscountType;
        public string DiscountType
        {
            get { return _DiscountType; }
            set { _DiscountType = value; }
        }
        /// <summary>
        /// An unset Opened keeps the DateTime default, DateTime.MinValue, because the type cannot
        /// hold null.
        /// </summary>
        private DateTime _Opened;
        public DateTime Opened
        {
            get { return _Opened; }
            set { _Opened = value; }
        }
        private string _Status;
        public string Status
        {
            get { return _Status; }
            set { _Status = value; }
        }
        private string _Currency;
        public string Currency
        {
            get { return _Currency; }
            set { _Currency = value; }
        }
        private string _PricingListId;
        public string PricingListId
        {
            get { return _PricingListId; }
            set { _PricingListId = value; }
        }
        private string _Consignee;
        public string Consignee
        {
            get { return _Consignee; }
            set { _Consignee = value; }
        }
        private string _SalesRepr;
        public string SalesRepr
        {
            get { return _SalesRepr; }
            set { _SalesRepr = value; }
        }
        /// <summary>
        /// The tax rate is held as text, not a number, so any parsing is left to whoever reads it.
        /// </summary>
        private string _TaxRate;
        public string TaxRate
        {
            get { return _TaxRate; }
            set { _TaxRate = value; }
        }
        private bool _DoNotReprice;
        public bool DoNotReprice
        {
            get { return _DoNotReprice; }
            set { _DoNotReprice = value; }
        }
        private string _IntForeignId;
        public string IntForeignId
        {
            get { return _IntForeignId; }
            set { _IntForeignId = value; }
        }
        private string _Reference;
        public string Reference
        {
            get { return _Reference; }
            set { _Reference = value; }
        }
        /// <summary>
        /// Stays null until a caller assigns an array. The getter hands back that same array, so a
        /// change to one of its elements is seen by every holder of this object.
        /// </summary>
        private LineItemDetail[] _LineItemDetails;
        public LineItemDetail[] LineItemDetails
        {
            get { return _LineItemDetails; }
            set { _LineItemDetails = value; }
        }
        #endregion
    }
}
