/*
 * Prices sales order and quote lines against the accounting ledger and adds stock, unit and profit
 * notes to each line. CheckPrice finds the customer (or the SOP prospect account), the stock item,
 * the selling unit and the currency from a keyed ERPData bag. It then calls GetBestPrice, which
 * runs the price book and the trade-line value calculation and writes its results back into the
 * same bag, and AddAdditionalData, which adds warning and information texts. The two
 * GetPricingDetails overloads walk an order's lines, send priced lines through CheckPrice and pass
 * the whole order to OrderHeaderUtilities for the header totals. The FIELD_ constants are the keys
 * every method uses to read and write the bag.
 */
using Sage.Web.Services.Framework.Data;

namespace Sage.Web.Services.DataObjects
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using Sage.Accounting.PriceBook;
    using Sage.Accounting.TaxModule;
    using Sage.ObjectStore;
    using Sage.Accounting.SOP;
    using Sage.Accounting.SalesLedger;
    using Sage.Accounting.Stock;
    using Sage.Accounting.SystemManager;
    using Sage.Accounting.OrderProcessing;
    using Sage.Accounting.Integration.CRM;
    using Sage.Web.Services.DataObjects.DataWrappers.HelperClasses;
	using Sage.Web.Services.Framework;


    /// <summary>
    /// Holds no instance state; each call fetches ledger, customer and stock objects fresh, so
    /// instances can be created per request.
    /// </summary>
    public class PriceServiceUtilities
    {
        /// <summary>
        /// Field FIELD_ISPROSPECTACCOUNT.
        /// </summary>
        public const string FIELD_ISPROSPECTACCOUNT = "IsProspectAccount";
        /// <summary>
        /// Field FIELD_CUSTOMER.
        /// </summary>
        public const string FIELD_CUSTOMER = "Customer";
        /// <summary>
        /// Field FIELD_STOCKITEM.
        /// </summary>
        public const string FIELD_STOCKITEM = "StockItem";
        /// <summary>
        /// Field FIELD_QUANTITY.
        /// </summary>
        public const string FIELD_QUANTITY = "Quantity";
        /// <summary>
        /// Field FIELD_PRICEBEFOREDISCOUNT.
        /// </summary>
        public const string FIELD_PRICEBEFOREDISCOUNT = "PriceBeforeDiscount";
        /// <summary>
        /// Field FIELD_DISCOUNTVALUE.
        /// </summary>
        public const string FIELD_DISCOUNTVALUE = "DiscountValue";
        /// <summary>
        /// Field FIELD_DISCOUNTPERCENT.
        /// </summary>
        public const string FIELD_DISCOUNTPERCENT = "DiscountPercent";
        /// <summary>
        /// Field FIELD_TAXRATE.
        /// </summary>
        public const string FIELD_TAXRATE = "TaxRate";
        /// <summary>
        /// Field FIELD_TAX.
        /// </summary>
        public const string FIELD_TAX = "Tax";
        /// <summary>
        /// Field FIELD_SYNCMESSAGE.
        /// </summary>
        public const string FIELD_SYNCMESSAGE = "SyncMessage";
        /// <summary>
        /// Field FIELD_ACCOUNTID.
        /// </summary>
        public const string FIELD_ACCOUNTID = "AccountId";
        /// <summary>
        /// Field FIELD_CONSIGNEE.
        /// </summary>
        public const string FIELD_CONSIGNEE = "Consignee";
        /// <summary>
        /// Field FIELD_CURRENCY.
        /// </summary>
        public const string FIELD_CURRENCY = "Currency";
        /// <summary>
        /// Field FIELD_DATEOPENED.
        /// </summary>
        public const string FIELD_DATEOPENED = "DateOpened";
        /// <summary>
        /// Field FIELD_DISCOUNT.
        /// </summary>
        public const string FIELD_DISCOUNT = "Discount";
        /// <summary>
        /// Field FIELD_DISCOUNTRATE.
        /// </summary>
        public const string FIELD_DISCOUNTRATE = "DiscountRate";
        /// <summary>
        /// Field FIELD_DISCOUNTSUM.
        /// </summary>
        public const string FIELD_DISCOUNTSUM = "DiscountSum";
        /// <summary>
        /// Field FIELD_DONOTREPRICE.
        /// </summary>
        public const string FIELD_DONOTREPRICE = "DoNotReprice";
        /// <summary>
        /// Field FIELD_ERPLOCATION.
        /// </summary>
        public const string FIELD_ERPLOCATION = "ErpLocation";
        /// <summary>
        /// Field FIELD_INNERREPRICINGMESSAGE.
        /// </summary>
        public const string FIELD_INNERREPRICINGMESSAGE = "InnerRepricingMessage";
        /// <summary>
        /// Field FIELD_ISQUOTE.
        /// </summary>
        public const string FIELD_ISQUOTE = "IsQuote";
        /// <summary>
        /// Field FIELD_LINETYPE.
        /// </summary>
        public const string FIELD_LINETYPE = "LineType";
        /// <summary>
        /// Field FIELD_LISTPRICE.
        /// </summary>
        public const string FIELD_LISTPRICE = "ListPrice";
        /// <summary>
        /// Field FIELD_ORDERQUOTEID.
        /// </summary>
        public const string FIELD_ORDERQUOTEID = "OrderQuoteId";
        /// <summary>
        /// Field FIELD_PRICELISTID.
        /// </summary>
        public const string FIELD_PRICELISTID = "PriceListId";
        /// <summary>
        /// Field FIELD_PRICINGLISTID.
        /// </summary>
        public const string FIELD_PRICINGLISTID = "PricingListId";
        /// <summary>
        /// Field FIELD_PRODUCTFAMILYID.
        /// </summary>
        public const string FIELD_PRODUCTFAMILYID = "ProductFamilyId";
        /// <summary>
        /// Field FIELD_PRODUCTID.
        /// </summary>
        public const string FIELD_PRODUCTID = "ProductId";
        /// <summary>
        /// Field FIELD_QUOTEDPRICE.
        /// </summary>
        public const string FIELD_QUOTEDPRICE = "QuotedPrice";
        /// <summary>
        /// Field FIELD_QUOTEDPRICETOTAL.
        /// </summary>
        public const string FIELD_QUOTEDPRICETOTAL = "QuotedPriceTotal";
        /// <summary>
        /// Field FIELD_QUOTEORDERID.
        /// </summary>
        public const string FIELD_QUOTEORDERID = "QuoteOrderId";
        /// <summary>
        /// Field FIELD_REPRICINGSTATUS.
        /// </summary>
        public const string FIELD_REPRICINGSTATUS = "RepricingStatus";
        /// <summary>
        /// Field FIELD_SALESREPR.
        /// </summary>
        public const string FIELD_SALESREPR = "SalesRepr";
        /// <summary>
        /// Field FIELD_STATUS.
        /// </summary>
        public const string FIELD_STATUS = "Status";
        /// <summary>
        /// Field FIELD_SYNCHMESSAGE.
        /// </summary>
        public const string FIELD_SYNCHMESSAGE = "SynchMessage";
        /// <summary>
        /// Field FIELD_UOMID.
        /// </summary>
        public const string FIELD_UOMID = "UomId";
        /// <summary>
        /// Field FIELD_LINEITEMS.
        /// </summary>
        public const string FIELD_LINEITEMS = "LineItems";
        /// <summary>
        /// Field FIELD_AREPRICESTAXINCLUSIVE.
        /// </summary>
        public const string FIELD_AREPRICESTAXINCLUSIVE = "ArePricesTaxInclusive";
        /// <summary>
        /// Field FIELD_PRICEINCLUDINGDISCOUNT.
        /// </summary>
        public const string FIELD_PRICEINCLUDINGDISCOUNT = "priceIncludingDiscount";
        /// <summary>
        /// Field FIELD_PRICEINCLUDINGDISCOUNTANDTAX.
        /// </summary>
        public const string FIELD_PRICEINCLUDINGDISCOUNTANDTAX = "priceIncludingDiscountAndTax";
        /// <summary>
        /// Field FIELD_TOTALPRICEINCLUDINGDISCOUNTANDTAX.
        /// </summary>
        public const string FIELD_TOTALPRICEINCLUDINGDISCOUNTANDTAX = "totalpriceincludingdiscountandtax";
        /// <summary>
        /// Field FIELD_SALEFROMSINGLEBATCH.
        /// </summary>
        public const string FIELD_SALEFROMSINGLEBATCH = "SaleFromSingleBatch";
        /// <summary>
        /// Field FIELD_SERIALNUMBERED.
        /// </summary>
        public const string FIELD_SERIALNUMBERED = "SerialNumbered";
        /// <summary>
        /// Field FIELD_WAREHOUSEDATA.
        /// </summary>
        public const string FIELD_WAREHOUSEDATA = "warehouseData";
        /// <summary>
        /// Field FIELD_ALTERNATIVESDATA.
        /// </summary>
        public const string FIELD_ALTERNATIVESDATA = "alternativesData";
        /// <summary>
        /// Field FIELD_TAXINCLUSIVEDATA.
        /// </summary>
        public const string FIELD_TAXINCLUSIVEDATA = "TaxInclusiveData";
        /// <summary>
        /// Field FIELD_SELLINGUNIT.
        /// </summary>
        public const string FIELD_SELLINGUNIT = "SellingUnit";
        /// <summary>
        /// Field FIELD_PRICINGUNIT.
        /// </summary>
        public const string FIELD_PRICINGUNIT = "PricingUnit";
        /// <summary>
        /// Field FIELD_PROFITIABILITY.
        /// </summary>
        public const string FIELD_PROFITIABILITY = "Profitiability";
        /// <summary>
        /// Field FIELD_UNITPRICE.
        /// </summary>
        public const string FIELD_UNITPRICE = "UnitPrice";


        /// <summary>
        /// Checks the price.
        /// </summary>
        /// <param name="data">The data.</param>
        public ERPData CheckPrice(ERPData data)
        {
            // Entry point for pricing one line; the bag must already hold IsProspectAccount,
            // AccountId (unless prospect), ProductId, UomId, Quantity, Currency, DoNotReprice and
            // QuotedPrice, because GetBestPrice and AddAdditionalData read them.
            Logger.GetLogger().Debug(string.Format("({0})", data));
            try
            {
                bool isProspectAccount = data.GetBoolean(FIELD_ISPROSPECTACCOUNT);

                int customerID;

                // A prospect line ignores AccountId and is priced as the single prospect quote
                // account configured in the SOP settings, so every prospect shares that account's
                // price bands and tax defaults.
                if (isProspectAccount)
                {
                    SOPLedger sOPLedger;
                    sOPLedger = SOPLedgerFactory.Factory.Fetch();
                    SOPSetting sOPSetting = sOPLedger.Setting;
                    if (!sOPSetting.AllowProspectQuotes)
                    {
                        throw new Exception("This ERP Company does not allow Prospect Quotes.");
                    }
                    // The setting's database key is converted to the int customer ID that
                    // Customers.GetCustomer expects.
                    customerID = Convert.ToInt32(sOPSetting.ProspectQuoteAccountDbKey);
                }
                else
                {
                    customerID = data.GetInt(FIELD_ACCOUNTID);
                }

                Sage.Accounting.SalesLedger.Customer customer = new Customers().GetCustomer(customerID);
                if (customer == null)
                {
                    throw new Exception(string.Format("No Customer with the specified ID exists."));
                }

                // ProductId and UomId arrive as strings and are converted here; a non-numeric
                // value makes Convert.ToInt32 throw a FormatException, which the catch below wraps
                // with the "Exception:" prefix.
                int stockItemID = Convert.ToInt32(data.GetString(FIELD_PRODUCTID));
                Sage.Accounting.Stock.StockItem stockItem = new StockItem().GetStockItem(stockItemID);
                if (stockItem == null)
                {
                    throw new Exception(string.Format("No StockItem with the specified ID exists."));
                }

                int unitID = Convert.ToInt32(data.GetString(FIELD_UOMID));
                StockItemUnits stkItemUnits = new StockItemUnits();

                // Both filters together pick the row linking this stock item to the requested
                // unit, so a unit that exists but is not set up for the item also ends in the "No
                // StockItemUnit" error.
                stkItemUnits.Query.Filters.Add(new Filter("ItemDbKey", stockItemID));
                stkItemUnits.Query.Filters.Add(new Filter("UnitDbKey", unitID));
                stkItemUnits.Find();
                StockItemUnit unit = stkItemUnits.First;
                if (unit == null)
                {
                    throw new Exception(string.Format("No StockItemUnit with the specified ID exists."));
                }

                decimal quantity = data.GetDecimal(FIELD_QUANTITY);

                string currencyISOCode = data.GetString(FIELD_CURRENCY);
                // The ISO code from the request sets the trading currency passed to GetBestPrice,
                // which uses it for the exchange rate and the price book lookup.
                CurrencyISOCode isoCode = CurrencyISOCodeFactory.Factory.Fetch(currencyISOCode);
                FinancialCurrency currency = FinancialCurrencyFactory.Factory.FetchByISOCode(isoCode);

                // GetBestPrice must run before AddAdditionalData, because the profitability note
                // reads the PriceBeforeDiscount and DiscountValue entries that GetBestPrice adds.
                data = GetBestPrice(data, stockItem, customer, unit, quantity, currency);

                AddAdditionalData(stockItem, unit, data);

                // After pricing, the Currency entry is overwritten with the customer's account
                // currency, so the caller gets back the account currency code and not necessarily
                // the one it sent.
                if (data.DataList.ContainsKey(FIELD_CURRENCY))
                {
                    data.DataList[FIELD_CURRENCY] = customer.CustomerAccount.Currency.CurrencyISOCode.Code;
                }
                else
                {
                    data.DataList.Add(FIELD_CURRENCY, customer.CustomerAccount.Currency.CurrencyISOCode.Code);
                }

                Logger.GetLogger().Debug(string.Format("Complete."));
                return data;

            }
            catch (Exception ex)
            {
                // Every failure is logged and rethrown with the original as inner exception; when
                // called through GetPricingDetails the message picks up a second "Exception:"
                // prefix from that method's own catch.
                string text = string.Format("Exception: {0}", ex.Message);
                Logger.GetLogger().Error(text);
                throw new Exception(text, ex);
            }

        }

        /// <summary>
        /// Gets the pricing details.
        /// </summary>
        /// <param name="data">The data.</param>
        public ERPData GetPricingDetails(ERPData data)
        {
            // Reprices an order held as an ERPData bag in place: the LineItems entry is replaced
            // with the processed lines and the header is then evaluated over the whole bag, which
            // is also the return value.
            Logger.GetLogger().Debug(string.Format("({0})", data));
            ERPData newData = null;
            try
            {
                // LineItems must hold a List<ERPData>; any other value becomes null through the
                // as-cast, and the foreach below then throws.
                List<ERPData> lineItemList = data.DataList[FIELD_LINEITEMS] as List<ERPData>;

                List<ERPData> newLineItemList = new List<ERPData>();


                // Standard lines are repriced through CheckPrice; notes, headings, comments and
                // any other line are passed through unchanged.
                foreach (ERPData lineItem in lineItemList)
                {
                    newData = lineItem;
                    // LineType must be stored as a boxed LineTypeEnum; a string or int code here
                    // makes the cast throw an InvalidCastException.
                    Sage.Accounting.OrderProcessing.LineTypeEnum lineType = (Sage.Accounting.OrderProcessing.LineTypeEnum)lineItem.GetObject(FIELD_LINETYPE);

                    switch (lineType)
                    {
                        case Sage.Accounting.OrderProcessing.LineTypeEnum.FreeTextNotes:
                            newData = lineItem;
                            break;
                        case Sage.Accounting.OrderProcessing.LineTypeEnum.Heading:
                            newData = lineItem;
                            break;
                        case Sage.Accounting.OrderProcessing.LineTypeEnum.Comment:
                            newData = lineItem;
                            break;
                        case Sage.Accounting.OrderProcessing.LineTypeEnum.Standard:
                            // CheckPrice returns the same bag it was given, now carrying the
                            // priced fields, so the new list holds the original line objects.
                            newData = CheckPrice(lineItem);
                            break;
                    }
                    if (newData != null)
                    {
                        newLineItemList.Add(newData);
                    }
                }
                // The header is evaluated only after the repriced list is stored, so header totals
                // come from the new line values.
                data.DataList[FIELD_LINEITEMS] = newLineItemList;

                //Evaulate Header.
                OrderHeaderUtilities orderHeaderUtil = new OrderHeaderUtilities();
                orderHeaderUtil.EvaulateOrderHeader(data);
                Logger.GetLogger().Debug(string.Format("Complete."));
                return data;
            }
            catch (Exception ex)
            {
                string text = string.Format("Exception: {0}", ex.Message);
                Logger.GetLogger().Error(text);
                throw new Exception(text, ex);
            }
        }

        /// <summary>
        /// Gets the pricing details.
        /// </summary>
        /// <param name="orderDetail">The order detail.</param>
        public PricingDetail GetPricingDetails(OrderDetail orderDetail)
        {
            // The method name is built into every log and error text so that messages from this
            // overload can be told apart.
            string name = "Sage.Web.Services.DataObjects.PriceServiceUtilities.GetPricingDetails";
            Logger.GetLogger().Debug(string.Format("{0}({1})", name, orderDetail));
            bool isProspectAccount = false;
            // Int32.MinValue marks "no numeric account" until a real key is found.
            Int32 customerID = Int32.MinValue;
            SOPLedger sOPLedger = null;
            SOPSetting sOPSetting = null;
            PricingDetail pricingDetail = null;
            try
            {
                // A non-numeric AccountId, including an empty one, is read as a prospect; with a
                // numeric ID the prospect branch is skipped entirely.
                if (!Int32.TryParse(orderDetail.AccountId, out customerID))
                {
                    customerID = Int32.MinValue;
                    isProspectAccount = true;
                }
                if (isProspectAccount)
                {
                    sOPLedger = SOPLedgerFactory.Factory.Fetch();
                    sOPSetting = sOPLedger.Setting;
                    if (!sOPSetting.AllowProspectQuotes)
                    {
                        throw new Exception("This ERP Company does not allow Prospect Quotes. To allow Prospect Quotes to be raised, enable the Prospect Account in SOP Settings.");
                    }
                    // The prospect account key is written back into orderDetail.AccountId, so the
                    // caller's object now names that real account and a later call treats it as an
                    // ordinary customer.
                    customerID = Convert.ToInt32(sOPSetting.ProspectQuoteAccountDbKey);
                    orderDetail.AccountId = customerID.ToString();
                }

                // Looking the customer up once here lets its invoice discount and order-value
                // discount terms be applied to the header further down.
                Sage.Accounting.SalesLedger.Customer customer = new Customers().GetCustomer(customerID);
                if (customer == null)
                {
                    throw new Exception(string.Format("{0}: No Customer with the specified ID exists.", name));
                }

                foreach (LineItemDetail lineItemDetail in orderDetail.LineItemDetails)
                {
                    // Only lines coded "i" are priced; "f" lines get fixed handling below and any
                    // other code is left as it came in.
                    if (lineItemDetail.LineType == "i")
                    {
                        // A fresh ERPData is built per line so CheckPrice gets exactly the keys it
                        // reads; IsProspectAccount is false at this point even for prospects,
                        // because AccountId already holds the resolved account key.
                        ERPData lineItem = new ERPData();
                        lineItem.DataList.Add(FIELD_ACCOUNTID, customerID);
                        lineItem.DataList.Add(FIELD_ISPROSPECTACCOUNT, isProspectAccount);
                        lineItem.DataList.Add(FIELD_LINETYPE, lineItemDetail.LineType);
                        lineItem.DataList.Add(FIELD_PRODUCTID, lineItemDetail.ProductId);
                        lineItem.DataList.Add(FIELD_UOMID, lineItemDetail.UomId);
                        lineItem.DataList.Add(FIELD_QUANTITY, lineItemDetail.Quantity);
                        lineItem.DataList.Add(FIELD_LISTPRICE, lineItemDetail.ListPrice);
                        lineItem.DataList.Add(FIELD_DONOTREPRICE, lineItemDetail.DoNotReprice);
                        lineItem.DataList.Add(FIELD_QUOTEDPRICE, lineItemDetail.QuotedPrice);
                        lineItem.DataList.Add(FIELD_CURRENCY, orderDetail.Currency);

                        ERPData newLineItem;

                        newLineItem = CheckPrice(lineItem);
                        // Only the discount, list price, message, status and line total are copied
                        // back; the other values CheckPrice computed, such as Tax and TaxRate,
                        // stay in newLineItem and are dropped.
                        lineItemDetail.DiscountPercent = newLineItem.GetDecimal(FIELD_DISCOUNTRATE);
                        lineItemDetail.DiscountValue = newLineItem.GetDecimal(FIELD_DISCOUNTVALUE);
                        lineItemDetail.ListPrice = newLineItem.GetDecimal(FIELD_PRICEBEFOREDISCOUNT);
                        // AddAdditionalData may return early, so some of these notes can be
                        // missing; the empty-string default keeps the concatenation below from
                        // failing on absent keys.
                        string saleFromSingleBatch = newLineItem.GetString(PriceServiceUtilities.FIELD_SALEFROMSINGLEBATCH, string.Empty);
                        string serialNumbered = newLineItem.GetString(PriceServiceUtilities.FIELD_SERIALNUMBERED, string.Empty);
                        string sellingUnit = newLineItem.GetString(PriceServiceUtilities.FIELD_SELLINGUNIT, string.Empty);
                        string pricingUnit = newLineItem.GetString(PriceServiceUtilities.FIELD_PRICINGUNIT, string.Empty);
                        string profitiability = newLineItem.GetString(PriceServiceUtilities.FIELD_PROFITIABILITY, string.Empty);
                        string warehouseData = newLineItem.GetString(PriceServiceUtilities.FIELD_WAREHOUSEDATA, string.Empty);
                        string alternativesData = newLineItem.GetString(PriceServiceUtilities.FIELD_ALTERNATIVESDATA, string.Empty);
                        // Each non-empty note is followed by an HTML line break and empty ones are
                        // skipped. Example: a single-batch warning alone gives that warning plus
                        // "<BR>"; warehouse text "W" and alternatives "A" give "W<BR>A<BR>".
                        lineItemDetail.SynchMessage = (saleFromSingleBatch.Length < 1 ? string.Empty : saleFromSingleBatch + "<BR>") +
                                (serialNumbered.Length < 1 ? string.Empty : serialNumbered + "<BR>") +
                                (sellingUnit.Length < 1 ? string.Empty : sellingUnit + "<BR>") +
                                (pricingUnit.Length < 1 ? string.Empty : pricingUnit + "<BR>") +
                                (profitiability.Length < 1 ? string.Empty : profitiability + "<BR>") +
                                (warehouseData.Length < 1 ? string.Empty : warehouseData + "<BR>") +
                                (alternativesData.Length < 1 ? string.Empty : alternativesData + "<BR>");

                        // GetBestPrice stores null under RepricingStatus, and that maps to "ok";
                        // true and false map to "up" and "dn".
                        bool? repricingStatus = newLineItem.GetNullableBoolean(PriceServiceUtilities.FIELD_REPRICINGSTATUS);
                        string repricingStatusLocal = string.Empty;
                        switch (repricingStatus)
                        {
                            case null:
                                repricingStatusLocal = "ok";
                                break;
                            case true:
                                repricingStatusLocal = "up";
                                break;
                            case false:
                                repricingStatusLocal = "dn";
                                break;
                        }

                        lineItemDetail.RepricingStatus = repricingStatusLocal;
                        // The line total from the trade-line calculation, stored by GetBestPrice
                        // under the total-price key, becomes the line's quoted price total.
                        lineItemDetail.QuotedPriceTotal = newLineItem.GetDecimal(PriceServiceUtilities.FIELD_TOTALPRICEINCLUDINGDISCOUNTANDTAX);
                    }
                    else if (lineItemDetail.LineType == "f")
                    {
                        // An "f" line is not looked up in the price book: its discounts are
                        // cleared and its list price is set to the quoted price, so the quoted
                        // value passes through unchanged.
                        lineItemDetail.DiscountPercent = 0;
                        lineItemDetail.DiscountValue = 0;
                        lineItemDetail.ListPrice = lineItemDetail.QuotedPrice;
                    }
                }
                // A zero order discount percent falls back to the customer's invoice discount
                // percent, and the header discount type is set to a percentage.
                if (orderDetail.DiscountPC == 0)
                {
                    orderDetail.DiscountPC = customer.InvoiceDiscountPercent;
                }
                orderDetail.DiscountType = "PC";

                //Evaulate Header.
                OrderHeaderUtilities orderHeaderUtil = new OrderHeaderUtilities();
                // This first header evaluation gives the undiscounted amount (NoDiscAmt) that the
                // order-value discount breaks are checked against.
                pricingDetail = orderHeaderUtil.EvaulateOrderHeader(orderDetail);

                #region Evaluate OrderValueDiscount: This can be entered in either currency.
                // The customer's document terms name an order value discount scheme; when none
                // matches, the collection is empty and the header from the first evaluation is
                // returned as it is.
                System.Int64 orderValueDiscountID = customer.CustomerDocumentTerms.OrderValueDiscountID;
                OrderValueDiscounts orderValueDiscounts = new OrderValueDiscounts();
                orderValueDiscounts.Query.Filters.Add(new Filter("OrderValueDiscount", orderValueDiscountID));
                orderValueDiscounts.Find();
                if (!orderValueDiscounts.IsEmpty)
                {
                    OrderValueDiscount orderValueDiscount = orderValueDiscounts.First;
                    decimal checkButtonValue = pricingDetail.NoDiscAmt;
                    // Break thresholds are held in the scheme's currency, so the order value is
                    // converted from the customer's currency when the two ISO codes differ; with
                    // the same code NoDiscAmt is compared directly.
                    if (customer.CustomerAccount.Currency.CurrencyISOCode.Code
                        != orderValueDiscount.Currency.CurrencyISOCode.Code)
                    {
                        CurrencyCoordinator currencyCoordinator = CurrencyCoordinatorFactory.Factory.CreateNew();
                        currencyCoordinator.CurrencyFrom = FinancialCurrencyFactory.Factory.FetchByISOCode(customer.CustomerAccount.Currency.CurrencyISOCode);
                        currencyCoordinator.CurrencyTo = FinancialCurrencyFactory.Factory.FetchByISOCode(orderValueDiscount.Currency.CurrencyISOCode);
                        currencyCoordinator.CurrencyFromValue = pricingDetail.NoDiscAmt;
                        Sage.Accounting.Common.CurrencyExchangeRate currencyExchangeRate = currencyCoordinator.CalculateCurrencyRates();
                        checkButtonValue = currencyExchangeRate.CurrencyToValue;
                    }
                    // The percent is reset first, so an order that exceeds no break ends with no
                    // discount, even if the invoice discount was applied above.
                    orderDetail.DiscountPC = 0;
                    // The loop keeps the percent of each break whose threshold is passed and stops
                    // at the first that is not. Example, with breaks 100→2%, 500→5% and 1000→8% in
                    // that order and a value of 750: 2%, then 5%, then 750 is not over 1000, so
                    // the result is 5%.
                    foreach (ValueDiscountBreak valueDiscountBreak in orderValueDiscount.ValueDiscountBreaks)
                    {
                        if (checkButtonValue > valueDiscountBreak.ValueMoreThan)
                        {
                            orderDetail.DiscountPC = valueDiscountBreak.DiscountPercentValue;
                            continue;
                        }
                        break;
                    }
                    // The header is evaluated a second time so its totals reflect the percent
                    // chosen from the breaks.
                    pricingDetail = orderHeaderUtil.EvaulateOrderHeader(orderDetail);
                }
                #endregion

                Logger.GetLogger().Debug(string.Format("{0} complete.", name));
                return pricingDetail;
            }
            catch (Exception ex)
            {
                // This overload does not throw: the error is logged and returned as Result=false
                // with the message, and a header already evaluated before the failure is kept in
                // that result.
                string text = string.Format("Exception in {0}: {1}", name, ex.Message);
                Logger.GetLogger().Error(text);
                if (pricingDetail == null)
                {
                    pricingDetail = new PricingDetail();
                }
                pricingDetail.Result = false;
                pricingDetail.ErrorMessage = ex.Message;
                return pricingDetail;
            }

        }

        /// <summary>
        /// Gets the best price.
        /// </summary>
        /// <param name="erpData">The erp data.</param>
        /// <param name="_stockItem">The _stock item.</param>
        /// <param name="_customer">The _customer.</param>
        /// <param name="_unit">The _unit.</param>
        /// <param name="quantity">The quantity.</param>
        /// <param name="currency">The currency.</param>
        private ERPData GetBestPrice(ERPData erpData, Sage.Accounting.Stock.StockItem _stockItem, Sage.Accounting.SalesLedger.Customer _customer, StockItemUnit _unit, decimal quantity, FinancialCurrency currency)
        {
            // Runs the price book for one line and writes the priced fields into erpData. It
            // throws if any of these keys, among them the Quantity it replaces, cannot be added.
            string name = "Sage.Web.Services.DataObjects.PriceServiceUtilities.GetBestPrice";
            Logger.GetLogger().Debug(string.Format("{0}({1}, {2}, {3}, {4}, {5})", name, erpData, _stockItem, _customer, _unit, quantity));
            SOPLedger sOPLedger = null;
            SOPSetting sOPSetting = null;

            try
            {
                decimal lineTotal = 0;
                decimal unitPriceIncludingTax = 0;
                decimal discountValue = 0;
                decimal discountPercent = 0;
                decimal lineTaxValue = 0;
                decimal discountSum = 0;
                decimal unitPrice = 0;
                decimal discountedUnitPrice = 0;

                // RepricingStatus is set once here and stored in the bag as null.
                bool? repricingStatus = null;

                // With DoNotReprice the caller's quoted price becomes the unit price and price
                // book discounts are not applied; otherwise the best price profile decides the
                // price and discounts.
                bool doNotReprice = erpData.GetBoolean(FIELD_DONOTREPRICE);
                decimal quotedPrice = erpData.GetDecimal(FIELD_QUOTEDPRICE);

                // Identify best price.
                Sage.Accounting.PriceBook.BestPricePicker bestPricePicker = new BestPricePicker();

                // Calculate the quantity and pricing units.
                CurrencyCoordinator tradingCurrencyCoordinator = CurrencyCoordinatorFactory.Factory.CreateNew();
                tradingCurrencyCoordinator.CurrencyTransactionType = Sage.Accounting.CurrencyTransactionTypeEnum.Quote;
                tradingCurrencyCoordinator.UserExchangeRateType = _customer.CustomerAccount.ExchangeRateType;
                tradingCurrencyCoordinator.CurrencyFrom = currency;
                Sage.Accounting.Common.CurrencyExchangeRate exchangeRate = tradingCurrencyCoordinator.CalculateCurrencyRates();
                // The requested quantity is converted through UOMConverterUtility using the
                // selling unit, so the price book and the line calculation both work on that
                // converted quantity.
                decimal quantityInStockUnits = new UOMConverterUtility().GetUOMLineQuantity(_stockItem, _unit, quantity);

                bool arePricesTaxInclusive = false;

                bestPricePicker.Customer = _customer;
                bestPricePicker.ExchangeRate = exchangeRate.ExchangeRate;
                bestPricePicker.StockItem = _stockItem;
                bestPricePicker.Quantity = quantityInStockUnits;
                // The item's stock unit is used as the pricing unit and as the stock unit, while
                // the requested unit is the trading unit; the multiples tell BestPricePicker how
                // to scale between them.
                bestPricePicker.PricingUnit = _stockItem.StockUnitOfMeasure.StockItemUnit;
                bestPricePicker.PricingUnitMultiple = _stockItem.StockUnitOfMeasure.StockItemUnit.MultipleOfBaseUnit;
                bestPricePicker.StockUnitMultiple = _stockItem.StockUnitOfMeasure.StockItemUnit.MultipleOfBaseUnit;
                bestPricePicker.TradingUnitMultiple = _unit.MultipleOfBaseUnit;
                bestPricePicker.TradingCurrency = currency;
                PriceProfile priceProfile = bestPricePicker.Evaluate();

                TaxCode taxCode = null;

                // The customer's default tax code wins when the customer is flagged to use it;
                // otherwise the stock item's own tax code applies.
                if (_customer.UseTaxCodeAsDefault)
                {
                    taxCode = bestPricePicker.Customer.DefaultTaxCode;
                }
                else
                {
                    taxCode = bestPricePicker.StockItem.TaxCode;
                }

                // The ledger and setting fetched here are disposed in the finally block whether
                // pricing succeeds or fails.
                sOPLedger = SOPLedgerFactory.Factory.Fetch();
                sOPSetting = sOPLedger.Setting;
                arePricesTaxInclusive = sOPSetting.ArePricesTaxInclusive;

                TradeLineValueCoordinator valueCoordinator = new TradeLineValueCoordinator();
                // ClearValues resets the coordinator before the inputs are set, and
                // CalculateValues must come after all of them, because the outputs read below are
                // only filled in by that call.
                valueCoordinator.ClearValues();
                valueCoordinator.TaxCode = taxCode;
                if (doNotReprice)
                {
                    valueCoordinator.UnitPrice = quotedPrice;
                    valueCoordinator.DefinedUnitDiscountPercent = 0;
                    valueCoordinator.DefinedUnitDiscountValue = 0;
                }
                else
                {
                    valueCoordinator.UnitPrice = priceProfile.Price;
                    valueCoordinator.DefinedUnitDiscountPercent = priceProfile.DiscountPercent;
                    valueCoordinator.DefinedUnitDiscountValue = priceProfile.DiscountValue;
                }
                valueCoordinator.LineQuantity = quantityInStockUnits;
                // The discount-percent flag follows the price book profile even when DoNotReprice
                // zeroes the defined discounts above.
                valueCoordinator.DiscountPercentSpecified = (priceProfile.DiscountPercent != 0);
                valueCoordinator.ArePricesTaxInclusive = sOPSetting.ArePricesTaxInclusive;
                valueCoordinator.TradingUnitMultiple = _unit.MultipleOfBaseUnit;
                valueCoordinator.PricingUnitMultiple = _stockItem.StockUnitOfMeasure.StockItemUnit.MultipleOfBaseUnit;
                valueCoordinator.CalculateValues();

                lineTaxValue = valueCoordinator.LineTaxValue;
                discountValue = valueCoordinator.UnitDiscountValue;
                discountPercent = valueCoordinator.UnitDiscountPercent;
                // The discount sum is the unit discount times the line quantity. Example: 1.50 off
                // each of 4 units gives 6.00.
                discountSum = valueCoordinator.UnitDiscountValue * valueCoordinator.LineQuantity;
                unitPrice = valueCoordinator.UnitPrice;
                discountedUnitPrice = valueCoordinator.DiscountedUnitPrice;
                // With tax-inclusive prices the discounted unit price already includes tax;
                // otherwise the line tax value is added to it to give the figure stored as price
                // including discount and tax.
                if (sOPSetting.ArePricesTaxInclusive)
                {
                    unitPriceIncludingTax = valueCoordinator.DiscountedUnitPrice;
                }
                else
                {
                    unitPriceIncludingTax = valueCoordinator.DiscountedUnitPrice + lineTaxValue;
                }
                lineTotal = valueCoordinator.LineTotal;

                // PriceBeforeDiscount always holds the price book price, even under DoNotReprice,
                // so callers see the list price next to the quoted unit price.
                erpData.DataList.Add(FIELD_PRICEBEFOREDISCOUNT, priceProfile.Price);
                erpData.DataList.Add(FIELD_PRICEINCLUDINGDISCOUNT, discountedUnitPrice);
                erpData.DataList.Add(FIELD_PRICEINCLUDINGDISCOUNTANDTAX, unitPriceIncludingTax);
                erpData.DataList.Add(FIELD_DISCOUNTVALUE, discountValue);
                erpData.DataList.Add(FIELD_DISCOUNTRATE, discountPercent);
                erpData.DataList.Add(FIELD_DISCOUNTSUM, discountSum);
                // The line total is stored under both QuotedPriceTotal and the
                // total-price-including-discount-and-tax key; GetPricingDetails(OrderDetail) reads
                // the second.
                erpData.DataList.Add(FIELD_QUOTEDPRICETOTAL, lineTotal);
                erpData.DataList.Add(FIELD_TAX, lineTaxValue);
                erpData.DataList.Add(FIELD_TAXRATE, taxCode.TaxRate);
                erpData.DataList.Add(FIELD_AREPRICESTAXINCLUSIVE, arePricesTaxInclusive);
                erpData.DataList.Add(FIELD_TOTALPRICEINCLUDINGDISCOUNTANDTAX, lineTotal);
                erpData.DataList.Add(FIELD_REPRICINGSTATUS, repricingStatus);
                erpData.DataList.Add(FIELD_UNITPRICE, unitPrice);

                // The requested quantity is replaced with the converted one, so later readers such
                // as the serial-number check in AddAdditionalData see the converted quantity.
                if (erpData.DataList.ContainsKey(FIELD_QUANTITY))
                {
                    erpData.DataList.Remove(FIELD_QUANTITY);
                }
                erpData.DataList.Add(FIELD_QUANTITY, quantityInStockUnits);

                Logger.GetLogger().Debug(string.Format("{0} complete.", name));
                return erpData;
            }
            catch (Exception ex)
            {
                string text = string.Format("Exception in {0}: {1}", name, ex.Message);
                Logger.GetLogger().Error(text);
                throw new Exception(text, ex);
            }
            finally
            {
                // Both objects are disposed only if they were fetched, so a failure before the
                // fetch does not dispose null references.
                if (sOPLedger != null)
                {
                    sOPLedger.Dispose();
                }
                if (sOPSetting != null)
                {
                    sOPSetting.Dispose();
                }
            }

        }

        /// <summary>
        /// Adds the additional data.
        /// </summary>
        /// <param name="stockItem">The stock item.</param>
        /// <param name="sellingUnit">The selling unit.</param>
        /// <param name="data">The data.</param>
        static void AddAdditionalData(Sage.Accounting.Stock.StockItem stockItem, StockItemUnit sellingUnit, ERPData data)
        {
            // Adds text notes to the bag for the caller to display; it relies on GetBestPrice
            // having already added PriceBeforeDiscount and DiscountValue, and it may stop early,
            // leaving later notes out.
            Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", stockItem, sellingUnit, data));
            if (stockItem == null)
            {
                throw new ArgumentNullException("stockItem");
            }
            if (sellingUnit == null)
            {
                throw new ArgumentNullException("sellingUnit");
            }
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }
            try
            {
                #region Check if the Don't Reprice flag causes tax basis conflicrts.

                // The tax-inclusive warning is added only when the setting is on; the ledger and
                // setting are disposed only inside that branch.
                SOPLedger sOPLedger = SOPLedgerFactory.Factory.Fetch();
                if (sOPLedger != null)
                {
                    SOPSetting sOPSetting = sOPLedger.Setting;
                    if (sOPSetting != null && sOPSetting.ArePricesTaxInclusive)
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.Append("WARNING: The tax basis for prices is set to tax inclusive. The order line and header will display gross values.");
                        data.DataList.Add(FIELD_TAXINCLUSIVEDATA, sb.ToString());
                        sOPSetting.Dispose();
                        sOPSetting = null;
                        sOPLedger.Dispose();
                        sOPLedger = null;
                    }
                }

                #endregion

                #region Do not allow single batches to be sold

                // A single-batch item gets only its warning and the method returns, so no
                // warehouse, alternatives, unit or profitability notes are added for it.
                if (stockItem.SaleFromSingleBatch)
                {
                    data.DataList.Add(FIELD_SALEFROMSINGLEBATCH, "WARNING: This product uses single batch sales therefore cannot be sold via CRM.");
                    return;
                }

                #endregion

                #region Do not allow non whole units unless you are allowed to do so.

                if (stockItem.TraceableType == TraceableTypeEnum.Serialised)
                {
                    // The quantity here is the converted one stored by GetBestPrice.
                    // Convert.ToInt64 rounds it to a whole number, so any fraction fails the
                    // comparison. Example: 3 passes, while 2.5 gives the warning and the method
                    // returns.
                    decimal quantity = data.GetDecimal(FIELD_QUANTITY);
                    if (quantity != Convert.ToInt64(quantity))
                    {
                        data.DataList.Add(FIELD_SERIALNUMBERED, string.Format("WARNING: This product is serial numbered therefore must be sold in whole units.\nYou have attemped to sell {0} of a whole item.", quantity));
                        return;
                    }
                }

                #endregion

                #region Interrogate the warehouse data

                WarehouseItems warehouseItems = new WarehouseItems();
                warehouseItems.Query.Filters.Add(new Filter("ItemDbKey", stockItem));
                warehouseItems.Find();
                System.Text.StringBuilder sb1 = new System.Text.StringBuilder();
                // Each warehouse entry ends in "; "; the Substring below trims the last two
                // characters and adds a full stop. Example: " - Main: Free Stock: 5; " becomes " -
                // Main: Free Stock: 5.". With no warehouse rows, " - " becomes " .".
                sb1.Append(" - ");
                foreach (WarehouseItem warehouseItem in warehouseItems)
                {
                    sb1.Append(string.Format("{0}: Free Stock: {1}; ", warehouseItem.Warehouse.Name, warehouseItem.Holding.FreeStockAvailable));
                }
                string str = sb1.ToString();
                data.DataList.Add(FIELD_WAREHOUSEDATA, str.Substring(0, str.Length - 2) + ".");

                #endregion

                #region Interrogate the alternative data

                AlternativeItems alternativeItems = stockItem.AlternativeItems;

                StringBuilder sb2 = new StringBuilder();
                // Preferred alternatives are labelled as such; the text is empty when the item has
                // no alternatives.
                foreach (AlternativeItem alternativeItem in alternativeItems)
                {
                    if (alternativeItem.Preferred)
                    {
                        sb2.Append(string.Format("{0} is the preferred alternative; ", alternativeItem.ItemAlternative.Code));
                    }
                    else
                    {
                        sb2.Append(string.Format("{0} an alternative; ", alternativeItem.ItemAlternative.Code));
                    }
                }
                data.DataList.Add(FIELD_ALTERNATIVESDATA, sb2.ToString());

                #endregion

                #region Interrogate the unit data

                // The selling unit is the unit the line was requested in; the second note names
                // the item's stock unit, which GetBestPrice used as the pricing unit.
                data.DataList.Add(FIELD_SELLINGUNIT, string.Format("Selling unit: {0}. ", sellingUnit.Unit.Name));
                data.DataList.Add(FIELD_PRICINGUNIT, string.Format("Trading unit and Pricing unit: {0}. ", stockItem.StockUnitOfMeasure.StockItemUnit.Unit.Name));

                #endregion

                #region Interrogate the profitability

                CRMIntegrationSetting crmIntegrationSetting = CRMIntegrationSettingFactory.Factory.Fetch();
                // Profit is worked out only when the CRM integration setting asks for it to be
                // shown.
                if (crmIntegrationSetting.DisplayProfitabilityInCRM)
                {
                    StockItemProfitPercentageCoordinator stockItemProfitPercentageCoordinator = new StockItemProfitPercentageCoordinator();
                    stockItemProfitPercentageCoordinator.ProfitBasedType = ProfitBasedTypeEnum.Cost;
                    decimal priceBeforeDiscount = data.GetDecimal(PriceServiceUtilities.FIELD_PRICEBEFOREDISCOUNT);
                    decimal discountValue = data.GetDecimal(PriceServiceUtilities.FIELD_DISCOUNTVALUE);
                    bool doNotReprice = data.GetBoolean(PriceServiceUtilities.FIELD_DONOTREPRICE);
                    decimal quotedPrice = data.GetDecimal(PriceServiceUtilities.FIELD_QUOTEDPRICE);
                    // When the line is repriced, the issue value is the list price less the unit
                    // discount. Example: 20.00 less 2.00 gives 18.00. Under DoNotReprice the
                    // caller's quoted price is used, falling back to that same difference when it
                    // is zero.
                    if (!doNotReprice)
                    {
                        quotedPrice = priceBeforeDiscount - discountValue;
                    }
                    if (quotedPrice != 0)
                    {
                        stockItemProfitPercentageCoordinator.IssueValue = quotedPrice;
                    }
                    else
                    {
                        stockItemProfitPercentageCoordinator.IssueValue = priceBeforeDiscount - discountValue;
                    }
                    // The profit percentage is based on cost (ProfitBasedType Cost), with the
                    // item's cost of sale set as the cost value and shown in the note, and the
                    // percentage rounded to two decimals.
                    stockItemProfitPercentageCoordinator.CostValue = stockItem.GetCostOfSale();
                    data.DataList.Add(PriceServiceUtilities.FIELD_PROFITIABILITY,
                        string.Format("Estimated unit cost {0}, estimated profit % {1}. ",
                        stockItem.GetCostOfSale(), Decimal.Round(stockItemProfitPercentageCoordinator.ProfitPercentage, 2)));
                }
                #endregion

                Logger.GetLogger().Debug("Complete");

            }
            catch (Exception ex)
            {
                // Errors are logged with the exception and rethrown with the same message, so
                // CheckPrice's catch adds its own prefix to it.
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }
    }
}
