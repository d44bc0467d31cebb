/*
 * Wraps the accounting library's UOMConverter. The caller passes a stock item, the unit a line is
 * entered in, and a quantity. The method loads the converter with the stock unit's and the line
 * unit's multiples of the base unit, both precisions and the quantity, then returns the
 * converter's LineQuantity. The arguments are checked before the converter is built.
 */
namespace Sage.Web.Services.DataObjects.DataWrappers.HelperClasses
{
    using System;
    using System.Linq;
    using Sage.Accounting.Stock;
    using System.Diagnostics;
    using Sage.Web.Services.Framework;
    using Sage.Accounting;

    internal sealed class UOMConverterUtility
    {
        internal decimal GetUOMLineQuantity(StockItem stockItem, StockItemUnit stockItemUnit, decimal quantity)
        {
            // Holds the full type name of this class, which is used in the entry, exit and error
            // log messages.
            var currentClassName = string.Concat(this.GetType().FullName);
            Logger.Debug(string.Format("Entering {0}", currentClassName));

            //Checking for null 
            if (stockItem == null)
                throw new ArgumentNullException("stockItem");
            if (stockItemUnit == null)
                throw new ArgumentNullException("stockItemUnit");
            // Zero is allowed. Only negative quantities are rejected.
            if (quantity < 0)
                throw new ArgumentOutOfRangeException("quantity cannot be a negative value");

            decimal returnValue = 0;
            try
            {
                //This section calculates the return value from stockItem, stockItemUnit and quantity
                UOMConverter converter = new UOMConverter()
                {
                    StockUnitMultiple = stockItem.StockUnitOfMeasure.StockItemUnit.MultipleOfBaseUnit,
                    LineUnitMultiple = stockItemUnit.MultipleOfBaseUnit,
                    StockUnitPrecision = stockItem.StockUnitOfMeasure.StockUnitPrecision,
                    LineUnitPrecision = stockItemUnit.UnitPrecision,
                    DefinedLineQuantity = quantity
                };

                returnValue = converter.LineQuantity;
            }
            catch (Exception exc)
            {
                string message = string.Format("Exception in {0}: {1}", currentClassName, exc.Message);
                Logger.Error(message);                
                // Any failure during conversion is logged and then rethrown with the class name in
                // the message. The original exception is kept as the inner exception, so its stack
                // trace is not lost.
                throw new Exception(message, exc);
            }

            Logger.Debug(string.Format("Leaving {0}", currentClassName));
            return returnValue;
        }
    }
}
