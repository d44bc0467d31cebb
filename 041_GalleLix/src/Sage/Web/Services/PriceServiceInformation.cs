/*
 * Holds the inputs for a get-price call: a stock item code, a customer account number and a
 * quantity.
 */
using Sage.Web.Services.Framework;

namespace Sage.Web.Services
{
    /// <summary>
    /// Passed to the Get price service, holds the stock item code and customer account number
    /// </summary>
    public class PriceServiceInformation
    {
        private string _StockItemCode;
        private string _CustomerAccountNumber;
        private decimal _Quantity;

        /// <summary>
        /// Starts the two codes as empty strings and the quantity at zero, so a new object holds no
        /// null strings until a caller sets one.
        /// </summary>
        public PriceServiceInformation()
        {
            _StockItemCode = string.Empty;
            _CustomerAccountNumber = string.Empty;
            _Quantity = 0;
        }

        public string StockItemCode
        {
            get { return _StockItemCode; }
            set { _StockItemCode = value; }
        }

        public string CustomerAccountNumber
        {
            get { return _CustomerAccountNumber; }
            set { _CustomerAccountNumber = value; }
        }

        /// <summary>
        /// The quantity is a decimal, so it can be fractional.
        /// </summary>
        public decimal Quantity
        {
            get { return _Quantity; }
            set { _Quantity = value; }
        }
    }
}
