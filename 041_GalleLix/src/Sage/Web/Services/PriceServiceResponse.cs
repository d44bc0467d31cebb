namespace Sage.Web.Services
{
    /// <summary>
    /// Returned by the price service: the price before discount and the discount as value and percent.
    /// </summary>
    public class PriceServiceResponse
    {
        public decimal PriceBeforeDiscount;
        public decimal DiscountValue;
        public decimal DiscountPercent;
    }
}
