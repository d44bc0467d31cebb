/// <summary>
/// The values the ERP works out for one order line (see OrderLineValuesConverter).
/// </summary>
public class OrderLineValuesResponse
{
    public decimal DiscountedUnitPrice;
    public decimal LineTaxValue;
    public decimal LineTotal;
    public decimal UnitDiscountPercent;
    public decimal UnitDiscountValue;
}
