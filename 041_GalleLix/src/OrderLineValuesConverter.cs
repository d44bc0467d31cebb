/*
 * Copies five decimal line values from an ERP data list into an OrderLineValuesResponse under
 * fixed lowercase keys. Each value is unboxed with a direct cast, so a stored null or non-decimal
 * value makes the cast throw.
 */
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using log4net;

public class OrderLineValuesConverter
{
    public OrderLineValuesConverter()
    {
    }

    public OrderLineValuesResponse ConvertOrderLineInfo(ERPData data)
    {
        var result = new OrderLineValuesResponse();
        result.DiscountedUnitPrice = (decimal)data.DataList["discountedunitprice"];
        result.LineTaxValue = (decimal)data.DataList["linetaxvalue"];
        result.LineTotal = (decimal)data.DataList["linetotal"];
        result.UnitDiscountPercent = (decimal)data.DataList["unitdiscountpercent"];
        result.UnitDiscountValue = (decimal)data.DataList["unitdiscountvalue"];

        return result;
    }
}
