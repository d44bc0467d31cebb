/*
 * Holds pricing data for a quote or order line as a mutable data object. Each public property
 * reads and writes its own private field directly, with no validation or derived values. Setting
 * Quantity or QuotedPrice does not update QuotedPriceTotal, Tax or any discount, so callers must
 * keep these consistent themselves. Until set, strings are null, decimals are zero, booleans are
 * false and DateOpened is DateTime.MinValue.
 */
using System;
using System.Web;

public class Pricing
{

    /// <summary>
    /// Backing store for QuoteOrderId; it is a separate field from _OrderQuoteId, so the two
    /// properties can hold different values.
    /// </summary>
    private string _quoteOrderId;
    private string _productFamilyId;
    private string _productId;
    private Boolean _isQuote;
    /// <summary>
    /// The three discount fields are stored independently; none of them is computed from the
    /// others.
    /// </summary>
    private decimal _discountRate;
    private decimal _discount;
    private decimal _discountSum;
    private decimal _quantity;
    private decimal _quotedPrice;
    private decimal _quotedPriceTotal;
    private decimal _tax;
    private decimal _taxRate;
    private string _synchMessage;
    private string _repricingStatus;
    /// <summary>
    /// Defaults to false, so a new instance allows repricing until this is set.
    /// </summary>
    private Boolean _DoNotReprice;
    private decimal _listPrice;
    private string _innerRepricingMessage;
    private string _linetype;
    private string _pricelistid;
    private string _accountid;
    private string _currency;
    /// <summary>
    /// A DateTime field, so it reads as DateTime.MinValue rather than null until assigned.
    /// </summary>
    private DateTime _DateOpened;
    private string _status;
    private string _OrderQuoteId;
    /// <summary>
    /// Separate from _pricelistid, so PricingListId and PriceListId do not share a value.
    /// </summary>
    private string _PricingListId;
    private string _Consignee;

    private string _SalesRepr;
    private string _UomId;
    private string _ErpLocation;

    public string ErpLocation
    {
        get { return _ErpLocation; }
        set { _ErpLocation = value; }
    }

    public string UomId
    {
        get { return _UomId; }
        set { _UomId = value; }
    }

    public string SalesRepr
    {
        get { return _SalesRepr; }
        set { _SalesRepr = value; }
    }

    public string Consignee
    {
        get { return _Consignee; }
        set { _Consignee = value; }
    }

     /// <summary>
     /// Independent of PriceListId; writing one leaves the other unchanged.
     /// </summary>
     public string PricingListId
    {
        get { return _PricingListId; }
        set { _PricingListId = value; }
    }

     /// <summary>
     /// Independent of QuoteOrderId; both properties exist and are stored separately.
     /// </summary>
     public string OrderQuoteId
    {
        get { return _OrderQuoteId; }
        set { _OrderQuoteId = value; }
    }


    public string Status
    {
        get { return _status; }
        set { _status = value; }
    }

     public DateTime DateOpened
    {
        get { return _DateOpened; }
        set { _DateOpened = value; }
    }

    public string QuoteOrderId
    {
        get { return _quoteOrderId; }
        set { _quoteOrderId = value; }
    }

    public string ProductFamilyId
    {
        get { return _productFamilyId; }
        set { _productFamilyId = value; }
    }

    public string ProductId
    {
        get { return _productId; }
        set { _productId = value; }
    }

    public Boolean IsQuote
    {
        get { return _isQuote; }
        set { _isQuote = value; }
    }

    /// <summary>
    /// DiscountRate, Discount and DiscountSum are plain values: setting one does not recalculate
    /// the other two.
    /// </summary>
    public decimal DiscountRate
    {
        get { return _discountRate; }
        set { _discountRate = value; }
    }

    public decimal Discount
    {
        get { return _discount; }
        set { _discount = value; }
    }

    public decimal DiscountSum
    {
        get { return _discountSum; }
        set { _discountSum = value; }
    }

    public decimal Quantity
    {
        get { return _quantity; }
        set { _quantity = value; }
    }

    public decimal QuotedPrice
    {
        get { return _quotedPrice; }
        set { _quotedPrice = value; }
    }

    /// <summary>
    /// Not derived from QuotedPrice and Quantity. For example, QuotedPrice 10 with Quantity 3
    /// leaves this at 0 until it is set to 30 explicitly.
    /// </summary>
    public decimal QuotedPriceTotal
    {
        get { return _quotedPriceTotal; }
        set { _quotedPriceTotal = value; }
    }

    public decimal Tax
    {
        get { return _tax; }
        set { _tax = value; }
    }

    /// <summary>
    /// Stored as given, with no range check, and not used to compute Tax.
    /// </summary>
    public decimal TaxRate
    {
        get { return _taxRate; }
        set { _taxRate = value; }
    }

    public string SynchMessage
    {
        get { return _synchMessage; }
        set { _synchMessage = value; }
    }

    public string RepricingStatus
    {
        get { return _repricingStatus; }
        set { _repricingStatus = value; }
    }

    /// <summary>
    /// Read and written as-is; nothing in this class acts on the flag.
    /// </summary>
    public Boolean DoNotReprice
    {
        get { return _DoNotReprice; }
        set { _DoNotReprice = value; }
    }

    public decimal ListPrice
    {
        get { return _listPrice; }
        set { _listPrice = value; }
    }

    public string InnerRepricingMessage
    {
        get { return _innerRepricingMessage; }
        set { _innerRepricingMessage = value; }
    }

    public string LineType
    {
        get { return _linetype; }
        set { _linetype = value; }
    }

    /// <summary>
    /// Backed by _pricelistid, not _PricingListId.
    /// </summary>
    public string PriceListId
    {
        get { return _pricelistid; }
        set { _pricelistid = value; }
    }

    public string AccountId
    {
        get { return _accountid; }
        set { _accountid = value; }
    }

    public string Currency
    {
        get { return _currency; }
        set { _currency = value; }
    }
}
