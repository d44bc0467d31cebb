using System;

namespace Sage.Web.Services.OrderProcessing.OrderCreation
{
    /// <summary>
    /// This class acts as a simple holder for values that might be need by the Services method but are actually attributes of the
    /// OrderLine entity. This should really be seen as a "hand written" extension to the object model that allows the Services method
    /// to access attributes that they are not exposed through the DataObjects.AddOrderParameters->OrderLine class
    /// </summary>
    public class OrderLineValues : IDisposable
    {
        /// <summary>
        /// Until set, every field keeps its type default: zero for the decimals and the tax code,
        /// false for the percentage flag.
        /// </summary>
        private decimal m_quantity;            // The quantity of this line
        private decimal m_unitPrice;           // The unit price of this line.
        private decimal m_unitDiscount;             // The unit discount for this line.
        /// <summary>
        /// Only records how the unit discount is meant to be read; nothing here converts between
        /// the two forms.
        /// </summary>
        private bool m_unitDiscountIsPercent;       // Is the unit discount a percentage.
        /// <summary>
        /// A stocking unit holding 12 trading units gives 12 here.
        /// </summary>
        private decimal m_tradingMultipleOfStock;   // The quantity of trading units in one stocking unit.
        private decimal m_pricingMultipleOfStock;   // The quantity of pricing units in one stocking unit.
        private int m_taxCode;                  // The alternative tax code for this line.

        #region ctors, getter, setters

        /// <summary>
        /// Constructor.
        /// </summary>
        public OrderLineValues()
        {
        }

        /// <summary>
        /// Getter/Setter for the quantity attribute
        /// </summary>
        public decimal Quantity
        {
            // No validation in any setter: zero and negative values are stored as given.
            get { return m_quantity; }
            set { m_quantity = value; }
        }

        /// <summary>
        /// Getter/Setter for the unit price attribute
        /// </summary>
        public decimal UnitPrice
        {
            get { return m_unitPrice; }
            set { m_unitPrice = value; }
        }

        /// <summary>
        /// Get/Set for the unit discount.
        /// </summary>
        public decimal UnitDiscount
        {
            get { return m_unitDiscount; }
            set { m_unitDiscount = value; }
        }

        /// <summary>
        /// Control the "type" of discount.
        /// </summary>
        public bool UnitDiscountIsPercent
        {
            get { return m_unitDiscountIsPercent; }
            set { m_unitDiscountIsPercent = value; }
        }

        /// <summary>
        /// Get/Set the trading units for this item.
        /// </summary>
        public decimal TradingMultipleOfStock
        {
            get { return m_tradingMultipleOfStock; }
            set { m_tradingMultipleOfStock = value; }
        }

        /// <summary>
        /// Get/Set the pricing units for this item.
        /// </summary>
        public decimal PricingMultipleOfStock
        {
            get { return m_pricingMultipleOfStock; }
            set { m_pricingMultipleOfStock = value; }
        }

        /// <summary>
        /// Get/Set the optional tax code value.
        /// </summary>
        public int TaxCode
        {
            get { return m_taxCode; }
            set { m_taxCode = value; }
        }

        #endregion

        #region Dispose

        /// <summary>
        /// Nothing here checks this flag, so the properties can still be read and set after
        /// Dispose.
        /// </summary>
        private bool m_bDisposed = false; // Have we already been disposed.

        /// <summary>
        /// Does all the work associated with Implementation of the IDisposable design pattern.
        /// </summary>
        public void Dispose()
        {
            // Dispose of the managed and unmanaged resources
            Dispose(true);
            // Since we've manually called Dispose, 
            // ensure that the destructor is not called.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Called from the Dispose method to do the work of disposing.
        /// </summary>
        /// <param name="bDisposing">false if GC has called us instead of Dispose() .. do not access other objects.</param>
        private void Dispose(bool bDisposing)
        {
            if (!m_bDisposed)
            {
            }
            // Set on every call, so calling Dispose more than once does no further work.
            m_bDisposed = true;
        }


        #endregion

    }
}
