/*
 * Converts pricing data between the CRM side and the ERP side. For a created change-log entry it
 * fills an XML element with the price's id, an active flag and five child elements read from the
 * ERP data list. The check-price and pricing-details calls come in pairs. Each request method
 * flattens a CRM object into an ERPData key/value list, and the matching response method reads
 * named keys from the ERP reply back into CRM objects. The details pair shares the "LineItems"
 * key: the request stores one converted ERPData per CRM line item, and the response expects a list
 * of the same length under that key.
 */
using System;
using System.Xml;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using Sage.Accounting.PriceBook;
using LineType = Sage.Accounting.OrderProcessing.LineTypeEnum;
using StockItemPrice = Sage.Web.Services.DataObjects.StockItemPrice;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
	/// <summary>
	/// Conversion Class for all Marketing Price Articles.
	/// </summary>
	public class PricingConverter : CRMConverter
	{

        #region constants

        /// <summary>
        /// Name of the CRM entity handled by this converter
        /// </summary>
        public const string CRMENTITYNAME = "pricing";

        #endregion

        #region Properties

        /// <summary>
        /// Returns the CRMENTITYNAME constant "pricing" as the entity name this converter reports
        /// to its base class.
        /// </summary>
        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        #endregion

        /// <summary>
        /// Create a new instance of this converter object.
        /// </summary>
        public PricingConverter()
            : base()
		{
		}

        /// <summary>
        /// Convert a created stock item price into its CRM element.
        /// </summary>
        /// <param name="erpData">The ERP data of the price</param>
        /// <param name="document">The owning document</param>
        /// <param name="element">The element to fill</param>
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            // Logs the arguments before they are checked, so a null argument still produces a
            // debug line before the ArgumentNullException.
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", erpData, document, element));

            #region Validate the incoming parameters
            
            if (erpData == null)
            {
                throw new ArgumentNullException("erpData");
            }

            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            #endregion

            try
            {

                #region The required fields

                /// Price Article ID
                object value = Utilities.GetNamedValue(StockItemPrice.CHANGE_PRIMARYKEY, erpData.DataList);
                // A missing primary key does not stop the conversion; the id attribute is written
                // as an empty string.
                element.SetAttribute(FIELD_ID, (null != value)
                                    ? value.ToString()
                                    : String.Empty);

                // true.ToString() gives "True", so ToLower makes the text "true". This line writes
                // it as a child element and the next line writes the same text as an attribute.
                CreateChildElement(element, FIELD_ACTIVE, true.ToString().ToLower());

                element.SetAttribute(FIELD_ACTIVE, true.ToString().ToLower());

                // price_cid
                value = Utilities.GetNamedValue(StockItemPrice.CHANGE_CURRENCYID, erpData.DataList);
                // This child element and the four after it are always created. An absent value
                // becomes an empty element rather than being left out.
                CreateChildElement(element, "price_cid", (null != value)
                                                              ? value.ToString()
                                                              : String.Empty);
                
                // pricinglistid
                value = Utilities.GetNamedValue(StockItemPrice.CHANGE_PRICELISTID, erpData.DataList);
                CreateChildElement(element, "pricinglistid", (null != value)
                                                              ? value.ToString()
                                                              : String.Empty);

                // productid
                value = Utilities.GetNamedValue(StockItemPrice.CHANGE_PRODUCTID, erpData.DataList);
                CreateChildElement(element, "productid", (null != value)
                                                              ? value.ToString()
                                                              : String.Empty);

                // uomid
                value = Utilities.GetNamedValue(StockItemPrice.CHANGE_UOMID, erpData.DataList);
                CreateChildElement(element, "uomid", (null != value)
                                                              ? value.ToString()
                                                              : String.Empty);

                // price
                value = Utilities.GetNamedValue(StockItemPrice.CHANGE_PRICE, erpData.DataList);
                CreateChildElement(element, "price", (null != value)
                                                              ? value.ToString()
                                                              : String.Empty);
                 
                #endregion


                AddEntriesForExtensions(element, erpData, "StockItemPrice");


                Logger.GetLogger().Debug("Complete");

            }
            catch (Exception ex)
            {
                // Every failure inside the try, including one from the extension step, is logged
                // and then rethrown wrapped with the same message. The original exception is kept
                // as the inner exception.
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Determine the empty tag stings.
        /// </summary>
        /// <param name="name">The name of the child node</param>
        /// <param name="value">The value of interest</param>
        /// <returns>
        /// DictionaryEntry:
        ///     Key = Name of the child element
        ///     Value = String name of an element to send with the name regardless of the value
        /// </returns>
        /// <remarks>
        /// Verify that a value is not a type we are looking for that we should send as a tag only
        /// </remarks>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            // Returns null for every name and value, so this converter never reports any field as
            // a tag-only entry.
            return null;
        }

        #region check price and add discount percentage

        /// <summary>
        /// Convert account information from CRM to ERP format for a "check price" request
        /// </summary>
        /// <param name="pricingInformation">The CRM pricing to convert</param>
        /// <returns></returns>
        public ERPData ConvertCheckPriceRequest(Pricing pricingInformation)
        {
            // Used as the prefix of the debug lines and as the context text in the wrapped
            // exception message.
            const string logHeader = "GalleLix.PricingConverter.ConvertCheckPriceRequest";

            Logger.Debug($"{logHeader}({pricingInformation})");

            try
            {
                ERPData result = new ERPData();
                bool accountIdWasProspect = false;
                int accountId;

                // TryParse fails on null, empty or non-numeric text. In that case the id becomes
                // int.MinValue and the account is flagged as a prospect. For example, "42" gives
                // 42 and false, while "P-7" gives int.MinValue and true.
                if (!int.TryParse(pricingInformation.AccountId, out accountId))
                {
                    accountId = int.MinValue;
                    accountIdWasProspect = true;
                }

                // The integer id and the prospect flag travel together, so the receiver can tell a
                // real id from the int.MinValue placeholder.
                result.DataList["AccountId"] = accountId;
                result.DataList["IsProspectAccount"] = accountIdWasProspect;
                result.DataList["Consignee"] = pricingInformation.Consignee;
                result.DataList["Currency"] = pricingInformation.Currency;
                result.DataList["DateOpened"] = pricingInformation.DateOpened;
                result.DataList["Discount"] = pricingInformation.Discount;
                result.DataList["DoNotReprice"] = pricingInformation.DoNotReprice;
                result.DataList["ErpLocation"] = pricingInformation.ErpLocation;
                result.DataList["InnerRepricingMessage"] = pricingInformation.InnerRepricingMessage;
                result.DataList["IsQuote"] = pricingInformation.IsQuote;
                // The conversion throws for a null, empty or unrecognised line type. The catch
                // below wraps that exception, so a bad line type aborts the whole request.
                result.DataList["LineType"] = ConvertCrmLineTypeToErpLineType(pricingInformation.LineType);
                result.DataList["ListPrice"] = pricingInformation.ListPrice;
                result.DataList["OrderQuoteId"] = pricingInformation.OrderQuoteId;
                result.DataList["PriceListId"] = pricingInformation.PriceListId;
                result.DataList["PricingListId"] = pricingInformation.PricingListId;
                result.DataList["ProductFamilyId"] = pricingInformation.ProductFamilyId;
                result.DataList["ProductId"] = pricingInformation.ProductId;
                result.DataList["Quantity"] = pricingInformation.Quantity;
                result.DataList["QuotedPrice"] = pricingInformation.QuotedPrice;
                result.DataList["OrderQuoteId"] = pricingInformation.QuoteOrderId;
                result.DataList["SalesRepr"] = pricingInformation.SalesRepr;
                result.DataList["Status"] = pricingInformation.Status;
                result.DataList["SynchMessage"] = pricingInformation.SynchMessage;
                result.DataList["UomId"] = pricingInformation.UomId;

                Logger.Debug($"{logHeader} complete.");
                // The returned ERPData is new for each call and holds only the keys set above.
                return result;
            }
            catch (Exception ex)
            {
                // Wraps any failure with the method name, for example "Exception in
                // GalleLix.PricingConverter.ConvertCheckPriceRequest: ..." The original exception
                // is kept as the inner exception.
                string msg = string.Format("Exception in {0}: {1}", logHeader, ex.Message);
                Logger.Error(msg);
                throw new Exception(msg, ex);
            }
        }

        /// <summary>
        /// Convert account information from ERP to CRM format for a "check price" response
        /// </summary>
        /// <param name="pricing">Base pricing object to which results are appended</param>
        /// <param name="data">The ERP pricing to convert</param>
        /// <returns></returns>
        public Pricing ConvertCheckPriceResponse(Pricing pricing, ERPData data)
        {
            const string logHeader = "GalleLix.PricingConverter.ConvertCheckPriceResponse";
            const bool value_true = true;
            // The pricing argument is changed in place and also returned, so the caller's instance
            // holds the new values.
            Logger.Debug($"{logHeader}({pricing}, {data})");

            try
            {

                bool? repricingStatus = data.GetNullableBoolean("RepricingStatus");
                string repricingStatusString = String.Empty;
                // set repricingstatus to ok when null, to up if true, to dn when false  
                switch (repricingStatus)
                {
                    case false:
                        repricingStatusString = "dn";
                        break;
                    // The case label uses the local constant value_true, which is true.
                    case value_true:
                        repricingStatusString = "up";
                        break;
                    default:
                        repricingStatusString = "ok";
                        break;
                }



                // ListPrice is filled from the ERP's pre-discount price, and QuotedPrice and
                // QuotedPriceTotal are filled from the discounted and discounted-plus-tax figures.
                // These values overwrite whatever the incoming pricing held.
                pricing.ListPrice = data.GetDecimal("PriceBeforeDiscount");
                pricing.Tax = data.GetDecimal("Tax");
                pricing.TaxRate = data.GetDecimal("TaxRate");
                pricing.Discount = data.GetDecimal("DiscountValue");
                pricing.DiscountRate = data.GetDecimal("DiscountRate");
                pricing.DiscountSum = data.GetDecimal("DiscountSum");
                pricing.Quantity = data.GetDecimal("Quantity");
                pricing.QuotedPrice = data.GetDecimal("priceIncludingDiscount");
                pricing.QuotedPriceTotal = data.GetDecimal("totalpriceincludingdiscountandtax");
                pricing.RepricingStatus = repricingStatusString;


                // add data to the synchmessage
                string saleFromSingleBatchString = data.GetString("SaleFromSingleBatch", string.Empty);
                string serialNumberedString = data.GetString("SerialNumbered", string.Empty);
                string sellingUnitString = data.GetString("SellingUnit", string.Empty);
                string pricingUnitString = data.GetString("PricingUnit", string.Empty);
                string profitibilityString = data.GetString("Profitiability", string.Empty);
                string warehouseDataString = data.GetString("warehouseData", string.Empty);
                string alternativesDataString = data.GetString("alternativesData", string.Empty);
                string taxInclusiveDataString = data.GetString("TaxInclusiveData", string.Empty);

                // Replaces the previous SynchMessage. Only non-empty parts are joined, each
                // followed by "<BR>", in a fixed order that starts with the tax-inclusive text.
                // For example, TaxInclusiveData "A" and warehouseData "B" give "A<BR>B<BR>", and
                // all parts empty give an empty string.
                pricing.SynchMessage =
                    (taxInclusiveDataString.Length < 1 ? string.Empty : taxInclusiveDataString + "<BR>") +
                    (saleFromSingleBatchString.Length < 1 ? string.Empty : saleFromSingleBatchString + "<BR>") +
                    (serialNumberedString.Length < 1 ? string.Empty : serialNumberedString + "<BR>") +
                    (sellingUnitString.Length < 1 ? string.Empty : sellingUnitString + "<BR>") +
                    (pricingUnitString.Length < 1 ? string.Empty : pricingUnitString + "<BR>") +
                    (profitibilityString.Length < 1 ? string.Empty : profitibilityString + "<BR>") +
                    (warehouseDataString.Length < 1 ? string.Empty : warehouseDataString + "<BR>") +
                    (alternativesDataString.Length < 1 ? string.Empty : alternativesDataString + "<BR>");

                Logger.Debug($"{logHeader} complete.");
                return pricing;
            }
            catch (Exception ex)
            {
                string msg = string.Format("Exception in {0}: {1}", logHeader, ex.Message);
                Logger.Error(msg);
                throw new Exception(msg, ex);
            }
        }
        #endregion 

        #region get pricing details
        /// <summary>
        /// Convert account information from CRM to ERP format for a "request pricing details" request
        /// </summary>
        /// <param name="orderDetail">The CRM order details to convert</param>
        /// <returns></returns>
        public ERPData ConvertGetPricingDetailsRequest(OrderDetailInformation orderDetail)
        {
            const string logHeader = "GalleLix.PricingConverter.ConvertGetPricingDetailsRequest";

            Logger.Debug($"{logHeader}({orderDetail})");

            try
            {
                ERPData result = new ERPData();
                bool accountIdWasProspect = false;

                #region CommonFields

                int accountId;

                // Uses the same prospect rule as the check-price request: non-numeric text becomes
                // int.MinValue with IsProspectAccount set to true.
                if (!int.TryParse(orderDetail.AccountId, out accountId))
                {
                    accountId = int.MinValue;
                    accountIdWasProspect = true;
                }

                result.DataList["AccountId"] = accountId;
                result.DataList["IsProspectAccount"] = accountIdWasProspect;
                result.DataList["Consignee"] = orderDetail.Consignee;
                result.DataList["Currency"] = orderDetail.Currency;
                result.DataList["DoNotReprice"] = orderDetail.DoNotReprice;
                result.DataList["IsQuote"] = orderDetail.IsQuote;
                result.DataList["OrderQuoteId"] = orderDetail.OrderQuoteId;
                result.DataList["PricingListId"] = orderDetail.PricingListId;
                result.DataList["SalesRepr"] = orderDetail.SalesRepr;
                result.DataList["Status"] = orderDetail.Status;

                result.DataList["TaxRate"] = orderDetail.TaxRate;

                #endregion

                #region Specifics

                // Sends fixed starting values for the document: prices are treated as tax
                // inclusive, the adjustment type is discount, and every percentage and total is
                // zero. The response reads the totals back from the ERP reply.
                result.DataList["ArePricesTaxInclusive"] = true;
                result.DataList["DiscountOrSurchargeType"] = DiscountOrSurchargeTypeEnum.EnumDiscountOrSurchargeTypeDiscount;
                result.DataList["DocumentDiscountPercentValue"] = new decimal(0);
                result.DataList["SettlementDiscPercent"] = new decimal(0);
                result.DataList["TaxOnlyDocument"] = false;
                result.DataList["TotalBaseTaxValue"] = new decimal(0);
                result.DataList["TotalChargesValue"] = new decimal(0);
                result.DataList["TotalDiscountedNetValue"] = new decimal(0);
                result.DataList["TotalDiscountValue"] = new decimal(0);
                result.DataList["TotalGoodsValue"] = new decimal(0);
                result.DataList["TotalGrossValue"] = new decimal(0);
                result.DataList["TotalGrossValueInclSettDisc"] = new decimal(0);
                result.DataList["TotalNetValue"] = new decimal(0);

                #endregion

                #region LineItems

                // Each CRM line item is converted in order by LineItemDetailConverter. The
                // response method later depends on this order and count when it pairs its results
                // with the request.
                var converter = new LineItemDetailConverter();
                var lineItems = new List<ERPData>();
                ERPData erpLineItem = null;


                // A null LineItemDetails array makes this foreach throw, and the catch below wraps
                // that exception.
                foreach (LineItemDetail crmLineItem in orderDetail.LineItemDetails)
                {
                    erpLineItem = converter.ConvertCRMEntityToERPEntity(crmLineItem);
                    lineItems.Add(erpLineItem);
                }

                // The list is stored as a List<ERPData>, the type the response method casts this
                // key back to.
                result.DataList["LineItems"] = lineItems;

                #endregion

                Logger.Debug($"{logHeader} complete.");
                return result;
            }
            catch (Exception ex)
            {
                string msg = string.Format("Exception in {0}: {1}", logHeader, ex.Message);
                Logger.Error(msg);
                throw new Exception(msg, ex);
            }
        }

        /// <summary>
        /// Convert account information from ERP to CRM format for a "request pricing details" response
        /// </summary>
        /// <param name="orderDetails">The order details of the request</param>
        /// <param name="data">The ERP pricing to convert</param>
        /// <returns></returns>
        public PricingDetail ConvertGetPricingDetailsResponse(OrderDetailInformation orderDetails, ERPData data)
        {
            const string logHeader = "GalleLix.PricingConverter.ConvertGetPricingDetailsResponse";
            Logger.Debug($"{logHeader}({orderDetails}, {data})");

            try
            {
                // This is the number of request line items, not a sum of item quantities. The
                // response must return exactly this many lines.
                int quantity = orderDetails.LineItemDetails.Length;

                #region PricingDetail

                // The discount settings, price list and order/quote ids are echoed from the
                // request. The amounts come from the ERP totals. LineItemDisc is always zero and
                // Result is always true on success.
                var pricingDetail = new PricingDetail
                {
                    DiscountAmt = orderDetails.DiscountAmt,
                    DiscountPC = orderDetails.DiscountPC,
                    DiscountType = orderDetails.DiscountType,
                    ErrorMessage = string.Empty,
                    GrossAmt = data.GetDecimal("TotalGrossValue"),
                    LineItemDisc = new decimal(0),
                    NetAmt = data.GetDecimal("TotalNetValue"),
                    NoDiscAmt = data.GetDecimal("TotalGoodsValue"),
                    PricingListId = orderDetails.PricingListId,
                    OrderQuoteId = orderDetails.OrderQuoteId,
                    Reference = string.Empty,
                    Result = true,
                    Tax = data.GetDecimal("TotalBaseTaxValue")
                };

                #endregion

                // With zero request lines, "LineItems" is never read and PricingDetailLineItems is
                // left unset.
                if (quantity > 0) //skip LineItems parsing if request had no LineItems
                {
                    // The as-cast yields null when the stored value is not a List<ERPData>, and
                    // the next check turns that into an exception.
                    List<ERPData> lineItems = data.DataList["LineItems"] as List<ERPData>;

                    if (lineItems == null)
                    {
                        throw new Exception("LineItems element was unexpectedly null.");
                    }

                    // A one-to-one match with the request is enforced. For example, a request with
                    // 3 lines and a reply with 2 throws, and the catch wraps that exception.
                    if (lineItems.Count != quantity)
                    {
                        throw new Exception("The number of LineItems in the response was not equal to that of the request.");
                    }

                    #region parsing ERP line items

                    var converter = new PricingDetailLineItemConverter();

                    var crmLineItems = new List<PricingDetailLineItem>();
                    PricingDetailLineItem crmLineItem = null;

                    // Each ERP line is converted by PricingDetailLineItemConverter, and the
                    // results keep the reply's order.
                    foreach (ERPData lineItem in lineItems)
                    {
                        crmLineItem = converter.ConvertERPEntityToCRMEntity(lineItem);
                        crmLineItems.Add(crmLineItem);
                    }
                    #endregion

                    pricingDetail.PricingDetailLineItems = crmLineItems.ToArray();
                }

                Logger.Debug($"{logHeader} complete.");
                return pricingDetail;
            }
            catch (Exception ex)
            {
                string msg = string.Format("Exception in {0}: {1}", logHeader, ex.Message);
                Logger.Error(msg);
                throw new Exception(msg, ex);
            }
        }
        #endregion

        public LineType ConvertCrmLineTypeToErpLineType(string crmLineType)
        {
            // Null and empty text are both rejected with ArgumentNullException, before the switch
            // could call ToLowerInvariant on a null string.
            if (string.IsNullOrEmpty(crmLineType))
            {
                throw new ArgumentNullException("crmLineType");
            }

            // The comparison ignores case, so "I" and "i" both give Standard, and any other text,
            // such as "x", throws.
            switch (crmLineType.ToLowerInvariant())
            {
                case "c":
                    return LineType.EnumLineTypeComment;

                case "f":
                    return LineType.EnumLineTypeFreeText;

                case "i": 
                    return LineType.EnumLineTypeStandard;

                default:
                    throw new Exception(string.Format("Unexpected CRM Line Item type \"{0}\"", crmLineType));
            }
        }

        public string ConvertErpLineTypeToCrmLineType(LineType erpLineType)
        {
            // This is the reverse of the mapping above, but it always returns a lowercase letter,
            // so "I" converted to ERP and back comes out as "i". Any other enum value throws.
            switch (erpLineType)
            {
                case LineType.EnumLineTypeComment:
                    return "c";

                case LineType.EnumLineTypeFreeText:
                    return "f";

                case LineType.EnumLineTypeStandard:
                    return "i";

                default:
                    throw new Exception(string.Format("Unexpected ERP Line Item type \"{0}\"", erpLineType));
            }
        }
    }
}
