/*
 * Turns a dictionary of incoming change values into a Sage sales quote, then either posts it as a
 * quotation or converts it into a sales order and cancels the quote. CreateOrderQuote finds the
 * customer and copies the header fields and addresses. Inside one persistent-object transaction it
 * saves the quote under a temporary number and locks it. ProcessLineItems then sends each incoming
 * line, by its LineTypeEnum value, to the comment, free-text or standard builder; these share
 * SetCommonLineItemInformation and SetFreeTextAndStandardLineItemValues. The built lines are
 * posted and added in print-sequence order. After the commit, a converted order may spool a
 * picking list through RunPickingListReport. Apart from the two argument checks at the start,
 * failures come back as an ERPTransactionResult with UnrecoverableError status rather than as
 * exceptions.
 */
using Unity;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web.Services;

using System.Data;
using Sage.Accounting.Common;

using Sage.Accounting.SOP;
using Sage.Web.Services.Framework;
using Sage.Accounting.PriceBook;
using Sage.Common.Data;
using Sage.Accounting.Reporting;
using Sage.ObjectStore;
using Sage.Common;
using Sage.Accounting.Stock;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SystemManager;
using Sage.Web.Services.DataObjects.DataWrappers.HelperClasses;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Holds only static methods and string constants. CreateOrderQuote is the one public entry
    /// point; every other method is a step it calls.
    /// </summary>
    public class OrderQuoteUtilities
    {
        /// <summary>
        /// Written into the caller's DataList under VALUE_ORDERTYPE when bIsOrder is true.
        /// Standard-line warehouse handling compares against it, and an order line with no
        /// warehouse fails when there is no document default.
        /// </summary>
        public const string ORDERQUOTE_TYPE_ORDER = "order";
        /// <summary>
        /// Written under VALUE_ORDERTYPE when bIsOrder is false. CreateOrderQuote compares against
        /// it to choose between posting a quotation and converting to an order. Standard lines
        /// compare against it to allow a missing warehouse.
        /// </summary>
        public const string ORDERQUOTE_TYPE_QUOTATION = "quotation";
        public const string ORDERQUOTE_LINETYPE_STOCK = "stock";
        public const string ORDERQUOTE_LINETYPE_TEXT = "text";
        /// <summary>
        /// RunPickingListReport returns this text after the report has run and the print status has
        /// been updated; every other outcome returns a different message.
        /// </summary>
        public const string ORDERQUOTE_REPORT_SPOOL_CORRECTLY = "The Picking List report spooled correctly.";
        /// <summary>
        /// Dictionary key that CreateOrderQuote adds to the incoming DataList. It is read back at
        /// once and read again after the lines are posted.
        /// </summary>
        public const string VALUE_ORDERTYPE = "ordertype";
        public const string VALUE_CUSTOMERCODE = "customercode";
        public const string VALUE_ORDERDISCOUNTPERCENT = "orderdiscountpercent";
        public const string VALUE_DESCRIPTION = "description";
        public const string VALUE_ORDERLINES = "orderlines";
        public const string VALUE_LINETYPE = "linetype";
        public const string VALUE_STOCKITEMCODE = "stockitemcode";
        public const string VALUE_LINEDESCRIPTION = "linedescription";
        public const string VALUE_LINEQUANTITY = "linequantity";
        public const string VALUE_UNITPRICE = "unitprice";
        public const string VALUE_TAXCODE = "taxcode";
        public const string VALUE_UNITDISCOUNT = "unitdiscount";
        public const string VALUE_UNITDISCOUNTISPERCENT = "unitdiscountispercent";
        public const string VALUE_TRADINGMULTIPLEOFSTOCKUNIT = "tradingmultipleofstockunit";
        public const string VALUE_PRICINGMULTIPLEOFSTOCKUNIT = "pricingmultipleofstockunit";

        /// <summary>
        /// Creates new order or quote.
        /// </summary>
        /// <param name="erpData">Erp data with quote/order details.</param>
        /// <param name="bIsOrder">True if a new Order is to be created, else false.</param>
        /// <returns>result object containing success/error information.</returns>
        public static ERPTransactionResult CreateOrderQuote(ERPData erpData, bool bIsOrder)
        {
            //initialize result class.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.CreateOrderQuote";
            // erpData may still be null here; string.Format prints a null argument as an empty
            // string, so the null check that follows is what rejects it.
            Logger.Debug(string.Format("{0}({1})", _methodName, erpData));
            ERPTransactionResult erpResult = null;

            // These two checks are the only failures thrown to the caller. From the try block on,
            // every exception is caught and reported in erpResult.
            if (erpData == null)
            {
                throw new ArgumentNullException("erpData");
            }
            // DataList is a Dictionary<string, object>, so a missing customer key throws
            // KeyNotFoundException from the indexer, and a null value throws on ToString. Both
            // happen outside the try block and reach the caller directly.
            if (string.IsNullOrEmpty(erpData.DataList[SOPOrderQuote.CHANGE_CUSTOMERDBKEY].ToString()))
            {
                throw new ArgumentNullException("Customer code not sepecified.");
            }

            //initialize the flags.
            bool _documentOk = false;
            // Both picking-list flags are read from the SOP settings only after the transaction
            // has committed, and only for a successful order.
            bool _orderPrintPickingLists = false;
            bool _orderAutoPrintPickingLists = false;

            //initialize data objects.
            SOPOrderConversionResult _conversionResult = null;
            // One SOPQuote object serves both paths. A quotation is posted as it is, while an
            // order is produced from it by CreateSalesOrderFromQuote. The quote is disposed in the
            // finally block in both cases.
            Sage.Accounting.SOP.SOPQuote _newOrder = null;
            string _warehouseCode = null;
            // Taken right after the quote's first save and released in the finally block, after
            // the quote is disposed.
            Sage.Accounting.Common.ActiveLock _lock = null;

            Sage.Accounting.PersistentSOPQuoteNumbers _tempSOPQuoteNumbers = null;

            try
            {
                // The result exists before any other work, so the outer catch can always fill in
                // its Message and Status.
                erpResult = new ERPTransactionResult();
                erpResult.Action = ERPTransactionActionEnum.Created;

                _newOrder = new Sage.Accounting.SOP.SOPQuote();

                // The string is turned into a DbKey by implicit conversion and matched against the
                // SLCustomerAccount field.
                DbKey customerCode = erpData.DataList[SOPOrderQuote.CHANGE_CUSTOMERDBKEY].ToString();
                // The collection is disposed when the block ends. The Customer taken from it stays
                // on the quote and is later passed to every line builder.
                using (Sage.Accounting.SalesLedger.Customers customers = Sage.Accounting.SalesLedger.CustomersFactory.Factory.CreateNew())
                {
                    //Now find the Customer
                    customers.Query.Filters.Add(new Sage.ObjectStore.Filter("SLCustomerAccount", (DbKey)customerCode));
                    customers.Find();

                    if (customers.IsEmpty)
                    {
                        // Caught by the outer catch, which becomes an UnrecoverableError result
                        // with this text as its Message.
                        throw new Exception(string.Format("Customer code {0} does not exist", customerCode));
                    }
                    _newOrder.Customer = customers.First;
                }

                // The three-argument form passes the quote's current value as the fallback, so an
                // absent date leaves the quote's own default in place.
                _newOrder.DocumentDate = Utilities.GetNamedValue(OrderQuote.CHANGE_DOCUMENTDATE, erpData.DataList,
                                                                  _newOrder.DocumentDate);

                _newOrder.RequestedDeliveryDate = Utilities.GetNamedValue(OrderQuote.CHANGE_REQUESTEDDELIVERYDATE, erpData.DataList,
                                                                            _newOrder.RequestedDeliveryDate);

                _newOrder.PromisedDeliveryDate = Utilities.GetNamedValue(SOPOrderQuote.CHANGE_PROMISEDDELIVERYDATE, erpData.DataList,
                                                                          _newOrder.PromisedDeliveryDate);

                // Optional fields use the two-argument form and are applied only when it returns
                // non-null; otherwise the new quote keeps its defaults.
                object _customerDocumentNo = Utilities.GetNamedValue(SOPOrderQuote.CHANGE_CUSTOMERDOCUMENTNO, erpData.DataList);
                if (_customerDocumentNo != null)
                {
                    _newOrder.CustomerDocumentNo = _customerDocumentNo.ToString();
                }

                // The adjustment type is always Discount, whatever the input holds.
                _newOrder.DiscountOrSurchargeType = DiscountOrSurchargeTypeEnum.Discount;

                object _orderDiscount = Utilities.GetNamedValue(OrderQuote.CHANGE_DOCUMENTDISCOUNTPERCENT, erpData.DataList);
                if (_orderDiscount != null)
                {
                    // Converting through ToString uses the current culture. For example, "12.5"
                    // gives 12.5 under a culture whose decimal separator is a dot. A value that
                    // cannot be parsed throws FormatException, which the outer catch reports.
                    _newOrder.DocumentDiscountPercent = Convert.ToDecimal(_orderDiscount.ToString());
                }

                object _settlementDiscPercent = Utilities.GetNamedValue(OrderQuote.CHANGE_SETTLEMENTDISCPERCENT, erpData.DataList);
                if (_settlementDiscPercent != null)
                {
                    _newOrder.SettlementDiscPercent = Convert.ToDecimal(_settlementDiscPercent.ToString());
                }

                object _settlementDiscountDays = Utilities.GetNamedValue(OrderQuote.CHANGE_SETTLEMENTDISCOUNTDAYS, erpData.DataList);
                if (_settlementDiscountDays != null)
                {
                    // Convert.ToInt16 accepts -32768 to 32767. A value such as "40000" throws
                    // OverflowException, which becomes an UnrecoverableError result.
                    _newOrder.SettlementDiscountDays = Convert.ToInt16(_settlementDiscountDays.ToString());
                }

                object _warehouse = Utilities.GetNamedValue(OrderQuote.CHANGE_WAREHOUSE, erpData.DataList);
                if (_warehouse != null)
                {
                    // This is the document-level warehouse. Only standard item lines use it, as
                    // the fallback when a line names no warehouse of its own.
                    _warehouseCode = _warehouse.ToString();
                }

                // Addresses are applied before the first save. ProcessBillingAddress wraps any
                // failure in a new Exception, so an address problem ends here as an
                // UnrecoverableError result.
                ProcessBillingAddress(erpData, _newOrder);

                // The ledger and its setting are disposed straight away; only the tax-inclusive
                // flag is copied onto the quote.
                using (Sage.Accounting.SOP.SOPLedger sopLedger = SOPLedgerFactory.Factory.Fetch())
                {
                    using (Sage.Accounting.SOP.SOPSetting sopSetting = sopLedger.Setting)
                    {
                        _newOrder.ArePricesTaxInclusive = sopSetting.ArePricesTaxInclusive;
                    }
                }

                if (bIsOrder)
                {
                    // This changes the caller's dictionary. Dictionary.Add throws
                    // ArgumentException if "ordertype" is already present, for example when the
                    // same ERPData is passed in twice, and the outer catch turns that into an
                    // error result.
                    erpData.DataList.Add(VALUE_ORDERTYPE, ORDERQUOTE_TYPE_ORDER);
                }
                else
                {
                    erpData.DataList.Add(VALUE_ORDERTYPE, ORDERQUOTE_TYPE_QUOTATION);
                }


                // The value read back is passed down as orderQuoteType. Standard lines use it to
                // decide whether a missing warehouse is allowed (quotation) or must be filled from
                // the document default (order).
                object _orderType = Utilities.GetNamedValue(VALUE_ORDERTYPE, erpData.DataList);

                string _crmReferenceNo = string.Empty;
                // A CRM document number, when present, is stored as the quote's CRMReference.
                object _crmNumber = Utilities.GetNamedValue(SOPOrderQuote.CHANGE_CRMDOCUMENTNO, erpData.DataList);
                if (_crmNumber != null)
                {
                    _crmReferenceNo = _crmNumber.ToString();
                    _newOrder.CRMReference = _crmReferenceNo;
                }

                // The currency is looked up by its ISO code string. The resulting
                // FinancialCurrency drives the exchange rate and trading currency used when each
                // standard line is priced.
                string _currencyCode = erpData.GetString(SOPOrderQuote.CHANGE_CURRENCY);
                Sage.Accounting.SystemManager.CurrencyISOCode _currencyISOCode = Sage.Accounting.SystemManager.CurrencyISOCodeFactory.Factory.Fetch(_currencyCode);
                Sage.Accounting.SystemManager.FinancialCurrency _financialCurrency = Sage.Accounting.SystemManager.FinancialCurrencyFactory.Factory.FetchByISOCode(_currencyISOCode);

                // The quote save, the line posts, the numbering and any conversion all happen
                // inside this transaction. A return from within the block leaves it without
                // reaching Commit.
                using (Sage.ObjectStore.PersistentObjectTransaction transaction = new Sage.ObjectStore.PersistentObjectTransaction())
                {
                    try
                    {
                        // The quote is saved under its TempDocumentNo with validation skipped,
                        // before any lines exist. A quotation is renumbered from
                        // GetNextQuoteNumber before it is posted.
                        _newOrder.DocumentNo = _newOrder.TempDocumentNo;
                        _newOrder.Update(UpdateFlags.NoValidation);
                    }
                    catch (Exception ex)
                    {
                        string errorStr = string.Format("Error in {0}: Unable to create Quote. {1}", _methodName, ex.Message);
                        Logger.Error(errorStr, ex);
                        // The raw exception text becomes the result message, while the log entry
                        // carries the method name as a prefix.
                        erpResult.Message = ex.Message;
                        erpResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                        return erpResult;
                    }

                    // The lock is taken on the quote just saved. It is released only in the
                    // finally block, so it is held through line posting, numbering and conversion.
                    _lock = Sage.Accounting.Application.Lock(_newOrder);

                    List<SOPOrderReturnLine> _lines = null;

                    try
                    {
                        // Both exception types caught below reach this point with their type
                        // intact, because ProcessLineItems, ProcessStandardItemLine and
                        // SetStandardItemLineInformation rethrow rather than wrap. Any other
                        // failure from line building goes to the outer catch and gets the same
                        // UnrecoverableError status.
                        _lines = ProcessLineItems(_newOrder, erpData.DataList, _warehouseCode, Convert.ToString(_orderType), _newOrder.SOPUserPermission.OverrideFulfilmentMethod, bIsOrder, _newOrder.Customer, _financialCurrency);
                    }
                    catch (Sage.Web.Services.Framework.Exceptions.NoWarehouseInfoForStockItemException nex)
                    {
                        string errorStr = string.Format("Error in {0}: Unable to process Quote line items. {1}", _methodName, nex.Message);
                        Logger.Error(errorStr, nex);
                        // A stock item with no warehouse record for the chosen warehouse stops the
                        // whole document, not just that line.
                        erpResult.Message = nex.Message;
                        erpResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                        return erpResult;
                    }
                    catch (Sage.Web.Services.Framework.Exceptions.AlteredTaxRateException ax)
                    {
                        string errorStr = string.Format("Error in {0}: Unable to process Quote line items. {1}", _methodName, ax.Message);
                        Logger.Error(errorStr, ax);
                        // Raised when a standard line's supplied tax rate differs from its tax
                        // code's rate. The document is abandoned inside the transaction before any
                        // line is posted.
                        erpResult.Message = ax.Message;
                        erpResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                        return erpResult;
                    }

                    Logger.GetLogger().Debug(string.Format("Posting {0} lines.", _lines.Count));

                    foreach (SOPOrderReturnLine _line in _lines)
                    {
                        // QuantityGreaterThanZeroException is tolerated only for this one line and
                        // only while it posts and is added. If Post throws, the removal below is
                        // not reached and the outer catch takes over.
                        Sage.Accounting.Application.AllowableWarnings.Add(_line, typeof(Sage.Accounting.Exceptions.QuantityGreaterThanZeroException));

                        Logger.GetLogger().Debug("Posting line.");
                        // Posting comes before adding, so a line that fails to post is never added
                        // to the quote's Lines collection.
                        _line.Post();
                        Logger.GetLogger().Debug("Line posted. Adding line to the Order's line collection.");
                        // Line has been validated, add it to the order.
                        _newOrder.Lines.Add(_line);
                        Logger.GetLogger().Debug("Line added.");

                        Sage.Accounting.Application.AllowableWarnings.Delete(_line, typeof(Sage.Accounting.Exceptions.QuantityGreaterThanZeroException));
                    }

                    // The value was set from bIsOrder earlier in this method, so this test is true
                    // exactly when bIsOrder is false.
                    if (((string) erpData.DataList[VALUE_ORDERTYPE]) == (ORDERQUOTE_TYPE_QUOTATION))
                    {
                        using (Sage.Accounting.SOP.SOPLedger sopLedger = SOPLedgerFactory.Factory.Fetch())
                        {
                            using (Sage.Accounting.SOP.SOPSetting sopSetting = sopLedger.Setting)
                            {
                                // The real quote number comes from the SOP ledger and replaces the
                                // temporary number used for the first save.
                                _newOrder.DocumentNo = sopLedger.GetNextQuoteNumber();
                            }
                        }

                        _newOrder.Post(true);
                        // On success the Message holds the new document number rather than
                        // descriptive text.
                        erpResult.Message = _newOrder.DocumentNo;
                        erpResult.Status = ERPTransactionStatusEnum.Success;
                    }
                    else
                    {
                        try
                        {
                            Logger.GetLogger().Debug("Converting Quote to Order.");

                            // The order date uses the same document-date key as the quote, falling
                            // back to the date already on the quote.
                            DateTime _orderDate = Utilities.GetNamedValue(OrderQuote.CHANGE_DOCUMENTDATE, erpData.DataList,
                                                               _newOrder.DocumentDate);
                            _conversionResult = SOPOrderProcessor.CreateSalesOrderFromQuote(_newOrder, _orderDate);

                            Logger.GetLogger().Debug("Cancelling the Quote after it has been converted to an Order.");

                            // The quote is cancelled only after the conversion call returns, so a
                            // conversion that throws leaves the quote uncancelled.
                            _newOrder.Cancel();

                        }
                        catch (Exception ex)
                        {
                            erpResult.Message = ex.Message;
                            erpResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                            Logger.GetLogger().Error(ex.Message);
                            // The rethrown exception is caught by the outer catch, which sets the
                            // same Message and Status again and logs it a second time.
                            throw;
                        }

                        // A Partial conversion is treated as a success just like a Full one; the
                        // converted order's number goes into the Message.
                        if (_conversionResult.ConversionState == SOPOrderConversionStateEnum.Full ||
                            _conversionResult.ConversionState == SOPOrderConversionStateEnum.Partial)
                        {
                            _documentOk = true;

                            // _documentOk is set only here, so picking lists are considered only
                            // for a Full or Partial conversion.
                            erpResult.Message = _conversionResult.ConvertedOrder.DocumentNo;
                        }
                        else
                        {
                            // For any other conversion state, each summary item's description is
                            // placed on its own line of the Message. For example, two items give
                            // two lines ending in newlines.
                            System.Text.StringBuilder sb = new System.Text.StringBuilder();
                            foreach (SOPOrderConversionSummaryItem item in _conversionResult.SummaryItems)
                            {
                                sb.AppendLine(item.ConversionDescription);
                            }

                            erpResult.Message = sb.ToString();
                            erpResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                        }
                    }
                    // Commit is reached for a posted quotation, a successful conversion and a
                    // failed conversion alike; only the early returns and thrown exceptions skip
                    // it.
                    transaction.Commit();
                }


                // Can only do this after the objects have been committed to the database!!
                if (_documentOk && bIsOrder)
                {

                    // The settings are fetched again here rather than reusing the ledger opened
                    // before the transaction.
                    using (Sage.Accounting.SOP.SOPLedger sopLedger = SOPLedgerFactory.Factory.Fetch())
                    {
                        using (Sage.Accounting.SOP.SOPSetting sopSetting = sopLedger.Setting)
                        {
                            _orderPrintPickingLists = sopSetting.PrintPickingLists;
                            _orderAutoPrintPickingLists = sopSetting.AutoPrintPickingLists;
                        }
                    }

                    // A picking list is spooled only when both PrintPickingLists and
                    // AutoPrintPickingLists are set.
                    if (_orderPrintPickingLists)
                    {
                        string _pickingListSpoolResult = string.Empty;
                        if (_orderAutoPrintPickingLists)
                        {
                            Logger.GetLogger().Debug("Printing Picking List.");

                            // Any exception from the report is caught here and kept as text, so a
                            // report failure cannot turn an already committed order into an error
                            // result.
                            try
                            {
                                _pickingListSpoolResult = RunPickingListReport(_conversionResult.ConvertedOrder);
                            }
                            catch (Exception ex)
                            {
                                _pickingListSpoolResult = ex.Message;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception raised after the result was created ends here. The status is set
                // to UnrecoverableError, and the Message holds the exception text without the
                // method name.
                erpResult.Message = ex.Message;
                erpResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                Logger.GetLogger().Error(ex.Message);
            }
            finally
            {
                // The quote object is disposed on every path, including after it has been
                // converted and cancelled.
                if (_newOrder != null)
                {
                    _newOrder.Dispose();
                }
                if (_tempSOPQuoteNumbers != null)
                {
                    _tempSOPQuoteNumbers.Dispose();
                }
                // The lock is released last, after the quote object has been disposed.
                if (_lock != null)
                {
                    _lock.Dispose();
                    _lock = null;
                }
            }

            // On success this holds the document number; on a failed conversion, the summary
            // lines; otherwise, an exception message.
            return erpResult;
        }

        /// <summary>
        /// Processes the billing address.
        /// </summary>
        /// <param name="erpData">The erp data representing the order or quote.</param>
        /// <param name="oQuote">The SOP Quote.</param>
        private static void ProcessBillingAddress(ERPData erpData, Sage.Accounting.SOP.SOPQuote oQuote)
        {
            // Reads the billing and delivery addresses as string arrays. The quote's delivery
            // address is rewritten only when the delivery lines differ from the billing lines, or
            // when any delivery contact detail is supplied; otherwise the quote's own delivery
            // address is left as it is.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.ProcessBillingAddress";
            Logger.Debug(string.Format("{0}({1}, {2})", _methodName, erpData, oQuote));
            string[] billTo = null;
            string[] delTo = null;

            string billToText = string.Empty;
            string delToText = string.Empty;

            string postalName = string.Empty;
            string deliveryAddressContact = string.Empty;
            string deliveryCentreTelephoneNumber = string.Empty;
            string deliveryFaxNumber = string.Empty;
            string deliveryEmailAddress = string.Empty;

            try
            {
                // The "as" cast gives null when the value is not a string[]. The foreach over a
                // null array then throws, and the catch rethrows it wrapped, so both addresses
                // must arrive as string arrays.
                billTo = erpData.GetObject(SOPOrderQuote.CHANGE_BILLADDRESS) as string[];
                delTo = erpData.GetObject(SOPOrderQuote.CHANGE_SOPDOCDELADDRESS) as string[];

                foreach (string billToLine in billTo)
                {
                    // Each line is followed by one space, so ["1 High St", "Town"] becomes "1 High
                    // St Town ". The two texts are compared only to tell whether the addresses are
                    // the same.
                    billToText = billToText + billToLine + " ";
                }
                foreach (string delToLine in delTo)
                {
                    delToText = delToText + delToLine + " ";
                }

                // Each optional delivery contact field is read only when its key is present, and
                // stays empty otherwise.
                if (erpData.DataList.ContainsKey(SOPOrderQuote.CHANGE_DELIVERYADDRESSPOSTALNAME))
                {
                    postalName = erpData.GetString(SOPOrderQuote.CHANGE_DELIVERYADDRESSPOSTALNAME);
                }
                if (erpData.DataList.ContainsKey(SOPOrderQuote.CHANGE_DELIVERYADDRESSCONTACT))
                {
                    deliveryAddressContact = erpData.GetString(SOPOrderQuote.CHANGE_DELIVERYADDRESSCONTACT);
                }
                if (erpData.DataList.ContainsKey(SOPOrderQuote.CHANGE_DELIVERYADDRESSTELEPHONENUMBER))
                {
                    deliveryCentreTelephoneNumber = erpData.GetString(SOPOrderQuote.CHANGE_DELIVERYADDRESSTELEPHONENUMBER);
                }
                if (erpData.DataList.ContainsKey(SOPOrderQuote.CHANGE_DELIVERYADDRESSFAXNUMBER))
                {
                    deliveryFaxNumber = erpData.GetString(SOPOrderQuote.CHANGE_DELIVERYADDRESSFAXNUMBER);
                }
                if (erpData.DataList.ContainsKey(SOPOrderQuote.CHANGE_DELIVERYADDRESSEMAILADDRESS))
                {
                    deliveryEmailAddress = erpData.GetString(SOPOrderQuote.CHANGE_DELIVERYADDRESSEMAILADDRESS);
                }

                // The five contact fields are joined only to test whether any of them is
                // non-empty. The joined text itself is never stored.
                StringBuilder deliveryDetails = new StringBuilder(postalName);
                deliveryDetails.Append(deliveryAddressContact);
                deliveryDetails.Append(deliveryCentreTelephoneNumber);
                deliveryDetails.Append(deliveryFaxNumber);
                deliveryDetails.Append(deliveryEmailAddress);

                // Use a separate delivery address when it differs from the billing address or delivery details were given.
                if ((delToText != billToText && delTo != null && delTo.Length > 0) || deliveryDetails.Length > 0)
                {
                    oQuote.SOPDocDelAddress.UseInvoiceAddress = false;
                    // Array positions are fixed: 0 to 3 are address lines, 4 is the city, 5 the
                    // county, 6 the post code and 7 the country. Missing positions become empty
                    // and anything past position 7 is ignored.
                    oQuote.SOPDocDelAddress.AddressLine1 = delTo.Length > 0 ? delTo[0] : string.Empty;
                    oQuote.SOPDocDelAddress.AddressLine2 = delTo.Length > 1 ? delTo[1] : string.Empty;
                    oQuote.SOPDocDelAddress.AddressLine3 = delTo.Length > 2 ? delTo[2] : string.Empty;
                    oQuote.SOPDocDelAddress.AddressLine4 = delTo.Length > 3 ? delTo[3] : string.Empty;

                    string delcity = delTo.Length > 4 ? delTo[4] : string.Empty;
                    if (delcity.Length > 60)
                    {
                        delcity = delcity.Substring(0, 60);
                    }
                    oQuote.SOPDocDelAddress.City = delcity;

                    string delcounty = delTo.Length > 5 ? delTo[5] : string.Empty;
                    if (delcounty.Length > 60)
                    {
                        delcounty = delcounty.Substring(0, 60);
                    }
                    oQuote.SOPDocDelAddress.County = delcounty;

                    string delpostcode = delTo.Length > 6 ? delTo[6] : string.Empty;
                    if (delpostcode.Length > 10)
                    {
                        delpostcode = delpostcode.Substring(0, 10);
                    }
                    oQuote.SOPDocDelAddress.PostCode = delpostcode;

                    string delcountry = delTo.Length > 7 ? delTo[7] : string.Empty;
                    if (delcountry.Length > 60)
                    {
                        delcountry = delcountry.Substring(0, 60);
                    }
                    oQuote.SOPDocDelAddress.Country = delcountry;

                    // The contact fields are copied even when empty, so a rewritten delivery
                    // address clears any values these fields held before.
                    oQuote.SOPDocDelAddress.PostalName = postalName;
                    oQuote.SOPDocDelAddress.Contact = deliveryAddressContact;
                    oQuote.SOPDocDelAddress.TelephoneNo = deliveryCentreTelephoneNumber;
                    oQuote.SOPDocDelAddress.FaxNo = deliveryFaxNumber;
                    oQuote.SOPDocDelAddress.EmailAddress = deliveryEmailAddress;
                }

                Logger.Debug(string.Format("{0} complete.", _methodName));
            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);

                // The new exception's message carries the method name, and the original exception
                // is kept as its inner exception.
                throw new Exception(_errorStr, ex);
            }
        }

        /// <summary>
        /// Tries to process the line items specified in the ero data object.
        /// </summary>
        /// <param name="oQuote">The order quote to update.</param>
        /// <param name="data">The erp data with the information.</param>
        /// <returns>A list of order lines.</returns>
        private static List<SOPOrderReturnLine> ProcessLineItems(
            Sage.Accounting.SOP.SOPQuote oQuote,
            Dictionary<string, object> data,
            string _defaultWarehouse, string orderQuoteType, bool overrideFulfilmentMethod, bool bIsOrder, Sage.Accounting.SalesLedger.Customer oCustomer, Sage.Accounting.SystemManager.FinancialCurrency currency)
        {
            // Returns the built, unposted lines sorted by print sequence; an empty list means no
            // lines were sent. Exceptions are logged and rethrown unchanged, so their type still
            // reaches CreateOrderQuote.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.ProcessLineItems";
            Logger.Debug(string.Format("{0}({1})", _methodName, data));

            object _lineType = null;
            SOPOrderReturnLine _sopOrderLine = null;

            List<SOPOrderReturnLine> _processedLines = new List<SOPOrderReturnLine>();

            try
            {

                List<DataChange> lineItems = null;
                // For an order, the order-items key is used when present, otherwise the
                // quote-items key; a quotation only ever reads the quote-items key. A value that
                // is not a List<DataChange> becomes null and counts as no lines.
                if (bIsOrder && data.ContainsKey(OrderQuote.CHANGE_ORDERITEMS))
                {
                    lineItems = data[OrderQuote.CHANGE_ORDERITEMS] as List<DataChange>;
                }
                else if (data.ContainsKey(OrderQuote.CHANGE_QUOTEITEMS))
                {
                    lineItems = data[OrderQuote.CHANGE_QUOTEITEMS] as List<DataChange>;
                }

                // Having no line items is not an error -- CRM allows the user to send a customer
                // defined quote, which does not contain any line items.
                if (lineItems == null || lineItems.Count < 1)
                {
                    Logger.GetLogger().Warn("No lines items were specified for the Quote/Order.");
                    return _processedLines;
                }


                List<DataChange> _lineList = null;
                if (bIsOrder)
                {
                    // Only the first DataChange is read. Its ChangeList, under the key chosen by
                    // bIsOrder, holds the actual line entries, and any further entries in
                    // lineItems are ignored.
                    _lineList = lineItems[0].ChangeList[OrderQuote.CHANGE_ORDERITEMS] as List<DataChange>;
                }
                else
                {
                    _lineList = lineItems[0].ChangeList[OrderQuote.CHANGE_QUOTEITEMS] as List<DataChange>;
                }

                // An outer list with no usable inner list is an error, unlike an empty or absent
                // outer list.
                if (_lineList == null)
                {
                    string _errorStr = string.Format("The specified line items list has no entries.");
                    Logger.Error(_errorStr);
                    throw new Exception(_errorStr);
                }

                foreach (DataChange _orderQuoteLine in _lineList)
                {
                    _sopOrderLine = null;

                    // The type must arrive as a boxed LineTypeEnum. A string such as "Standard",
                    // or a plain integer, fails the "is" test and stops the whole document.
                    _lineType = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_LINETYPE, _orderQuoteLine.ChangeList);

                    if (_lineType == null)
                    {
                        throw new Exception(string.Format("{0}: No value was specified for line item type.", _methodName));
                    }
                    else if (!(_lineType is LineTypeEnum))
                    {
                        throw new Exception(string.Format("{0}: The value specified for line item type was invalid \"{1}\".", _methodName, _lineType));
                    }


                    LineTypeEnum _future = (LineTypeEnum)_lineType;
                    switch (_future)
                    {
                        // A comment line takes only the common values: print sequence, description
                        // and show-on-customer-documents.
                        case LineTypeEnum.Comment:
                            _sopOrderLine = ProcessCommentLine(oQuote, _orderQuoteLine);
                            break;

                        // The free-text builder wraps any failure in a plain Exception, so errors
                        // from it reach CreateOrderQuote's outer catch rather than its typed
                        // catches.
                        case LineTypeEnum.FreeText:
                            _sopOrderLine = ProcessFreeTextItemLine(oQuote, _orderQuoteLine, oCustomer);
                            break;

                        case LineTypeEnum.Standard:
                            // Only standard lines receive the document warehouse, the order type
                            // and the currency.
                            _sopOrderLine = ProcessStandardItemLine(oQuote, _orderQuoteLine, _defaultWarehouse, orderQuoteType, overrideFulfilmentMethod, oCustomer, currency);
                            break;

                        // Charge lines produce no line object and are dropped without an error.
                        case LineTypeEnum.Charge:
                            break;

                        default:
                            // Any other enum value ends the processing of every line.
                            throw new Exception("Stock item line has no stock item type specified.");
                    }

                    // The null check lets a Charge line pass through without adding anything.
                    if (_sopOrderLine != null)
                    {
                        _processedLines.Add(_sopOrderLine);
                    }
                }

                // Now that all lines have been processed, make sure they're sorted for the sequence number.
                _processedLines.Sort(delegate(SOPOrderReturnLine line1, SOPOrderReturnLine line2)
                {
                    // List.Sort is not stable, so lines sharing a print sequence number may come
                    // out in any order. Sequence numbers 30, 10 and 20 come out as 10, 20, 30.
                    return line1.PrintSequenceNumber.CompareTo(line2.PrintSequenceNumber);
                });


                Logger.Debug(string.Format("{0} complete.", _methodName));

                return _processedLines;

            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);
                // A bare throw keeps the original exception type, which CreateOrderQuote relies on
                // to tell warehouse and tax-rate failures apart.
                throw;
            }
        }

        /// <summary>
        /// Processes the stock items line.
        /// </summary>
        /// <param name="oQuote">The order quote.</param>
        /// <param name="oOrderQuoteLine">The order quote line.</param>
        /// <returns>SOP order line.</returns>
        private static SOPStandardItemLine ProcessStandardItemLine(Sage.Accounting.SOP.SOPQuote oQuote, DataChange oOrderQuoteLine, string _defaultWarehouse, string orderQuoteType, bool overrideFulfilmentMethod, Sage.Accounting.SalesLedger.Customer oCustomer, Sage.Accounting.SystemManager.FinancialCurrency currency)
        {
            // Builds a standard stock line in three passes: stock-specific values, then
            // description and nominal settings, then the common values. It finally checks the
            // supplied tax rate against the tax code's rate.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.ProcessStandardItemLine";
            Logger.Debug(string.Format("{0}({1})", _methodName, oOrderQuoteLine));

            SOPStandardItemLine _stockLine;
            // Get the reference rate from the string in the ERP data, this will be
            // returned by the CRM app.
            decimal _rateReference;
            object _taxRate;
            decimal _tempTaxRate;

            try
            {
                _stockLine = new SOPStandardItemLine();
                _stockLine.SOPOrderReturn = oQuote;
                // Each helper returns the same line object it was given, so the casts back to
                // SOPStandardItemLine always hold.
                _stockLine = SetStandardItemLineInformation(_stockLine, oOrderQuoteLine, _defaultWarehouse, orderQuoteType, overrideFulfilmentMethod, oCustomer, currency);
                _stockLine = (SOPStandardItemLine)SetFreeTextAndStandardLineItemValues(_stockLine, oOrderQuoteLine, oCustomer);
                // The common values are applied last, so a VALUE_DESCRIPTION entry overwrites a
                // CHANGE_LINEDESCRIPTION entry on a standard line. Free-text lines apply the two
                // passes in the opposite order.
                _stockLine = (SOPStandardItemLine)SetCommonLineItemInformation(_stockLine, oOrderQuoteLine);

                // Compare the _taxRate with the _tempTaxRate to ensure that there hasnt been an exploit
                // by a "merchant" altering the tax rate value

                _rateReference = _stockLine.TaxCode.Rate;

                // With no rate supplied, the reference stays equal to the tax code's own rate and
                // the check below always passes.
                _taxRate = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_TAXRATE, oOrderQuoteLine.ChangeList);
                if (_taxRate != null)
                {
                    _rateReference = Convert.ToDecimal(_taxRate);
                }

                _tempTaxRate = _stockLine.TaxCode.Rate;
                // For example, a tax code at 20 and a supplied rate of 17.5 raise
                // AlteredTaxRateException. The comparison is exact, so 20.0 and 20 count as equal.
                if (_tempTaxRate != _rateReference)
                {
                    throw new Sage.Web.Services.Framework.Exceptions.AlteredTaxRateException("Tax rate was altered.");
                }
                Logger.Debug(string.Format("{0} complete.", _methodName));

                return _stockLine;

            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);
                // Rethrowing keeps AlteredTaxRateException and
                // NoWarehouseInfoForStockItemException recognisable to CreateOrderQuote.
                throw;
            }
        }

        /// <summary>
        /// Gets the information from the specified calling system and parses it as a free comment line.
        /// </summary>
        /// <param name="oQuote">The order quote.</param>
        /// <param name="oOrderQuoteLine">The specified order quote information.</param>
        /// <returns>SOP free text line.</returns>
        private static SOPFreeTextLine ProcessFreeTextItemLine(Sage.Accounting.SOP.SOPQuote oQuote, DataChange oOrderQuoteLine, Sage.Accounting.SalesLedger.Customer oCustomer)
        {
            // Builds a free-text line: the common values first, then the description, quantity,
            // price, discount and nominal values, then the ledger's default confirmation intent.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.ProcessLineItemFreeText";
            Logger.Debug(string.Format("{0}({1})", _methodName, oOrderQuoteLine));

            SOPFreeTextLine _freeTextLine = null;

            SOPLedger _sopLedger = null;
            SOPSetting _sopSetting = null;
            try
            {

                _freeTextLine = new SOPFreeTextLine();
                _freeTextLine.SOPOrderReturn = oQuote;
                _freeTextLine = (SOPFreeTextLine)SetCommonLineItemInformation(_freeTextLine, oOrderQuoteLine);
                // This pass runs after the common one, so a CHANGE_LINEDESCRIPTION entry
                // overwrites a VALUE_DESCRIPTION entry on a free-text line.
                _freeTextLine = (SOPFreeTextLine)SetFreeTextAndStandardLineItemValues(_freeTextLine, oOrderQuoteLine, oCustomer);

                _sopLedger = SOPLedgerFactory.Factory.Fetch();
                _sopSetting = _sopLedger.Setting;
                // The confirmation intent always comes from the SOP settings; nothing in the
                // incoming line can change it.
                _freeTextLine.ConfirmationIntentType = _sopSetting.DefaultFreeTextConfirmIntent;

                Logger.Debug(string.Format("{0} complete.", _methodName));

                return _freeTextLine;

            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);
                // The original exception is neither kept as an inner exception nor rethrown, so
                // only its message survives in this wrapper.
                throw new Exception(_errorStr);
            }
            finally
            {
                // The setting is disposed before the ledger it came from.
                if (_sopSetting != null)
                {
                    _sopSetting.Dispose();
                    _sopSetting = null;
                }
                if (_sopLedger != null)
                {
                    _sopLedger.Dispose();
                    _sopLedger = null;
                }
            }
        }

        /// <summary>
        /// Gets the information from the specified calling system and parses it as a comment line.
        /// </summary>
        /// <param name="oOrderQuoteLine">The specified order information.</param>
        /// <returns></returns>
        private static SOPCommentLine ProcessCommentLine(Sage.Accounting.SOP.SOPQuote oQuote, DataChange oOrderQuoteLine)
        {
            // A comment line carries only the common values: print sequence, description and
            // show-on-customer-documents.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.ProcessLineItemComment";
            Logger.Debug(string.Format("{0}({1})", _methodName, oOrderQuoteLine));

            SOPCommentLine _sopOrderLine = null;

            try
            {

                _sopOrderLine = new SOPCommentLine();
                _sopOrderLine.SOPOrderReturn = oQuote;

                _sopOrderLine = (SOPCommentLine)SetCommonLineItemInformation(_sopOrderLine, oOrderQuoteLine);

                Logger.Debug(string.Format("{0} complete.", _methodName));

                return _sopOrderLine;
            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);
                // Like the free-text builder, this replaces the original exception with a plain
                // one that holds only the message.
                throw new Exception(_errorStr);
            }
        }

        /// <summary>
        /// Sets the common line item information in an order line.
        /// </summary>
        /// <param name="oLine">The order line to update.</param>
        /// <param name="oOrderQuoteLine">The order quote information.</param>
        /// <returns>New SOP order line.</returns>
        private static SOPOrderReturnLine SetCommonLineItemInformation(SOPOrderReturnLine oLine, DataChange oOrderQuoteLine)
        {
            // Applies three optional values shared by every line type and returns the same line
            // object. An absent value leaves the line's current setting unchanged.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.SetCommonLineItemInformation";
            Logger.Debug(string.Format("{0}({1})", _methodName, oOrderQuoteLine));

            object namedValue = null;

            try
            {
                namedValue = Utilities.GetNamedValue(
                    SOPOrderQuoteLine.CHANGE_PRINTSEQUENCENUMBER,
                    oOrderQuoteLine.ChangeList);

                if (namedValue != null)
                {
                    // Convert.ToInt16 throws for values outside -32768 to 32767. The failure is
                    // wrapped and aborts the document.
                    oLine.PrintSequenceNumber = Convert.ToInt16(namedValue);
                }

                namedValue = Utilities.GetNamedValue(
                    SOPOrderQuoteLine.VALUE_DESCRIPTION,
                    oOrderQuoteLine.ChangeList);

                if (namedValue != null)
                {
                    oLine.ItemDescription = namedValue.ToString();
                }

                namedValue = Utilities.GetNamedValue(
                    SOPOrderQuoteLine.CHANGE_SHOWONCUSTOMERDOCS,
                    oOrderQuoteLine.ChangeList);

                if (namedValue != null)
                {
                    // Convert.ToBoolean accepts true or false, or the strings "True" and "False"
                    // in any case. A string such as "1" throws FormatException.
                    oLine.ShowOnCustomerDocs = Convert.ToBoolean(namedValue);
                }

                Logger.Debug(string.Format("{0} complete.", _methodName));

                return oLine;

            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);
                throw new Exception(_errorStr);
            }
        }

        /// <summary>
        /// Sets the free text, and the free text/standard line item values.
        /// </summary>
        /// <param name="oLine">The order line.</param>
        /// <param name="oOrderQuoteLine">The order quote information.</param>
        /// <param name="oCustomer">The customer.</param>
        /// <returns>The updated order line.</returns>
        private static SOPOrderReturnLine SetFreeTextAndStandardLineItemValues(SOPOrderReturnLine oLine, DataChange oOrderQuoteLine, Sage.Accounting.SalesLedger.Customer oCustomer)
        {
            // Sets the description on both free-text and standard lines. For free-text lines only,
            // it also sets the quantity, price and discount. On both line types it sets the
            // nominal account, department and cost centre from the customer according to the SOP
            // settings.
            const string _methodName = "Sage.Web.Services.DataObjects.OrderQuoteUtilities.SetFreeTextAndStandardLineItemValues";
            Logger.Debug(string.Format("{0}({1})", _methodName, oOrderQuoteLine));

            object namedValue = null;

            SOPLedger sopLedger = null;
            SOPSetting setting = null;

            try
            {

                // On a standard line this description is later overwritten by VALUE_DESCRIPTION if
                // one is supplied, because the common values are applied afterwards.
                namedValue = Utilities.GetNamedValue(
                    SOPOrderQuoteLine.CHANGE_LINEDESCRIPTION,
                    oOrderQuoteLine.ChangeList);

                if (namedValue != null)
                {
                    oLine.ItemDescription = namedValue.ToString();
                }

                // Set Unit price
                if (oLine.LineType == LineTypeEnum.FreeText)
                {

                    namedValue = Utilities.GetNamedValue(
                            SOPOrderQuoteLine.CHANGE_LINEQUANTITY,
                            oOrderQuoteLine.ChangeList);

                    if (namedValue != null)
                    {
                        // The three stock and price warnings are tolerated only while the quantity
                        // is assigned. If the conversion throws, the removals that follow are not
                        // reached.
                        Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException));
                        Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingBelowReorderLevelException));
                        Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException));

                        decimal lineQuantity = Convert.ToDecimal(namedValue);
                        oLine.LineQuantity = lineQuantity;

                        Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException));
                        Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingBelowReorderLevelException));
                        Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException));
                    }

                    // The override flags are set before any price, matching the order used for
                    // standard lines.
                    oLine.UnitSellPriceOverridden = true;
                    oLine.UnitSellingPriceOverriden = true;
                    oLine.UnitDiscountOverridden = true;
                    oLine.DiscountPercentSpecified = false;
                    decimal unitSellingPrice = 0M;
                    decimal discountedUnitPrice = 0M;
                    decimal discountValue = 0M;
                    namedValue = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_UNITSELLINGPRICE, oOrderQuoteLine.ChangeList);
                    if (namedValue != null)
                    {
                        unitSellingPrice = Convert.ToDecimal(namedValue);
                    }
                    // With both prices missing, both stay 0, the selling price becomes 0, and the
                    // discount step below is skipped.
                    namedValue = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_DISCOUNTEDUNITPRICE, oOrderQuoteLine.ChangeList);
                    if (namedValue != null)
                    {
                        discountedUnitPrice = Convert.ToDecimal(namedValue);
                    }
                    // For example, a selling price of 10 and a discounted price of 8 give a
                    // discount of 2, with 10 as the selling price. A selling price of 8 and a
                    // discounted price of 10 give -2, which leads to a selling price of 10 and no
                    // discount.
                    if (discountedUnitPrice != unitSellingPrice)
                    {
                        discountValue = unitSellingPrice - discountedUnitPrice;
                    }

                    Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.Ex20319Exception));
                    // A negative difference means the discounted price is the higher one; it
                    // becomes the selling price and the discount is reset to 0.
                    if (discountValue < 0M)
                    {
                        oLine.UnitSellingPrice = discountedUnitPrice;
                        discountValue = 0M;
                    }
                    else
                    {
                        oLine.UnitSellingPrice = unitSellingPrice;

                    }
                    Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.Ex20319Exception));

                    Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.Ex20320Exception));
                    // The discount is written only for a non-zero selling price. It is written
                    // twice in a row, 0.000001 and then the computed value, so the line ends up
                    // with the computed discount, for example 2.
                    if (oLine.UnitSellingPrice != 0)
                    {

                        oLine.UnitDiscountValue = 1E-06M;
                        oLine.UnitDiscountValue = discountValue;
                    }
                    Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.Ex20320Exception));
                }

                // These settings apply to both line types that reach this method.
                sopLedger = SOPLedgerFactory.Factory.Fetch();
                setting = sopLedger.Setting;

                // When RevenueNominalAcctSameAs is false, the line takes the customer's default
                // nominal account; otherwise the line's own value is left alone.
                if (!setting.RevenueNominalAcctSameAs)
                {
                    oLine.NominalAccountRef = oCustomer.DefaultNominalAccountNumber;
                }

                // The department and the cost centre are copied together from the customer's
                // defaults, or not at all.
                if (setting.UseSameCCDeptAsCustomer)
                {
                    oLine.NominalDepartment = oCustomer.DefaultNominalDepartment;
                    oLine.NominalCostCentre = oCustomer.DefaultNominalCostCentre;
                }

                Logger.Debug(string.Format("{0} complete.", _methodName));

                return oLine;

            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception in {0}: {1}", _methodName, ex.Message);
                Logger.Error(_errorStr);
                // The original exception is replaced by a plain one holding only the message.
                throw new Exception(_errorStr);
            }
            finally
            {
                if (sopLedger != null)
                {
                    sopLedger.Dispose();
                }
                if (setting != null)
                {
                    setting.Dispose();

                }
                // The customer is the caller's, and the document's: later lines and the document
                // still use it, so it is not disposed here.


            }
        }

        /// <summary>
        /// Sets the stock items specific values.
        /// </summary>
        /// <param name="oLine">The order line.</param>
        /// <param name="oOrderQuoteLine">The order quote information.</param>
        /// <returns>The updated SOP line.</returns>
        private static SOPStandardItemLine SetStandardItemLineInformation(SOPStandardItemLine oLine, DataChange oOrderQuoteLine, string _defaultWarehouse, string orderQuoteType, bool overrideFulfilmentMethod, Sage.Accounting.SalesLedger.Customer customer, Sage.Accounting.SystemManager.FinancialCurrency currency)
        {

            // Set only for a quotation line that has no warehouse of its own and no document
            // default. In that case the line is left without a WarehouseItem and no error is
            // raised.
            bool SkipWarehouseAssignment = false;

            object namedValue = null;

            object placeholder = null;
            string warehouseCode = null;
            string componentUnits = null;
            long? stockItemPrimaryKey;
            stockItemPrimaryKey = null;
            Sage.Accounting.Stock.StockItems singleComponentStockItems = null;
            Sage.Accounting.Stock.StockItem singleStockItem = null;
            Sage.Accounting.Stock.Warehouses sageWarehouses = null;
            Sage.Accounting.Stock.Warehouse sageWarehouse = null;
            Sage.Accounting.Stock.WarehouseItems warehouseItems = null;
            Sage.Accounting.Stock.WarehouseItem warehouseItem = null;

            Logger.GetLogger().Debug(string.Format("({0})", oOrderQuoteLine));
            try
            {
                // Get the stock item.
                placeholder = oOrderQuoteLine.ChangeList[SOPOrderQuoteLine.VALUE_STOCKITEMPRIMARYKEY];
                // A null stock key stops the line. The value goes through Convert.ToInt64, so both
                // 42 and "42" are accepted.
                if (placeholder == null)
                {
                    throw new Exception(string.Format("Stock item code was not specified."));
                }
                stockItemPrimaryKey = Convert.ToInt64(placeholder);
                // Get the stock item from the single component level
                singleComponentStockItems = new Sage.Accounting.Stock.StockItems();
                // The stock item is matched on its primary key through the "Item" filter, so items
                // without a stock code can still be found.
                singleComponentStockItems.Query.Filters.Clear();
                // Changed filter to bind on primary key instead of id - inventory items without a stock code would break it.
                singleComponentStockItems.Query.Filters.Add(new Sage.ObjectStore.Filter("Item", stockItemPrimaryKey));
                singleComponentStockItems.Find();

                if (singleComponentStockItems.IsEmpty)
                {
                    // The message shows the primary key value that was searched, not a stock code.
                    throw new Exception(string.Format("Stock item code {0} does not exist.", stockItemPrimaryKey));
                }
                singleStockItem = singleComponentStockItems.First;

                // Check whether this stock item is used for single batch sales and therefore can not be sold via the CRM interface
                if (singleStockItem.SaleFromSingleBatch)
                {
                    // Single-batch items are refused outright, whatever the requested quantity.
                    throw new Exception(string.Format("Stock Item {0} is used for single batch sales therefore can not be sold via CRM", singleStockItem.Code));
                }

                // Check whether the item is a serial item is trying to sell a fraction of an item - this is not allowed;
                if (singleStockItem.TraceableType == TraceableTypeEnum.SerialNumber)
                {
                    // The raw quantity is read through the indexer and tested before any unit
                    // conversion. A missing quantity skips this check and is caught later.
                    namedValue = oOrderQuoteLine.ChangeList[SOPOrderQuoteLine.CHANGE_LINEQUANTITY];
                    if (namedValue != null)
                    {
                        // how much are we selling here, does it come out as a whole unit
                        decimal valueToTest = Convert.ToDecimal(namedValue);
                        // Convert.ToInt64 rounds to the nearest integer, with ties to even. For
                        // example, 2.5 becomes 2 and differs from 2.5, so the line is refused; 3.0
                        // becomes 3 and passes.
                        if (valueToTest != Convert.ToInt64(valueToTest))
                        // nope, so stop this nonsense
                        {
                            throw new Exception(string.Format("Stock Item {0} is serial numbered therefore must be sold in whole units.\nYou have attemped to sell {1} of a whole item.", singleStockItem.Code, valueToTest));

                        }

                    }
                }



                // Set the stock item on the SOP Order Line
                oLine.Item = singleStockItem;

                // Get the unit of measure.
                componentUnits = Convert.ToString(Utilities.GetNamedValue(SOPOrderQuoteLine.VALUE_SELLINGPRICEUNIT, oOrderQuoteLine.ChangeList));
                // Convert.ToString of a missing value gives an empty string, so both a missing
                // unit and an empty one are refused here.
                if (string.IsNullOrEmpty(componentUnits))
                {
                    throw new Exception(string.Format("Unit of measure must be specified."));
                }
                Sage.Accounting.Stock.StockItemUnits stockItemUnitCollection = new Sage.Accounting.Stock.StockItemUnits();

                stockItemUnitCollection.Query.Filters.Add(new Filter("ItemDbKey", oLine.Item.PrimaryKey));
                stockItemUnitCollection.Query.Filters.Add(new Filter("UnitDbKey", componentUnits));

                // The selling unit must exist for this item; the unit key alone is not enough.
                stockItemUnitCollection.Find();

                if (stockItemUnitCollection.IsEmpty)
                {
                    throw new Exception(string.Format("No StockItemUnit with the specified ID exists."));
                }

                Sage.Accounting.Stock.StockItemUnit stockItemUnit = stockItemUnitCollection.First;
                // Pricing always uses the item's own stock unit, while selling uses the requested
                // unit. For example, with a stock unit of each (multiple 1) and a selling unit of
                // a box of 12 (multiple 12), the line gets PricingUnitMultiple 1 and
                // SellingUnitMultiple 12.
                Sage.Accounting.Stock.StockItemUnit defaultStockUnit = singleStockItem.StockUnitOfMeasure.StockItemUnit;
                Sage.Accounting.Stock.StockItemUnit pricingStockUnit = defaultStockUnit;
                oLine.PricingStockItem = singleStockItem;
                oLine.PricingUnit = pricingStockUnit;
                oLine.PricingUnitMultiple = pricingStockUnit.MultipleOfBaseUnit;
                oLine.SellingUnit = stockItemUnit;
                oLine.SellingUnitMultiple = stockItemUnit.MultipleOfBaseUnit;
                oLine.StockUnitMultiple = defaultStockUnit.MultipleOfBaseUnit;


                // Now we use the quantity, convert to stock unit from sell unit
                placeholder = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_LINEQUANTITY, oOrderQuoteLine.ChangeList);

                // The quantity is required here, even though the serial-number check above
                // tolerated its absence.
                if (placeholder == null)
                {
                    throw new Exception("No quantity specified for line.");
                }

                UOMConverterUtility uomConverter = new UOMConverterUtility();
                // The converted quantity is used for both the line and the price picker, so both
                // see the same figure.
                decimal quantity = uomConverter.GetUOMLineQuantity(singleStockItem, stockItemUnitCollection.First, Convert.ToDecimal(placeholder));

                // Setting the quantity also sets the line's SellQuantity, BuyQuantity, and StockUnitQuantity.
                Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException));
                Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingBelowReorderLevelException));
                Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException));
                // The three stock and price warnings are tolerated only for this assignment. A
                // failure here skips their removal and ends in the catch below.
                oLine.LineQuantity = quantity;
                Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException));
                Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingBelowReorderLevelException));
                Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException));

                // Need to set the value of the unit price and discount overdridden before the price is set.
                oLine.UnitSellPriceOverridden = true;
                // All four flags are set before any price or discount is assigned to the line.
                oLine.UnitSellingPriceOverriden = true;
                oLine.UnitDiscountOverridden = true;
                oLine.DiscountPercentSpecified = false;

                // Reprice the item.
                BestPricePicker pricePicker = new BestPricePicker();
                // The exchange rate is calculated for a sales transaction, using the customer
                // account's exchange-rate type and the document currency.
                CurrencyCoordinator cc = CurrencyCoordinatorFactory.Factory.CreateNew();
                cc.CurrencyTransactionType = Sage.Accounting.CurrencyTransactionTypeEnum.Sales;
                cc.UserExchangeRateType = customer.CustomerAccount.ExchangeRateType;
                cc.CurrencyFrom = currency;
                CurrencyExchangeRate rate = cc.CalculateCurrencyRates();

                // The price picker sees the same customer, quantity, unit multiples and currency
                // that are set on the line.
                pricePicker.Customer = customer;
                pricePicker.ExchangeRate = rate.ExchangeRate;
                pricePicker.StockItem = singleStockItem;
                pricePicker.Quantity = quantity;
                pricePicker.PricingUnit = pricingStockUnit;
                pricePicker.PricingUnitMultiple = pricingStockUnit.MultipleOfBaseUnit;
                pricePicker.StockUnitMultiple = defaultStockUnit.MultipleOfBaseUnit;
                pricePicker.TradingUnitMultiple = stockItemUnit.MultipleOfBaseUnit;
                pricePicker.TradingCurrency = currency;

                // Only the profile's discount is used further on; the line's unit price always
                // comes from the incoming data.
                PriceProfile profile = pricePicker.Evaluate();

                // Set the price explicitly.
                bool isDiscountedPriceSpecified = Convert.ToBoolean(Utilities.GetNamedValue(SOPOrderQuoteLine.VALUE_DONOTREPRICE, oOrderQuoteLine.ChangeList));
                // The list price is required: a missing value makes ToString throw, and the line
                // fails. Convert.ToBoolean of a missing flag gives false.
                decimal price = Convert.ToDecimal(Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_LISTPRICE, oOrderQuoteLine.ChangeList).ToString());
                // With the flag set, the discounted unit price replaces the list price and both
                // discounts are zeroed. For example, a list price of 100 and a discounted price of
                // 85 give a price of 85 with no discount. With the flag unset, the price is 100
                // and the discount comes from the price picker.
                if (isDiscountedPriceSpecified)
                {
                    price = Convert.ToDecimal(Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_DISCOUNTEDUNITPRICE, oOrderQuoteLine.ChangeList).ToString());
                    profile.Price = price;
                    profile.DiscountPercent = 0.0M;
                    profile.DiscountValue = 0.0M;
                }

                Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.Ex20319Exception));
                Sage.Accounting.Application.AllowableWarnings.Add(oLine, typeof(Sage.Accounting.Exceptions.Ex20320Exception));
                // A non-zero percentage takes precedence; otherwise the fixed discount value is
                // used, which may be 0.
                if (profile.DiscountPercent != 0.0M)
                {
                    oLine.UnitDiscountPercent = profile.DiscountPercent;
                }
                else
                {
                    oLine.UnitDiscountValue = profile.DiscountValue;
                }

                // The price is assigned after the discount, while both tolerated warnings are
                // still registered.
                oLine.UnitSellingPrice = price;
  
                Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.Ex20320Exception));
                Sage.Accounting.Application.AllowableWarnings.Delete(oLine, typeof(Sage.Accounting.Exceptions.Ex20319Exception));
                // get the warehouse.

                warehouseCode = (string)Utilities.GetNamedValue(SOPOrderQuoteLine.VALUE_ERPLOCATION, oOrderQuoteLine.ChangeList);

                // attempt to default to the default warehouse if the line does not specify one, otherwise fail and return error.
                // for a quote
                if (string.IsNullOrEmpty(warehouseCode) && orderQuoteType == ORDERQUOTE_TYPE_QUOTATION)
                {
                    //default it if we can
                    if (string.IsNullOrEmpty(_defaultWarehouse))
                    {
                        // End the assignment but skip the fetching of the warehouse as its null, no error, as its a quote
                        SkipWarehouseAssignment = true;
                    }
                    else
                    {
                        // otherwise statr using the default
                        warehouseCode = _defaultWarehouse;
                    }
                }
                // but for an order
                else if (string.IsNullOrEmpty(warehouseCode) && orderQuoteType == ORDERQUOTE_TYPE_ORDER)
                {
                    //default it if we can
                    if (string.IsNullOrEmpty(_defaultWarehouse))
                    {
                        // Reached for an order line with no warehouse of its own and no document
                        // default. Because warehouseCode is empty here, the message names no
                        // warehouse.
                        throw new ArgumentNullException(string.Format("Warehouse {0} must be specified", warehouseCode));

                    }
                    else
                    {
                        // otherwise statr using the default
                        warehouseCode = _defaultWarehouse;
                    }
                }


                // No point going through this process if we dont need the data
                if (SkipWarehouseAssignment == false)
                {

                    // A line's own warehouse is used whatever the document type; the document
                    // default is used only when the line names none.
                    sageWarehouses = new Sage.Accounting.Stock.Warehouses();
                    sageWarehouses.Query.Filters.Add(new Sage.ObjectStore.Filter("Warehouse", (DbKey)warehouseCode));
                    sageWarehouses.Find();
                    if (sageWarehouses.IsEmpty)
                    {
                        throw new Exception(string.Format("Warehouse {0} specified does not exist.", warehouseCode));
                    }
                    sageWarehouse = sageWarehouses.First;

                    // Now use both the stock item from above and the warehouse to find the correct WarehouseItem.
                    warehouseItems = new Sage.Accounting.Stock.WarehouseItems();
                    // The warehouse item is matched on both the stock item and the warehouse, and
                    // the first match is taken.
                    warehouseItems.Query.Filters.Add(new Sage.ObjectStore.Filter("Item", singleStockItem));
                    if (sageWarehouse != null)
                    {
                        warehouseItems.Query.Filters.Add(new Sage.ObjectStore.Filter("Warehouse", sageWarehouse));
                    }
                    warehouseItems.Find();

                    //We should totally only have one matching this
                    warehouseItem = warehouseItems.First;
                    if (warehouseItem != null)
                    {
                        oLine.WarehouseItem = warehouseItem;
                    }
                    else
                    {
                        // This exception type reaches CreateOrderQuote unchanged, where it has its
                        // own catch.
                        throw new Sage.Web.Services.Framework.Exceptions.NoWarehouseInfoForStockItemException(string.Format("No warehouse item information available for\nstock item {0} and warehouse {1}.", singleStockItem.Code, sageWarehouse.Name));
                    }
                }

            }
            catch (Exception ex)
            {
                string _errorStr = string.Format("Exception: {0}", ex.Message);
                Logger.GetLogger().Error(_errorStr);
                // The bare throw keeps the exception type for the callers, which also rethrow.
                throw;
            }
            finally
            {
                // Only the search collections are disposed: the line keeps the stock item and
                // warehouse item through Item, PricingStockItem and WarehouseItem.
                if (warehouseItems != null)
                {
                    warehouseItems.Dispose();
                }
                if (singleComponentStockItems != null)
                {
                    singleComponentStockItems.Dispose();
                }
            }

            Logger.GetLogger().Debug(string.Format("Complete."));

            // The same line object is returned, with its item, units, quantity, price, discount
            // and, when one was found, its warehouse item set.
            return oLine;
        }

        /// <summary>
        /// Prints the picking list for one order and returns a status message. It throws only for a
        /// null order; every other failure comes back as text, with warnings or errors logged.
        /// </summary>
        private static string RunPickingListReport(Sage.Accounting.SOP.SOPOrder oOrder)
        {
            if (oOrder == null)
            {
                throw new ArgumentNullException("oOrder");
            }
            string _errorStr = string.Empty;
            SageReport sageReport = new SageReport();
            // The report layout is loaded from this path.
            sageReport.FileName = @"SOP\Picking List.srt";
            sageReport.OutputMode = OutputModeEnum.Report;


            SOPPrintPickingListCoordinator co = new SOPPrintPickingListCoordinator();
            try
            {
                co.ClearCriteria();
                // Equal From and To numbers limit the coordinator to this one order.
                co.OrderNumberFrom = oOrder.DocumentNo;
                co.OrderNumberTo = oOrder.DocumentNo;

                // The picking list items are gathered before the checks below, which read
                // co.PickingListItems.
                co.PrintPickingLists();

                Criterion criterion = null;

                // Criteria are added only when the coordinator found items. The first carries the
                // document number as both Low and High, matching the coordinator's range.
                if (!co.PickingListItems.IsEmpty)
                {
                    criterion = null;
                    criterion = new Criterion();
                    criterion.Type = 667;
                    criterion.Low = oOrder.DocumentNo;
                    criterion.High = oOrder.DocumentNo;
                    sageReport.Criteria.Add(criterion);

                    criterion = new Criterion();
                    criterion.Type = 569;
                    sageReport.Criteria.Add(criterion);

                    criterion = new Criterion();
                    criterion.Type = 626;
                    sageReport.Criteria.Add(criterion);

                    criterion = new Criterion();
                    criterion.Type = 700;
                    sageReport.Criteria.Add(criterion);

                    criterion = new Criterion();
                    criterion.Type = 504;
                    sageReport.Criteria.Add(criterion);

                    criterion = new Criterion();
                    criterion.Type = 597;
                    sageReport.Criteria.Add(criterion);

                    criterion = new Criterion();
                    criterion.Type = 627;
                    // This last criterion is given 0 as a double for both bounds; the others
                    // before it carry no bounds.
                    criterion.Low = (Double)0;
                    criterion.High = (Double)0;
                    sageReport.Criteria.Add(criterion);
                }

                // Stays false unless some item qualifies. Once it is true, neither branch in the
                // loop changes it again.
                bool _okToSpool = false;

                foreach (SOPPrintPickingListItem _pickingListItem in co.PickingListItems)
                {
                    // When unallocated items are shown, a Standard item qualifies if it has an
                    // allocated quantity above zero and its picking list is not yet printed. Any
                    // non-Standard item qualifies whatever its state.
                    if (oOrder.SOPLedger.Setting.ShowUnallocatedOnPickingList && !_okToSpool)
                    {
                        if (_pickingListItem.LineType == LineTypeEnum.Standard)
                        {
                            if (_pickingListItem.AllocationLine.StockUnitAllocatedQuantity > 0.0M && _pickingListItem.AllocationLine.PickingListPrintStatus != DocumentPrintStatusEnum.Printed)
                            {
                                _okToSpool = true;
                            }
                        }
                        else if (_pickingListItem.LineType == LineTypeEnum.FreeText && _pickingListItem.SOPOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent != SOPConfirmationIntentEnum.ConfirmLater)
                        {
                            _okToSpool = true;
                        }
                        else
                        {
                            _okToSpool = true;
                        }
                    }
                    else if (!oOrder.SOPLedger.Setting.ShowUnallocatedOnPickingList && !_okToSpool)
                    {
                        // When unallocated items are not shown, an item qualifies if it has an
                        // allocated quantity above zero, or is a service item, and its picking
                        // list is not yet printed. For example, a line with 5 allocated and not
                        // printed qualifies.
                        if (_pickingListItem.AllocationLine.StockUnitAllocatedQuantity > 0.0M || _pickingListItem.StockItemType == StockItemTypeEnum.Service)
                        {
                            if (_pickingListItem.AllocationLine.PickingListPrintStatus != DocumentPrintStatusEnum.Printed)
                            {
                                _okToSpool = true;
                            }
                        }
                    }
                }

                if (_okToSpool)
                {
                    // The print status is updated only after the report has run, and only when at
                    // least one item qualified.
                    sageReport.Run();

                    co.UpdatePrintStatus();
                    _errorStr = OrderQuoteUtilities.ORDERQUOTE_REPORT_SPOOL_CORRECTLY;
                }
                else
                {
                    // Returned when the coordinator found items but none qualified, or when it
                    // found none.
                    _errorStr = "There are no items that require printing on the Picking List report.";
                }
            }
            catch (Sage.Accounting.Exceptions.NoMatchingOrdersFoundException nm)
            {
                // The three specific exception types are logged as warnings and the rest as
                // errors. In every case the message is returned instead of being thrown.
                _errorStr = nm.Message;
                Sage.Web.Services.Framework.Logger.Warn(_errorStr);
            }
            catch (Sage.Accounting.Exceptions.Ex20679Exception e679)
            {
                _errorStr = e679.Message;
                Sage.Web.Services.Framework.Logger.Warn(_errorStr);
            }
            catch (Sage.Accounting.Exceptions.Ex20244Exception e244)
            {
                _errorStr = e244.Message;
                Sage.Web.Services.Framework.Logger.Warn(_errorStr);
            }
            catch (Exception ex)
            {
                _errorStr = ex.Message;
                Sage.Web.Services.Framework.Logger.Error(_errorStr, ex);
            }


            // Holds the success text, the nothing-to-print text, or the message of the exception
            // that was caught.
            return _errorStr;

        }


    }
}
