/*
 * Computes pricing and tax totals for a sales order, starting either from a key/value ERPData bag
 * or from a web-service OrderDetail. Both entry points first build a Header holding Line objects.
 * They then group the lines by tax code into OrderReturnTaxItem objects, let each item calculate
 * its subtotals, and add those subtotals into header-level totals. The ERPData path writes the
 * totals back into the same ERPData, while the OrderDetail path returns a new PricingDetail that
 * also carries per-line discounts and the tax written onto each Line. Every method logs entry and
 * completion and wraps failures in a new Exception naming the method.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.TaxModule;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// The class has no fields, so each public call builds its own Header and tax item collection,
    /// and separate calls share no data.
    /// </summary>
    public class OrderHeaderUtilities
    {
        /// <summary>
        /// Per-line input to the tax grouping: the tax code decides which group the line joins, the
        /// line type decides how its value is added, and LineTaxValue is both read (tax-only
        /// documents) and written (computed tax) during evaluation.
        /// </summary>
        public class Line : Sage.Web.Services.DataObjects.OrderHeaderUtilities.ILine
        {
            protected Sage.Accounting.TaxModule.TaxCode _TaxCode;
            /// <summary>
            /// Value before tax handling: for Standard lines it is the quoted total, for FreeText
            /// the rounded quantity times quoted price, and 0 for Comment lines when built from an
            /// OrderDetail.
            /// </summary>
            protected decimal _LineTotalValue;
            /// <summary>
            /// Reset to 0 by ProcessLineItem and later overwritten with the computed tax for goods
            /// lines, which the pricing result then reports per line.
            /// </summary>
            protected decimal _LineTaxValue;
            /// <summary>
            /// Selects the evaluation branch: Standard and FreeText add goods, Charge adds charges,
            /// and any other type, such as Comment, adds nothing to its tax group.
            /// </summary>
            protected Sage.Accounting.OrderProcessing.LineTypeEnum _LineType;

            /// <summary>
            /// Only the Code member is compared when lines are grouped; TaxRate is read for the tax
            /// arithmetic and Rate for the reported per-line rate.
            /// </summary>
            public Sage.Accounting.TaxModule.TaxCode TaxCode
            {
                get { return _TaxCode; }
                set { _TaxCode = value; }
            }

            public decimal LineTotalValue
            {
                get { return _LineTotalValue; }
                set { _LineTotalValue = value; }
            }

            public decimal LineTaxValue
            {
                get { return _LineTaxValue; }
                set { _LineTaxValue = value; }
            }

            public Sage.Accounting.OrderProcessing.LineTypeEnum LineType
            {
                get { return _LineType; }
                set { _LineType = value; }
            }
        }

        /// <summary>
        /// Order-level settings and totals. A Header is assigned as the OrderReturn of every tax
        /// item built from its lines, and EvaulateOrderHeader(Header) overwrites its total fields
        /// with the sums over all tax groups.
        /// </summary>
        public class Header : Sage.Web.Services.DataObjects.OrderHeaderUtilities.IHeader
        {
            /// <summary>
            /// Null until assigned; both converters set a fresh list before adding lines, and the
            /// evaluators enumerate it without a null check.
            /// </summary>
            protected List<ILine> _Lines;
            protected bool _ArePricesTaxInclusive;
            protected Sage.Accounting.PriceBook.DiscountOrSurchargeTypeEnum _DiscountOrSurchargeType;
            protected decimal _DocumentDiscountPercentValue;
            protected decimal _SettlementDiscPercent;
            /// <summary>
            /// Forced to 0 during Header evaluation when the settlement percent is 0.
            /// </summary>
            protected int _SettlementDiscDays;
            /// <summary>
            /// When true, Standard and FreeText lines contribute only their existing LineTaxValue
            /// to the tax total and no goods value.
            /// </summary>
            protected bool _TaxOnlyDocument;
            protected decimal _TotalBaseTaxValue;
            protected decimal _TotalChargesValue;
            protected decimal _TotalDiscountedNetValue;
            protected decimal _TotalDiscountValue;
            protected decimal _TotalGrossValue;
            protected decimal _TotalGrossValueInclSettDisc;
            protected decimal _TotalNetValue;
            protected decimal _TotalGoodsValue;

            public Sage.Accounting.PriceBook.DiscountOrSurchargeTypeEnum DiscountOrSurchargeType
            {
                get { return _DiscountOrSurchargeType; }
                set { _DiscountOrSurchargeType = value; }
            }

            public decimal DocumentDiscountPercentValue
            {
                get { return _DocumentDiscountPercentValue; }
                set { _DocumentDiscountPercentValue = value; }
            }

            public decimal SettlementDiscPercent
            {
                get { return _SettlementDiscPercent; }
                set { _SettlementDiscPercent = value; }
            }

            public bool TaxOnlyDocument
            {
                get { return _TaxOnlyDocument; }
                set { _TaxOnlyDocument = value; }
            }

            public int SettlementDiscDays
            {
                get { return _SettlementDiscDays; }
                set { _SettlementDiscDays = value; }
            }

            public bool ArePricesTaxInclusive
            {
                get { return _ArePricesTaxInclusive; }
                set { _ArePricesTaxInclusive = value; }
            }

            public List<ILine> Lines
            {
                get { return _Lines; }
                set { _Lines = value; }
            }

            public decimal TotalBaseTaxValue
            {
                get { return _TotalBaseTaxValue; }
                set { _TotalBaseTaxValue = value; }
            }

            public decimal TotalChargesValue
            {
                get { return _TotalChargesValue; }
                set { _TotalChargesValue = value; }
            }

            public decimal TotalDiscountValue
            {
                get { return _TotalDiscountValue; }
                set { _TotalDiscountValue = value; }
            }

            public decimal TotalDiscountedNetValue
            {
                get { return _TotalDiscountedNetValue; }
                set { _TotalDiscountedNetValue = value; }
            }

            public decimal TotalGrossValue
            {
                get { return _TotalGrossValue; }
                set { _TotalGrossValue = value; }
            }

            public decimal TotalGrossValueInclSettDisc
            {
                get { return _TotalGrossValueInclSettDisc; }
                set { _TotalGrossValueInclSettDisc = value; }
            }

            public decimal TotalGoodsValue
            {
                get { return _TotalGoodsValue; }
                set { _TotalGoodsValue = value; }
            }

            public decimal TotalNetValue
            {
                get { return _TotalNetValue; }
                set { _TotalNetValue = value; }
            }
        }

        /// <summary>
        /// Interface form of Header; because it extends IOrderReturn, a Header is also an
        /// IOrderReturn, the role it plays as a tax item's OrderReturn.
        /// </summary>
        public interface IHeader : IOrderReturn
        {
            int SettlementDiscDays { get; set; }

            bool ArePricesTaxInclusive { get; set; }

            List<ILine> Lines { get; set; }

            decimal TotalBaseTaxValue { get; set; }

            decimal TotalChargesValue { get; set; }

            decimal TotalDiscountedNetValue { get; set; }

            decimal TotalDiscountValue { get; set; }

            decimal TotalGoodsValue { get; set; }

            decimal TotalGrossValue { get; set; }

            decimal TotalGrossValueInclSettDisc { get; set; }

            decimal TotalNetValue { get; set; }

        }

        /// <summary>
        /// The minimum a line must expose for tax grouping and totalling.
        /// </summary>
        public interface ILine
        {
            Sage.Accounting.TaxModule.TaxCode TaxCode { get; set; }

            decimal LineTotalValue { get; set; }

            decimal LineTaxValue { get; set; }

            Sage.Accounting.OrderProcessing.LineTypeEnum LineType { get; set; }
        }

        /// <summary>
        /// Keys into ERPData.DataList, read by ConvertERPDataToHeader and written by
        /// EvaulateOrderHeader(ERPData); the line keys apply to each nested ERPData in the line
        /// list, which itself sits under the key "LineItems".
        /// </summary>
        public const string VALUE_AREPRICESTAXINCLUSIVE = "ArePricesTaxInclusive";
        public const string VALUE_DISCOUNTORSURCHARGETYPE = "DiscountOrSurchargeType";
        public const string VALUE_DOCUMENTDISCOUNTPERCENTVALUE = "DocumentDiscountPercentValue";
        public const string VALUE_LINES = "LineItems";
        public const string VALUE_SETTLEMENTDISCPERCENT = "SettlementDiscPercent";
        public const string VALUE_SETTLEMENTDISCDAYS = "SettlementDiscDays";
        public const string VALUE_TAXONLYDOCUMENT = "TaxOnlyDocument";
        public const string VALUE_TOTALBASETAXVALUE = "TotalBaseTaxValue";
        public const string VALUE_TOTALCHARGESVALUE = "TotalChargesValue";
        public const string VALUE_TOTALDISCOUNTEDNETVALUE = "TotalDiscountedNetValue";
        public const string VALUE_TOTALDISCOUNTVALUE = "TotalDiscountValue";
        public const string VALUE_TOTALGROSSVALUE = "TotalGrossValue";
        public const string VALUE_TOTALGROSSVALUEINCLSETTDISC = "TotalGrossValueInclSettDisc";
        public const string VALUE_TOTALNETVALUE = "TotalNetValue";
        public const string VALUE_TOTALGOODSVALUE = "TotalGoodsValue";
        public const string VALUE_LINETAXVALUE = "LineTaxValue";
        public const string VALUE_LINETOTALVALUE = "LineTotalValue";
        public const string VALUE_LINETYPE = "LineType";
        public const string VALUE_LINETAXCODE = "LineTaxCode";
        public const string VALUE_LINETAXRATE = "LineTaxRate";

        /// <summary>
        /// Reads the header fields and a nested list of line ERPData into a new Header. The guards
        /// run outside the try, so null or incomplete input fails with the argument exception
        /// itself rather than a wrapped one.
        /// </summary>
        private Header ConvertERPDataToHeader(ERPData data)
        {
            Logger.Debug(String.Format("OrderHeaderUtilities.ConvertERPDataToHeader({0})", data));

            if (data == null) throw new ArgumentNullException("data");
            if (data.DataList == null) throw new ArgumentOutOfRangeException("data", "Parameter must have property DataList.");
            if (data.GetObject(VALUE_LINES) == null) throw new ArgumentOutOfRangeException("data", "Parameter must have property DataList which contains a property VALUE_LINES.");

            try
            {
                Header header = new Header();
                header.ArePricesTaxInclusive = data.GetBoolean(VALUE_AREPRICESTAXINCLUSIVE);
                // The stored object is cast straight to the enum, so a value of an incompatible
                // boxed type throws InvalidCastException, which the catch wraps.
                header.DiscountOrSurchargeType = (DiscountOrSurchargeTypeEnum)data.GetObject(VALUE_DISCOUNTORSURCHARGETYPE);
                header.DocumentDiscountPercentValue = data.GetDecimal(VALUE_DOCUMENTDISCOUNTPERCENTVALUE);
                // The list must exist before the loop below adds to it.
                header.Lines = new List<ILine>();
                header.SettlementDiscPercent = data.GetDecimal(VALUE_SETTLEMENTDISCPERCENT);
                header.SettlementDiscDays = data.GetInt(VALUE_SETTLEMENTDISCDAYS);
                header.TaxOnlyDocument = data.GetBoolean(VALUE_TAXONLYDOCUMENT);
                header.TotalBaseTaxValue = data.GetDecimal(VALUE_TOTALBASETAXVALUE);
                header.TotalChargesValue = data.GetDecimal(VALUE_TOTALCHARGESVALUE);
                header.TotalDiscountedNetValue = data.GetDecimal(VALUE_TOTALDISCOUNTEDNETVALUE);
                header.TotalDiscountValue = data.GetDecimal(VALUE_TOTALDISCOUNTVALUE);
                header.TotalGoodsValue = data.GetDecimal(VALUE_TOTALGOODSVALUE);
                header.TotalGrossValue = data.GetDecimal(VALUE_TOTALGROSSVALUE);
                header.TotalGrossValueInclSettDisc = data.GetDecimal(VALUE_TOTALGROSSVALUEINCLSETTDISC);
                header.TotalNetValue = data.GetDecimal(VALUE_TOTALNETVALUE);

                // The guard above only proves the entry is non-null. An entry that is not a
                // List<ERPData> becomes null through 'as', and the foreach then throws
                // NullReferenceException, reported through the catch.
                List<ERPData> lineItems = data.DataList[VALUE_LINES] as List<ERPData>;

                foreach (ERPData lineItemData in lineItems)
                {
                    Line line = new Line();
                    // This stored tax value is what a tax-only document sums, and what
                    // exclusive-price lines keep in the ERPData evaluation.
                    line.LineTaxValue = lineItemData.GetDecimal(VALUE_LINETAXVALUE);
                    line.LineTotalValue = lineItemData.GetDecimal(VALUE_LINETOTALVALUE);
                    line.LineType = (LineTypeEnum)lineItemData.GetObject(VALUE_LINETYPE);
                    // Each line gets a TaxCode object taken at index 1 of a newly created factory
                    // collection, and only its Code is then set from the line data; grouping
                    // compares nothing but this Code.
                    line.TaxCode = TaxCodesFactory.Factory.CreateNew()[1];
                    // The GetInt result is narrowed to short to fit TaxCode.Code.
                    line.TaxCode.Code = (short)lineItemData.GetInt(VALUE_LINETAXCODE);

                    header.Lines.Add(line);
                }

                Logger.Debug(String.Format("OrderHeaderUtilities.ConvertERPDataToHeader complete."));

                return header;
            }
            catch (Exception exception)
            {
                // Any failure inside the try is logged together with the exception and rethrown as
                // a plain Exception whose message names this method; the original is kept as
                // InnerException.
                string errorMessage = String.Format("Error in OrderHeaderUtilities.ConvertERPDataToHeader: {0}", exception.Message);

                Logger.Error(errorMessage, exception);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Builds a Header from a web-service order. Tax inclusiveness comes from the SOP ledger
        /// settings, settlement discount terms come from the customer, and ProcessLineItem builds
        /// one Line per LineItemDetail in order. All totals start at 0 and TaxOnlyDocument is
        /// false, so evaluation takes the goods branch for Standard and FreeText lines.
        /// </summary>
        private Header ConvertOrderDetailToHeader(Sage.Web.Services.Framework.Data.OrderDetail orderDetail)
        {
            Logger.Debug(String.Format("OrderHeaderUtilities.ConvertOrderDetailToHeader({0})", orderDetail));

            // Declared outside the try so the finally block can dispose whichever of the two was
            // obtained, including when a later step throws.
            Sage.Accounting.SOP.SOPLedger sopLedger = null;
            Sage.Accounting.SOP.SOPSetting sopSettings = null;

            if (orderDetail == null) throw new ArgumentNullException("orderDetail");

            try
            {
                Header header = new Header();

                sopLedger = Accounting.SOP.SOPLedgerFactory.Factory.Fetch();
                sopSettings = sopLedger.Setting;

                // The tax-inclusive flag is the ledger-wide SOP setting, not a per-order value.
                header.ArePricesTaxInclusive = sopSettings.ArePricesTaxInclusive;
                // Fixed to AmountValue for orders on this path, whatever orderDetail.DiscountType
                // holds; that field is only copied into the pricing result later.
                header.DiscountOrSurchargeType = DiscountOrSurchargeTypeEnum.AmountValue;
                header.DocumentDiscountPercentValue = orderDetail.DiscountPC;

                // AccountId is converted to a 64-bit key. A value Convert.ToInt64 cannot convert
                // throws, and a key with no customer gives null, turned into an ArgumentException
                // below; both are reported through the catch.
                Accounting.SalesLedger.Customer customer = Accounting.SalesLedger.CustomerFactory.Factory.Fetch(new Sage.Common.Data.DbKey(Convert.ToInt64(orderDetail.AccountId)));

                if (customer == null) throw new ArgumentException("Invalid AccountID");

                // Customer terms feed the settlement discount; a 0 percent with nonzero days is
                // later reset to 0 days during evaluation.
                header.SettlementDiscPercent = customer.EarlySettlementDiscountPercent;
                header.SettlementDiscDays = customer.EarlySettlementDiscountDays;
                header.TaxOnlyDocument = false;
                header.TotalBaseTaxValue = 0;
                header.TotalChargesValue = 0;
                header.TotalDiscountedNetValue = 0;
                header.TotalDiscountValue = 0;
                header.TotalGoodsValue = 0;
                header.TotalGrossValue = 0;
                header.TotalGrossValueInclSettDisc = 0;
                header.TotalNetValue = 0;
                header.Lines = new List<ILine>();

                // Order matters: header.Lines[i] must match orderDetail.LineItemDetails[i],
                // because the pricing result pairs them by index. One failing line aborts the
                // whole conversion.
                foreach (Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetail in orderDetail.LineItemDetails)
                {
                    Line headerLine = ProcessLineItem(lineItemDetail, customer);

                    header.Lines.Add(headerLine);
                }

                Logger.Debug(String.Format("OrderHeaderUtilities.ConvertOrderDetailToHeader complete."));

                return header;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Error in OrderHeaderUtilities.ConvertOrderDetailToHeader: {0}", exception.Message);

                Logger.Error(errorMessage, exception);

                throw new Exception(errorMessage, exception);
            }
            finally
            {
                // Runs on success and failure alike, disposing each object only if it was
                // obtained.
                if (sopLedger != null) sopLedger.Dispose();
                if (sopSettings != null) sopSettings.Dispose();
            }
        }

        /// <summary>
        /// Dispatches on the line type to one of four builders, then sets the fields common to all.
        /// LineTaxValue is reset to 0 and LineType is copied from the detail, so the builders only
        /// set TaxCode and LineTotalValue. Tax itself is computed later during evaluation.
        /// </summary>
        public Line ProcessLineItem(Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetail, Sage.Accounting.SalesLedger.Customer customer)
        {
            string methodName = "Sage.Web.Services.DataObjects.OrderHeaderUtilities.ProcessLineItem";

            Logger.Debug(String.Format("{0}({1}, {2})", methodName, lineItemDetail, customer));

            try
            {
                Line line = null;

                switch (lineItemDetail.LineTypeEnum)
                {
                    case LineTypeEnum.Charge:
                        line = ProcessLineItemCharge(lineItemDetail, customer);
                        break;
                    case LineTypeEnum.Comment:
                        line = ProcessLineItemComment(lineItemDetail, customer);
                        break;
                    case LineTypeEnum.FreeText:
                        line = ProcessLineItemFreeText(lineItemDetail, customer);
                        break;
                    case LineTypeEnum.Standard:
                        line = ProcessLineItemStandard(lineItemDetail, customer);
                        break;
                    // Any other enum value is rejected; the throw is caught below and wrapped with
                    // this method's name, and callers wrap it again.
                    default:
                        throw new Exception(String.Format("Unexpected LineTypeEnum \"{0}\".", lineItemDetail.LineTypeEnum));
                }

                // Comment lines keep this 0, while Standard and FreeText lines get the computed
                // tax written over it during Header evaluation.
                line.LineTaxValue = 0;
                line.LineType = lineItemDetail.LineTypeEnum;

                Logger.Debug(String.Format("{0} complete.", methodName));

                return line;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Exception in {0}: {1}", methodName, exception.Message);

                // Unlike the converters and evaluators, this catch logs only the message, not the
                // exception object.
                Logger.Error(errorMessage);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Charge lines are rejected: the body throws at once, and the catch wraps it with this
        /// method's name, so an order containing a charge line fails conversion.
        /// </summary>
        public Line ProcessLineItemCharge(Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetail, Sage.Accounting.SalesLedger.Customer customer)
        {
            string methodName = "Sage.Web.Services.DataObjects.OrderHeaderUtilities.ProcessLineItemCharge";

            Logger.Debug(String.Format("{0}({1}, {2})", methodName, lineItemDetail, customer));

            try
            {
                throw new Exception("Charge line items are currently unsupported.");
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Exception in {0}: {1}", methodName, exception.Message);

                Logger.Error(errorMessage);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Comment lines carry no value: LineTotalValue is 0 and the customer's default tax code is
        /// used. The line still opens a tax group during evaluation if its code is new, but adds no
        /// amounts, since Comment matches neither evaluation branch.
        /// </summary>
        public Line ProcessLineItemComment(Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetail, Sage.Accounting.SalesLedger.Customer customer)
        {
            string methodName = "Sage.Web.Services.DataObjects.OrderHeaderUtilities.ProcessLineItemComment";

            Logger.Debug(String.Format("{0}({1}, {2})", methodName, lineItemDetail, customer));

            try
            {
                Line line = new Line();

                line.TaxCode = customer.DefaultTaxCode;
                line.LineTotalValue = 0;

                Logger.Debug(String.Format("{0} complete.", methodName));

                return line;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Exception in {0}: {1}", methodName, exception.Message);

                Logger.Error(errorMessage);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Free-text lines take the customer's default tax code and a total of quantity times
        /// quoted price, rounded to 2 decimals with NumberHelper.Round. For example, 3 units at
        /// 2.50 give 7.50, the same rounded product the pricing result later reports as
        /// QuotedPriceTotal.
        /// </summary>
        public Line ProcessLineItemFreeText(Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetail, Sage.Accounting.SalesLedger.Customer customer)
        {
            string methodName = "Sage.Web.Services.DataObjects.OrderHeaderUtilities.ProcessLineItemFreeText";

            Logger.Debug(String.Format("{0}({1}, {2})", methodName, lineItemDetail, customer));

            try
            {
                Line line = new Line();

                line.TaxCode = customer.DefaultTaxCode;
                line.LineTotalValue = Sage.Common.Helper.NumberHelper.Round((lineItemDetail.Quantity * lineItemDetail.QuotedPrice), 2);

                Logger.Debug(String.Format("{0} complete.", methodName));

                return line;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Exception in {0}: {1}", methodName, exception.Message);

                Logger.Error(errorMessage);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Takes the tax code either from the customer default, when UseTaxCodeAsDefault is set, or
        /// from the stock item looked up by ProductId. The line total is taken from the detail's
        /// QuotedPriceTotal without recomputation.
        /// </summary>
        public Line ProcessLineItemStandard(Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetail, Sage.Accounting.SalesLedger.Customer customer)
        {
            string methodName = "Sage.Web.Services.DataObjects.OrderHeaderUtilities.ProcessLineItemStandard";

            Logger.Debug(String.Format("{0}({1}, {2})", methodName, lineItemDetail, customer));

            try
            {
                Line line = new Line();

                if (customer.UseTaxCodeAsDefault)
                {
                    line.TaxCode = customer.DefaultTaxCode;
                }
                else
                {
                    int stockCode;

                    // ProductId must parse as an int; for example "1045" works, while "AB-1"
                    // throws with the offending value in the message.
                    if (int.TryParse(lineItemDetail.ProductId, out stockCode) == false) throw new Exception(string.Format("The specified Product ID \"{0}\"for the Line Item was not an integer.", lineItemDetail.ProductId));

                    // The unqualified StockItem type performs the lookup and returns a
                    // Sage.Accounting.Stock.StockItem; a null result is treated as an unknown
                    // code.
                    StockItem stockItem = new StockItem();
                    Sage.Accounting.Stock.StockItem stockItemObj = stockItem.GetStockItem(stockCode);

                    if (stockItemObj == null) throw new Exception(string.Format("Stock item code {0} does not exist.", stockCode));

                    line.TaxCode = stockItemObj.TaxCode;
                }

                // QuotedPriceTotal is used as given, whereas FreeText recomputes its total from
                // quantity and price.
                line.LineTotalValue = lineItemDetail.QuotedPriceTotal;

                Logger.Debug(String.Format("{0} complete.", methodName));

                return line;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Exception in {0}: {1}", methodName, exception.Message);

                Logger.Error(errorMessage);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Computes all header totals from the lines. Lines are grouped into one OrderReturnTaxItem
        /// per distinct TaxCode.Code, each line's value is added to its group, CalculateValues runs
        /// on each group, and the group subtotals are summed into the header. Each goods line's
        /// computed tax is written back into line.LineTaxValue, which the OrderDetail overload
        /// reports per line. Returns the same Header instance it was given.
        /// </summary>
        private Header EvaulateOrderHeader(Header header)
        {
            Logger.Debug(String.Format("OrderHeaderUtilities.EvaulateOrderHeader({0})", header));

            if (header == null) throw new ArgumentNullException("header");

            try
            {
                OrderReturnTaxItems orderReturnTaxItems = new OrderReturnTaxItems();

                orderReturnTaxItems.Clear();

                // Grouping example: lines with codes 1, 1 and 2 produce two tax items, the first
                // receiving both code-1 lines. The lookup is a linear scan, and groups stay in
                // first-seen order.
                foreach (ILine line in header.Lines)
                {
                    OrderReturnTaxItem orderReturnTaxItem = null;

                    foreach (OrderReturnTaxItem itemLoop in orderReturnTaxItems)
                    {
                        if (itemLoop.TaxCode.Code == line.TaxCode.Code)
                        {
                            orderReturnTaxItem = itemLoop;
                            break;
                        }
                    }

                    if (orderReturnTaxItem == null)
                    {
                        // A new group is created only for the first line with a given code; its
                        // accumulators start at 0, and it takes the header reference and the
                        // header's tax-inclusive flag.
                        orderReturnTaxItem = (OrderReturnTaxItem)orderReturnTaxItems.AddNew();

                        // Drops settlement days when there is no settlement percent, e.g. 0% over
                        // 30 days becomes 0% over 0 days. It sits in the new-group branch, so it
                        // takes effect at the first line and never when there are no lines.
                        if (header.SettlementDiscPercent == 0 && header.SettlementDiscDays != 0) header.SettlementDiscDays = 0;

                        orderReturnTaxItem.OrderReturn = header;
                        orderReturnTaxItem.TaxCode = line.TaxCode;
                        orderReturnTaxItem.GoodsValueToDiscount = 0;
                        orderReturnTaxItem.GoodsValueNotToDiscount = 0;
                        orderReturnTaxItem.ChargesValueToDiscount = 0;
                        orderReturnTaxItem.ChargesValueNotToDiscount = 0;
                        orderReturnTaxItem.LineTotalBeforeDiscount = 0;
                        orderReturnTaxItem.ArePricesTaxInclusive = header.ArePricesTaxInclusive;
                    }

                    // Standard and FreeText lines count as goods and Charge lines as charges;
                    // every other type, such as Comment, only makes sure its group exists.
                    if (line.LineType == LineTypeEnum.Standard || line.LineType == LineTypeEnum.FreeText)
                    {
                        decimal lineTaxValue = 0;

                        // On a tax-only document the line's existing LineTaxValue goes straight
                        // into the group's tax total and no goods value is added. From
                        // ConvertOrderDetailToHeader this flag is always false.
                        if (header.TaxOnlyDocument)
                        {
                            orderReturnTaxItem.TotalTaxValue += line.LineTaxValue;
                        }
                        else
                        {
                            orderReturnTaxItem.LineTotalBeforeDiscount += line.LineTotalValue;

                            if (!header.ArePricesTaxInclusive)
                            {
                                // Tax-exclusive price, so tax is added on top: for a total of 100
                                // at rate 20, 100 * (120 / 100) - 100 = 20, and the full 100 is
                                // discountable goods.
                                lineTaxValue = (line.LineTotalValue * ((100 + line.TaxCode.TaxRate) / 100)) - line.LineTotalValue;
                                orderReturnTaxItem.GoodsValueToDiscount += line.LineTotalValue;
                            }
                            else
                            {
                                // Tax-inclusive price, so tax is extracted from the total: for 120
                                // at rate 20, 120 * (20 / 120) = 20. The remaining 100 becomes
                                // discountable goods, while LineTotalBeforeDiscount keeps the full
                                // 120.
                                lineTaxValue = (line.LineTotalValue * (line.TaxCode.TaxRate / (100 + line.TaxCode.TaxRate)));
                                orderReturnTaxItem.GoodsValueToDiscount += line.LineTotalValue - lineTaxValue;
                            }

                            // Writes into the same Line object held in header.Lines, which is how
                            // per-line tax reaches the pricing result.
                            line.LineTaxValue = lineTaxValue;
                        }
                    }
                    else if (line.LineType == LineTypeEnum.Charge)
                    {
                        // For a charge with inclusive prices the before-discount total is grossed
                        // up, e.g. 50 at rate 20 gives 50 * 120 / 100 = 60; otherwise the raw 50
                        // is added. Either way the raw value goes into both the goods and charges
                        // amounts to discount, and LineTaxValue is left unchanged.
                        if (header.ArePricesTaxInclusive)
                        {
                            orderReturnTaxItem.LineTotalBeforeDiscount += (line.LineTotalValue * ((100 + line.TaxCode.TaxRate) / 100));
                        }
                        else
                        {
                            orderReturnTaxItem.LineTotalBeforeDiscount += line.LineTotalValue;
                        }

                        orderReturnTaxItem.GoodsValueToDiscount += line.LineTotalValue;
                        orderReturnTaxItem.ChargesValueToDiscount += line.LineTotalValue;
                    }
                }

                // Header totals start at 0 and are built only from the groups, so a header with no
                // lines ends with every total at 0.
                decimal totalGoodsValue = 0;
                decimal totalDiscountValue = 0;
                decimal totalChargesNetValue = 0;
                decimal totalChargesTaxValue = 0;
                decimal totalTaxValue = 0;
                decimal totalNetValue = 0;
                decimal totalGrossValue = 0;
                decimal totalGrossValueIncSett = 0;

                foreach (OrderReturnTaxItem orderReturnTaxItem in orderReturnTaxItems)
                {
                    // Each group's subtotals are read right after its CalculateValues call, so the
                    // sums take the values that call produced.
                    orderReturnTaxItem.CalculateValues();

                    totalGoodsValue += orderReturnTaxItem.SubtotalGoodsValue;
                    totalDiscountValue += orderReturnTaxItem.SubtotalDiscountValue;
                    totalChargesNetValue += orderReturnTaxItem.SubtotalChargesNetValue;
                    totalChargesTaxValue += orderReturnTaxItem.SubtotalChargesTaxValue;
                    totalTaxValue += orderReturnTaxItem.TotalTaxValue;
                    totalNetValue += orderReturnTaxItem.TotalNetValue;
                    totalGrossValue += orderReturnTaxItem.TotalGrossValue;
                    totalGrossValueIncSett += orderReturnTaxItem.TotalGrossValueIncSett;
                }

                // TotalChargesValue receives the summed charges tax subtotal.
                header.TotalBaseTaxValue = totalTaxValue;
                header.TotalChargesValue = totalChargesTaxValue;
                header.TotalDiscountedNetValue = totalNetValue;
                header.TotalDiscountValue = totalDiscountValue;
                header.TotalGoodsValue = totalGoodsValue;
                header.TotalGrossValue = totalGrossValue;
                header.TotalGrossValueInclSettDisc = totalGrossValueIncSett;
                // TotalNetValue is the net after discount plus the discount total, e.g. 90 + 10 =
                // 100, while TotalDiscountedNetValue keeps the 90.
                header.TotalNetValue = totalNetValue + totalDiscountValue;

                Logger.Debug(String.Format("OrderHeaderUtilities.EvaulateOrderHeader complete."));

                return header;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Error in OrderHeaderUtilities.EvaulateOrderHeader: {0}", exception.Message);

                Logger.Error(errorMessage, exception);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Evaluates an order held in ERPData and writes the totals back into its DataList under
        /// the total keys, overwriting what was there. Grouping and charge handling match the
        /// Header overload, with three differences: settlement days are not reset, tax-exclusive
        /// goods lines get no computed tax, and line tax values stay on the local Header, which is
        /// discarded.
        /// </summary>
        public void EvaulateOrderHeader(ERPData erpData)
        {
            Logger.Debug(String.Format("OrderHeaderUtilities.EvaulateOrderHeader({0})", erpData));

            // These guards run before the try, so bad input surfaces as the argument exception
            // itself; ConvertERPDataToHeader repeats the same checks.
            if (erpData == null) throw new ArgumentNullException("erpData");
            if (erpData.DataList == null) throw new ArgumentOutOfRangeException("erpData", "Parameter must have property DataList.");
            if (erpData.GetObject(VALUE_LINES) == null) throw new ArgumentOutOfRangeException("erpData", "Parameter must have property DataList which contains a property VALUE_LINES.");

            try
            {
                Header header = ConvertERPDataToHeader(erpData);

                OrderReturnTaxItems orderReturnTaxItems = new OrderReturnTaxItems();

                orderReturnTaxItems.Clear();

                foreach (ILine line in header.Lines)
                {
                    OrderReturnTaxItem orderReturnTaxItem = null;

                    foreach (OrderReturnTaxItem itemLoop in orderReturnTaxItems)
                    {
                        if (itemLoop.TaxCode.Code == line.TaxCode.Code)
                        {
                            orderReturnTaxItem = itemLoop;
                            break;
                        }
                    }

                    if (orderReturnTaxItem == null)
                    {
                        orderReturnTaxItem = (OrderReturnTaxItem)orderReturnTaxItems.AddNew();

                        orderReturnTaxItem.OrderReturn = header;
                        orderReturnTaxItem.TaxCode = line.TaxCode;
                        orderReturnTaxItem.GoodsValueToDiscount = 0;
                        orderReturnTaxItem.GoodsValueNotToDiscount = 0;
                        orderReturnTaxItem.ChargesValueToDiscount = 0;
                        orderReturnTaxItem.ChargesValueNotToDiscount = 0;
                        orderReturnTaxItem.LineTotalBeforeDiscount = 0;
                        orderReturnTaxItem.ArePricesTaxInclusive = header.ArePricesTaxInclusive;
                    }

                    if (line.LineType == LineTypeEnum.Standard || line.LineType == LineTypeEnum.FreeText)
                    {
                        // The tax added here is the LineTaxValue entry read from each line's
                        // ERPData during conversion.
                        if (header.TaxOnlyDocument)
                        {
                            orderReturnTaxItem.TotalTaxValue += line.LineTaxValue;
                        }
                        else
                        {
                            orderReturnTaxItem.LineTotalBeforeDiscount += line.LineTotalValue;

                            // With exclusive prices only the goods value is added; LineTaxValue
                            // keeps the value read from the data.
                            if (!header.ArePricesTaxInclusive)
                            {
                                orderReturnTaxItem.GoodsValueToDiscount += line.LineTotalValue;
                            }
                            else
                            {
                                // Same extraction as in the Header overload, e.g. 120 at rate 20
                                // gives 20 tax and 100 goods, using the TaxRate of the TaxCode
                                // object made in ConvertERPDataToHeader.
                                decimal lineTaxValue = (line.LineTotalValue * (line.TaxCode.TaxRate / (100 + line.TaxCode.TaxRate)));
                                line.LineTaxValue = lineTaxValue;
                                orderReturnTaxItem.GoodsValueToDiscount += line.LineTotalValue - lineTaxValue;
                            }
                        }
                    }
                    else if (line.LineType == LineTypeEnum.Charge)
                    {
                        if (header.ArePricesTaxInclusive)
                        {
                            orderReturnTaxItem.LineTotalBeforeDiscount += (line.LineTotalValue * ((100 + line.TaxCode.TaxRate) / 100));
                        }
                        else
                        {
                            orderReturnTaxItem.LineTotalBeforeDiscount += line.LineTotalValue;
                        }

                        orderReturnTaxItem.GoodsValueToDiscount += line.LineTotalValue;
                        orderReturnTaxItem.ChargesValueToDiscount += line.LineTotalValue;
                    }
                }

                decimal totalGoodsValue = 0;
                decimal totalDiscountValue = 0;
                decimal totalChargesNetValue = 0;
                decimal totalChargesTaxValue = 0;
                decimal totalTaxValue = 0;
                decimal totalNetValue = 0;
                decimal totalGrossValue = 0;
                decimal totalGrossValueIncSett = 0;

                foreach (OrderReturnTaxItem orderReturnTaxItem in orderReturnTaxItems)
                {
                    orderReturnTaxItem.CalculateValues();

                    totalGoodsValue += orderReturnTaxItem.SubtotalGoodsValue;
                    totalDiscountValue += orderReturnTaxItem.SubtotalDiscountValue;
                    totalChargesNetValue += orderReturnTaxItem.SubtotalChargesNetValue;
                    totalChargesTaxValue += orderReturnTaxItem.SubtotalChargesTaxValue;
                    totalTaxValue += orderReturnTaxItem.TotalTaxValue;
                    totalNetValue += orderReturnTaxItem.TotalNetValue;
                    totalGrossValue += orderReturnTaxItem.TotalGrossValue;
                    totalGrossValueIncSett += orderReturnTaxItem.TotalGrossValueIncSett;
                }

                // The results overwrite the entries under the total keys; as in the Header
                // overload, TotalNetValue gets net plus discount and TotalChargesValue gets the
                // charges tax sum.
                erpData.DataList[VALUE_TOTALBASETAXVALUE] = totalTaxValue;
                erpData.DataList[VALUE_TOTALCHARGESVALUE] = totalChargesTaxValue;
                erpData.DataList[VALUE_TOTALDISCOUNTEDNETVALUE] = totalNetValue;
                erpData.DataList[VALUE_TOTALDISCOUNTVALUE] = totalDiscountValue;
                erpData.DataList[VALUE_TOTALGOODSVALUE] = totalGoodsValue;
                erpData.DataList[VALUE_TOTALGROSSVALUE] = totalGrossValue;
                erpData.DataList[VALUE_TOTALGROSSVALUEINCLSETTDISC] = totalGrossValueIncSett;
                erpData.DataList[VALUE_TOTALNETVALUE] = totalNetValue + totalDiscountValue;

                Logger.Debug(String.Format("OrderHeaderUtilities.EvaulateOrderHeader complete."));
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Error in OrderHeaderUtilities.EvaulateOrderHeader: {0}", exception.Message);

                Logger.Error(errorMessage, exception);

                throw new Exception(errorMessage, exception);
            }
        }

        /// <summary>
        /// Entry point for a web-service order: converts it to a Header, evaluates it, and maps the
        /// header totals and each line item into a new PricingDetail with Result true and an empty
        /// ErrorMessage. Failures are not reported through the PricingDetail; they surface as a
        /// wrapped exception.
        /// </summary>
        public Sage.Web.Services.Framework.Data.PricingDetail EvaulateOrderHeader(Sage.Web.Services.Framework.Data.OrderDetail orderDetail)
        {
            Logger.Debug(String.Format("OrderHeaderUtilities.EvaulateOrderHeader({0})", orderDetail));

            if (orderDetail == null) throw new ArgumentNullException("orderDetail");

            Sage.Web.Services.Framework.Data.PricingDetail result = null;

            try
            {
                Header header = ConvertOrderDetailToHeader(orderDetail);

                // The Header overload returns the instance it was given, now holding the totals
                // and the per-line tax.
                header = EvaulateOrderHeader(header);

                result = new Sage.Web.Services.Framework.Data.PricingDetail();

                // Sums the per-unit discount times quantity across every line regardless of type,
                // e.g. 2.50 off on 4 units adds 10.00; the sum is reported as LineItemDisc.
                decimal tempDiscountVAL = 0;

                foreach (Sage.Web.Services.Framework.Data.LineItemDetail lineItemDetailTemp in orderDetail.LineItemDetails)
                {
                    tempDiscountVAL = tempDiscountVAL + (lineItemDetailTemp.DiscountValue * lineItemDetailTemp.Quantity);
                }

                // NetAmt is the discounted net, NoDiscAmt the net before discount (header
                // TotalNetValue), and Tax the summed tax from all groups.
                result.DiscountAmt = header.TotalDiscountValue;
                result.DiscountPC = header.DocumentDiscountPercentValue;
                result.DiscountType = orderDetail.DiscountType;
                result.ErrorMessage = "";
                result.GrossAmt = header.TotalGrossValue;
                result.LineItemDisc = tempDiscountVAL;
                result.NetAmt = header.TotalDiscountedNetValue;
                result.NoDiscAmt = header.TotalNetValue;
                result.PricingListId = orderDetail.PricingListId;
                result.OrderQuoteId = orderDetail.OrderQuoteId;
                result.Reference = orderDetail.Reference;
                result.Result = true;
                result.Tax = header.TotalBaseTaxValue;

                List<Sage.Web.Services.Framework.Data.PricingDetailLineItem> pricingDetailLineItems = new List<Sage.Web.Services.Framework.Data.PricingDetailLineItem>();

                // Index i walks LineItemDetails and header.Lines together, relying on the
                // converter having added exactly one Line per detail in the same order.
                for (int i = 0; i < orderDetail.LineItemDetails.Length; i++)
                {
                    Sage.Web.Services.Framework.Data.PricingDetailLineItem pricingDetailLineItem = new Sage.Web.Services.Framework.Data.PricingDetailLineItem();

                    // Standard and FreeText lines report their discount figures. Standard passes
                    // its quoted total through, while FreeText recomputes and rounds it as in
                    // ProcessLineItemFreeText. Other types report zero discounts and leave
                    // QuotedPriceTotal unset.
                    switch (orderDetail.LineItemDetails[i].LineTypeEnum)
                    {
                        case LineTypeEnum.Standard:
                            pricingDetailLineItem.Discount = orderDetail.LineItemDetails[i].DiscountValue;
                            pricingDetailLineItem.DiscountRate = orderDetail.LineItemDetails[i].DiscountPercent;
                            pricingDetailLineItem.DiscountSum = orderDetail.LineItemDetails[i].Quantity * orderDetail.LineItemDetails[i].DiscountValue;
                            pricingDetailLineItem.QuotedPriceTotal = orderDetail.LineItemDetails[i].QuotedPriceTotal;
                            break;
                        case LineTypeEnum.FreeText:
                            pricingDetailLineItem.Discount = orderDetail.LineItemDetails[i].DiscountValue;
                            pricingDetailLineItem.DiscountRate = orderDetail.LineItemDetails[i].DiscountPercent;
                            pricingDetailLineItem.DiscountSum = orderDetail.LineItemDetails[i].Quantity * orderDetail.LineItemDetails[i].DiscountValue;
                            pricingDetailLineItem.QuotedPriceTotal = Sage.Common.Helper.NumberHelper.Round(orderDetail.LineItemDetails[i].QuotedPrice * orderDetail.LineItemDetails[i].Quantity, 2);
                            break;
                        default:
                            pricingDetailLineItem.Discount = 0;
                            pricingDetailLineItem.DiscountRate = 0;
                            pricingDetailLineItem.DiscountSum = 0;
                            break;
                    }

                    pricingDetailLineItem.Description = orderDetail.LineItemDetails[i].Description;
                    pricingDetailLineItem.LineItemId = orderDetail.LineItemDetails[i].LineItemId;
                    pricingDetailLineItem.LineType = orderDetail.LineItemDetails[i].LineType;
                    pricingDetailLineItem.ListPrice = orderDetail.LineItemDetails[i].ListPrice;
                    // DoNotReprice keeps the quoted price; otherwise the price is list price minus
                    // the per-unit discount, e.g. 12.00 - 2.00 = 10.00.
                    if (orderDetail.LineItemDetails[i].DoNotReprice)
                    {
                        pricingDetailLineItem.QuotedPrice = orderDetail.LineItemDetails[i].QuotedPrice;
                    }
                    else
                    {
                        pricingDetailLineItem.QuotedPrice = orderDetail.LineItemDetails[i].ListPrice - orderDetail.LineItemDetails[i].DiscountValue;
                    }
                    pricingDetailLineItem.RepricingStatus = orderDetail.LineItemDetails[i].RepricingStatus;
                    pricingDetailLineItem.SynchMessage = orderDetail.LineItemDetails[i].SynchMessage;
                    // Tax is the value written onto this Line during evaluation, 0 for Comment
                    // lines. TaxRate reads the tax code's Rate member, whereas evaluation used its
                    // TaxRate member.
                    pricingDetailLineItem.Tax = header.Lines[i].LineTaxValue;
                    pricingDetailLineItem.TaxRate = header.Lines[i].TaxCode.Rate;

                    pricingDetailLineItems.Add(pricingDetailLineItem);
                }

                result.PricingDetailLineItems = pricingDetailLineItems.ToArray();

                Logger.Debug(String.Format("OrderHeaderUtilities.EvaulateOrderHeader complete."));

                return result;
            }
            catch (Exception exception)
            {
                string errorMessage = String.Format("Error in OrderHeaderUtilities.EvaulateOrderHeader: {0}", exception.Message);

                Logger.Error(errorMessage, exception);

                throw new Exception(errorMessage, exception);
            }
        }
    }
}
