using System;

using Sage.Web.Services;
using Sage.Web.Services.Framework;

/// <summary>
/// This class does the conversion between ERPData objects 
///  and CRM standard objects for calls to the price service
/// </summary>

public class PriceServiceConverter
{
    public PriceServiceConverter()
    { }

    /// <summary>
    /// Runs the conversion so that missing or mistyped price fields throw during construction.
    /// </summary>
    public PriceServiceConverter(Sage.Web.Services.Framework.ERPData erpData)
    {
        ConvertPriceServiceInfo(erpData);
    }

    /// <summary>
    /// Convert the ERPData into a PriceServiceResponse object
    /// </summary>
    public PriceServiceResponse ConvertPriceServiceInfo(ERPData priceData)
    {
        PriceServiceResponse response = new PriceServiceResponse();

        // All three keys are checked before any cast, so a missing one throws
        // ArgumentNullException naming it and no field of the response is set.
        if (priceData.DataList["PriceBeforeDiscount"] == null)
        {
            throw new ArgumentNullException("PriceBeforeDiscount");
        }
        if (priceData.DataList["DiscountValue"] == null)
        {
            throw new ArgumentNullException("DiscountValue");
        }
        if (priceData.DataList["DiscountPercent"] == null)
        {
            throw new ArgumentNullException("DiscountPercent");
        }

        // Unboxing needs an exact boxed decimal. A boxed double or int throws
        // InvalidCastException.
        response.PriceBeforeDiscount = (decimal)priceData.DataList["PriceBeforeDiscount"];
        response.DiscountValue = (decimal)priceData.DataList["DiscountValue"];
        response.DiscountPercent = (decimal)priceData.DataList["DiscountPercent"];

        return response;
    }
}
