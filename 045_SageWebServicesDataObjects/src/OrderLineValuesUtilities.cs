/*
 * Computes the totals of one order line. CalculateValues reads quantity, price, tax code, discount
 * and unit multiples as text from an ERPData's DataList and loads them into a
 * TradeLineValueCoordinator, together with the sales ledger's tax-inclusive pricing setting. It
 * then runs the calculation and adds the five results back to the same DataList. The VALUE_
 * constants name the input and output keys. The coordinator, setting and ledger are disposed
 * whether or not the calculation succeeds.
 */
using System;

using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Accounting.TaxModule;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Helper class for handling sales orders.
    /// </summary>
    public class OrderLineValuesUtilities
    {
        /// <summary>
        /// Input keys. CalculateValues reads every one of them, so each must be present with text
        /// that parses to the type it is converted to; an empty string, for example, makes
        /// Convert.ToDecimal throw.
        /// </summary>
        public const string VALUE_LINEQUANTITY = "linequantity";
        public const string VALUE_UNITPRICE = "unitprice";
        public const string VALUE_TAXCODE = "taxcode";
        public const string VALUE_UNITDISCOUNT = "unitdiscount";
        public const string VALUE_UNITDISCOUNTISPERCENT = "unitdiscountispercent";
        public const string VALUE_TRADINGMULTIPLEOFSTOCKUNIT = "tradingmultipleofstockunit";
        public const string VALUE_PRICINGMULTIPLEOFSTOCKUNIT = "pricingmultipleofstockunit";

        /// <summary>
        /// Output keys. They are added only after coordinator.CalculateValues returns, so a failed
        /// calculation leaves the line without them.
        /// </summary>
        public const string VALUE_LINETOTAL = "linetotal";
        public const string VALUE_LINETAXVALUE = "linetaxvalue";
        public const string VALUE_UNITDISCOUNTPERCENT = "unitdiscountpercent";
        public const string VALUE_UNITDISCOUNTVALUE = "unitdiscountvalue";
        public const string VALUE_DISCOUNTEDUNITPRICE = "discountedunitprice";

        public static void CalculateValues(ERPData line)
        {
            // Validate Parameters
            if (line == null)
                throw new System.ArgumentNullException("line");

            // Declared outside the try so the finally block can dispose whatever was created
            // before a failure. Each stays null until assigned, which is why the finally block
            // checks for null.
            TradeLineValueCoordinator coordinator = null;
            Sage.Accounting.SOP.SOPSetting koSetting = null;
            Sage.Accounting.SOP.SOPLedger ledger = null;
            try
            {
                coordinator = new TradeLineValueCoordinator();

                coordinator.LineQuantity = Convert.ToDecimal((line.DataList[VALUE_LINEQUANTITY].ToString()));
                coordinator.UnitPrice = Convert.ToDecimal((line.DataList[VALUE_UNITPRICE].ToString()));
                // The tax code arrives as number text; for example "1" becomes the Int16 1, which
                // is then looked up through TaxCodeFactory.
                coordinator.TaxCode = TaxCodeFactory.Factory.FetchTaxCodeWithCode(Convert.ToInt16(line.DataList[VALUE_TAXCODE].ToString()));

                // Set discount.
                if (bool.Parse(line.DataList[VALUE_UNITDISCOUNTISPERCENT].ToString()))
                {
                    // When unitdiscountispercent is "True", an unitdiscount of "10" sets a 10
                    // percent discount; when it is "False", the same text sets a discount value of
                    // 10. DiscountPercentSpecified tells the coordinator which of the two fields
                    // to use.
                    coordinator.DefinedUnitDiscountPercent = Convert.ToDecimal(line.DataList[VALUE_UNITDISCOUNT].ToString());
                    coordinator.DiscountPercentSpecified = true;
                }
                else
                {
                    coordinator.DefinedUnitDiscountValue = Convert.ToDecimal(line.DataList[VALUE_UNITDISCOUNT].ToString());
                    coordinator.DiscountPercentSpecified = false;
                }

                //Get ArePricesTaxInclusive bits
                ledger = SOPLedgerFactory.Factory.Fetch();
                koSetting = ledger.Setting;
                coordinator.ArePricesTaxInclusive = koSetting.ArePricesTaxInclusive;

                // Multiples of Stock Unit.
                coordinator.TradingUnitMultiple = Convert.ToDecimal(line.DataList[VALUE_TRADINGMULTIPLEOFSTOCKUNIT].ToString());
                coordinator.PricingUnitMultiple = Convert.ToDecimal(line.DataList[VALUE_PRICINGMULTIPLEOFSTOCKUNIT].ToString());

                // Calculate the values.
                coordinator.CalculateValues();

                // Store the results.
                line.DataList.Add(VALUE_LINETOTAL, coordinator.LineTotal);
                line.DataList.Add(VALUE_LINETAXVALUE, coordinator.LineTaxValue);
                line.DataList.Add(VALUE_UNITDISCOUNTPERCENT, coordinator.UnitDiscountPercent);
                line.DataList.Add(VALUE_UNITDISCOUNTVALUE, coordinator.UnitDiscountValue);
                line.DataList.Add(VALUE_DISCOUNTEDUNITPRICE, coordinator.DiscountedUnitPrice);
            }
            catch (System.Exception e)
            {
                throw e;
            }
            finally
            {
                // Runs after both success and failure. It disposes the coordinator, then the
                // setting, then the ledger the setting was read from.
                if (coordinator != null)
                {
                    coordinator.Dispose();
                }

                if (koSetting != null)
                {
                    koSetting.Dispose();
                }

                if (ledger != null)
                {
                    ledger.Dispose();
                }
            }
        }

    }
}
