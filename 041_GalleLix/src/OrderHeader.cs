using System.Collections.Generic;

/// <summary>
/// An order's header and lines as the CRM sends them to be evaluated (see OrderHeaderConverter).
/// </summary>
public class OrderHeader
{
    public bool ArePricesTaxInclusive;
    public Sage.Accounting.PriceBook.DiscountOrSurchargeTypeEnum DiscountOrSurchargeType;
    public decimal DocumentDiscountPercentValue;
    public decimal SettlementDiscPercent;
    public int SettlementDiscDays;
    public bool TaxOnlyDocument;
    public decimal TotalBaseTaxValue;
    public decimal TotalChargesValue;
    public decimal TotalDiscountedNetValue;
    public decimal TotalDiscountValue;
    public decimal TotalGoodsValue;
    public decimal TotalGrossValue;
    public decimal TotalGrossValueInclSettDisc;
    public decimal TotalNetValue;
    public List<OrderLine> Lines;
}

/// <summary>
/// One line of an OrderHeader.
/// </summary>
public class OrderLine
{
    public int TaxCode;
    public decimal TaxRate;
    public decimal LineTaxValue;
    public decimal LineTotalValue;
    public Sage.Accounting.OrderProcessing.LineTypeEnum LineType;
}
