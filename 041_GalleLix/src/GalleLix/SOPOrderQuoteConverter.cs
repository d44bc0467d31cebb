using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;

using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SystemManager;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    /// <summary>
    /// Base Converter for Sales Order and Quote. There are different instances of SOPOrderQuote for Orders and Quotes. The
    /// SOPOrder and SOPQuote will handle their specific export behaviour.
    /// </summary>
    public abstract class SOPOrderQuoteConverter : CRMConverter
    {
        /// <summary>
        /// The field for the CRM Account ID.
        /// </summary>
        private const string FIELD_ACCOUNTID = "accountid";
        /// <summary>
        /// The field for the opportunity currency id.
        /// </summary>
        private const string FIELD_CURRENCY = "currency";
        /// <summary>
        /// The field for the CRM pricinglistid.
        /// </summary>
        private const string FIELD_PRICINGLISTID = "pricinglistid";
        /// <summary>
        /// The field for the CRM reference.
        /// </summary>
        private const string FIELD_CRMREFERENCE = "reference";
        /// <summary>
        /// The field to store the ERP reference in CRM.
        /// </summary>
        private const string FIELD_ERPREFERENCE = "erpreference";
        /// <summary>
        /// The field for the CRM opened flag.
        /// </summary>
        private const string FIELD_OPENED = "opened";
        /// <summary>
        /// The field for the CRM netamt
        /// </summary>
        private const string FIELD_NETTAMT = "nettamt";
        /// <summary>
        /// The field for the CRM status
        /// </summary>
        private const string FIELD_STATUS = "status";
        /// <summary>
        /// The field for the CRM discounttype
        /// </summary>
        private const string FIELD_DISCOUNTTYPE = "discounttype";
        /// <summary>
        /// The field for the CRM discountamt
        /// </summary>
        private const string FIELD_DISCOUNTAMT = "discountamt";
        /// <summary>
        /// The field for the CRM discountpc
        /// </summary>
        private const string FIELD_DISCOUNTPC = "discountpc";
        /// <summary>
        /// The field for the CRM lineitemdisc
        /// </summary>
        private const string FIELD_LINEITEMDISC = "lineitemdisc";
        /// <summary>
        /// The field for the CRM tax
        /// </summary>
        private const string FIELD_TAX = "tax";
        /// <summary>
        /// The field for the CRM grossamt
        /// </summary>
        private const string FIELD_GROSSAMT = "grossamt";
        /// <summary>
        /// The field for the CRM salesrepr
        /// </summary>
        private const string FIELD_SALESREPR = "salesrepr";
        /// <summary>
        /// The field for the CRM settdiscperc
        /// </summary>
        private const string FIELD_SETTDISCPERC = "settdiscperc";
        /// <summary>
        /// The field for the CRM settdiscdays
        /// </summary>
        private const string FIELD_SETTDISCDAYS = "settdiscdays";
        /// <summary>
        /// The field for the Sage Order Items
        /// </summary>
        private const string FIELD_ORDERITEMS = "orderitems";
        /// <summary>
        /// The field for the Sage Quote Items
        /// </summary>
        private const string FIELD_QUOTEITEMS = "quoteitems";
        /// <summary>
        /// The field for the Sage Bill Address
        /// </summary>
        private const string FIELD_BILLADDRESS = "billaddress";
        /// <summary>
        /// The field for the Sage Ship Address
        /// </summary>
        private const string FIELD_SHIPADDRESS = "shipaddress";
        /// <summary>
        /// The field for the CRM Delivery Date.
        /// </summary>
        private const string FIELD_DELIVERYDATE = "deliverydate";
        /// <summary>
        /// The field for the CRM External Reference.
        /// </summary>
        private const string FIELD_EXTERNALREFERENCE = "externalreference";
        /// <summary>
        /// The field for the Delivery Contact.
        /// <para>
        /// The Contact of a Delivery Contact CRM Entity.
        /// </para>
        /// </summary>
        public const string FIELD_DELIVERYADDRESSCONTACT = "deliveryaddresscontact";
        /// <summary>
        /// The field for the Delivery TelephoneNumber.
        /// <para>
        /// The TelephoneNumber of a Delivery Contact CRM Entity.
        /// </para>
        /// </summary>
        public const string FIELD_DELIVERYADDRESSTELEPHONENUMBER = "deliveryaddresstelephonenumber";
        /// <summary>
        /// The field for the Delivery FaxNumber.
        /// <para>
        /// The FaxNumber of a Delivery Contact CRM Entity.
        /// </para>
        /// </summary>
        public const string FIELD_DELIVERYADDRESSFAXNUMBER = "deliveryaddressfaxnumber";
        /// <summary>
        /// The field for the Delivery EmailAddress.
        /// <para>
        /// The EmailAddress of a Delivery Contact CRM Entity.
        /// </para>
        /// </summary>
        public const string FIELD_DELIVERYADDRESSEMAILADDRESS = "deliveryaddressemailaddress";
        /// <summary>
        /// The field for the Invoice Address Postal Name.
        /// </summary>
        public const string FIELD_INVOICEADDRESSPOSTALNAME = "invoiceaddresspostalname";
        /// <summary>
        /// The field for the Delivery Address Postal Name.
        /// </summary>
        public const string FIELD_DELIVERYADDRESSPOSTALNAME = "deliveryaddresspostalname";

        /// <summary>
        /// Gets the items element name for the XML documents. Implemtnations to return either orderitems or quoteitems.
        /// <para>
        /// Implementations: 'orderitems' for SOP orders, and 'quoteitems' for SOP quotes.
        /// </para>
        /// </summary>
        /// <value>The items element name.</value>
        protected abstract string ItemsElementName { get; }

        /// <summary>
        /// Handles a created or changed ChangeLog object.
        /// </summary>
        /// <param name="erpData">The ERPData object for the changelog.</param>
        /// <param name="document">The XmlDocument instance being created.</param>
        /// <param name="element">The XmlElement we are adding the changes to.</param>
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            // Every path in this method rethrows as a plain Exception wrapping the original, so
            // callers see the original failure only through InnerException.
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", erpData, document, element));

            // The three arguments are checked before the try block, so null arguments reach the
            // caller as ArgumentNullException rather than being wrapped.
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

            try
            {
                object orderQuote = null;
                // The primary key becomes the id attribute. When it is absent, no attribute is
                // written and the child fields are still added.
                orderQuote = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.OrderQuote.CHANGE_PRIMARYKEY, erpData.DataList);

                if (orderQuote != null)
                {
                    element.SetAttribute(FIELD_ID, orderQuote.ToString());
                }

                // map the common fields

                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_CUSTOMERDBKEY, FIELD_ACCOUNTID, erpData.DataList);
                // Currency, status and discounts go through their own converters because they need
                // defaulting or enum mapping, not a straight copy.
                ConvertCurrency(element, erpData.DataList);
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_CUSTOMERPRICEBANDID, FIELD_PRICINGLISTID, erpData.DataList);
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_CRMDOCUMENTNO, FIELD_CRMREFERENCE, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_DOCUMENTNO, FIELD_ERPREFERENCE, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_DOCUMENTDATE, FIELD_OPENED, erpData.DataList);
                ConvertDocumentStatus(element, erpData.DataList);
                ConvertDiscountFields(element, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_TOTALLINEITEMDISCOUNT, FIELD_LINEITEMDISC, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_TOTALNETVALUE, FIELD_NETTAMT, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_TOTALTAXVALUE, FIELD_TAX, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_TOTALGROSSVALUE, FIELD_GROSSAMT, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_DOCUMENTCREATEDBY, FIELD_SALESREPR, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_SETTLEMENTDISCPERCENT, FIELD_SETTDISCPERC, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_SETTLEMENTDISCOUNTDAYS, FIELD_SETTDISCDAYS, erpData.DataList);
                CheckAndCreateChildElement(element, OrderQuote.CHANGE_EXTERNALREFERENCE, FIELD_EXTERNALREFERENCE, erpData.DataList);

                // Create the Bill Address
                string[] name = erpData.GetObject(SOPOrderQuote.CHANGE_BILLADDRESS) as string[];

                // The bill address lines are joined into one value, each followed by
                // Environment.NewLine. For example, {"1 High St", "Town"} becomes "1 High
                // St\r\nTown\r\n" on Windows. GetTransactionRequestEntry splits this value back
                // into lines when reading it in.
                string address = string.Empty;

                foreach (string s in name)
                {
                    address = address + s + Environment.NewLine;
                }

                // The bill address element is always written, even when the joined text is empty.
                CreateChildElement(element, FIELD_BILLADDRESS, address);

                // Create the Ship Address
                name = erpData.GetObject(SOPOrderQuote.CHANGE_SOPDOCDELADDRESS) as string[];

                // The same string is reused for the ship address, so it is reset first. Without
                // the reset, the bill address lines would be carried into the ship address.
                address = string.Empty;

                foreach (string s in name)
                {
                    address = address + s + Environment.NewLine;
                }

                CreateChildElement(element, FIELD_SHIPADDRESS, address);

                // Create the child element for Order Items
                object lines = Utilities.GetNamedValue(OrderQuote.CHANGE_LINES, erpData.DataList);

                // The lines entry is used only when it is a List of ERPData. Any other type, or a
                // missing entry, produces no items element at all.
                List<ERPData> lineData = lines as List<ERPData>;

                if (lineData != null)
                {
                    // The outer container and each line element both take their name from
                    // ItemsElementName, so orders and quotes differ only through that override.
                    XmlElement itemsElement = element.OwnerDocument.CreateElement(this.ItemsElementName);
                    element.AppendChild(itemsElement);

                    // One line converter instance is shared by every line in this document.
                    SOPOrderItemLineConverter converter = new SOPOrderItemLineConverter();

                    // for each item line we need the appropriate converter
                    foreach (ERPData item in lineData)
                    {
                        XmlElement lineElement = element.OwnerDocument.CreateElement(this.ItemsElementName);

                        itemsElement.AppendChild(lineElement);

                        converter.ConvertEntity(item, lineElement);
                    }
                }

                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception ex)
            {
                // The error is logged here before it is wrapped, so the subclass catch logs the
                // same failure a second time.
                Logger.GetLogger().Error(ex.Message, ex);

                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Gets the items name and value from a named CRM entity.
        /// </summary>
        /// <param name="name">The name as it is represented in the named entity.</param>
        /// <param name="value">The value of the field which is to be read.</param>
        /// <returns>
        /// A DictionaryEntry object containing the CRM items name and value.
        /// </returns>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            // This maps a field name from the incoming XML back onto the accounting system's
            // change key. Unknown names give a null entry rather than an error.
            Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.GetTransactionRequestEntry({0}, {1})", name, value));

            // Validate the parameters.
            if (string.IsNullOrEmpty(name))
            {
                // Both name and value must be non-empty. An empty field value therefore raises
                // ArgumentNullException instead of clearing the target field.
                throw new ArgumentNullException("name", "Cannot process a Null or Blank string");
            }

            if (string.IsNullOrEmpty(value))
            {
                throw new ArgumentNullException("value", "Cannot process a Null or Blank string");
            }

            try
            {
                DictionaryEntry? entry = null;

                string[] addressList = null;

                // The mapping here is the reverse of the export in ConvertChangeLogCreated, with
                // some additions: delivery contact fields, delivery date and the item collections
                // are accepted on import. Some exported fields are not accepted back, such as the
                // line item discount and the settlement discount fields.
                switch (name)
                {
                    case FIELD_ACCOUNTID:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_CUSTOMERDBKEY, value);
                        break;
                    case FIELD_CURRENCY:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_CURRENCY, value);
                        break;
                    case FIELD_DISCOUNTAMT:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_DOCUMENTDISCOUNTVALUE, value);
                        break;
                    case FIELD_DISCOUNTPC:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_DOCUMENTDISCOUNTPERCENT, value);
                        break;
                    case FIELD_NETTAMT:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_TOTALNETVALUE, value);
                        break;
                    case FIELD_TAX:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_TOTALTAXVALUE, value);
                        break;
                    case FIELD_GROSSAMT:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_TOTALGROSSVALUE, value);
                        break;
                    case FIELD_OPENED:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_DOCUMENTDATE, value);
                        break;
                    case FIELD_PRICINGLISTID:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_CUSTOMERPRICEBANDID, value);
                        break;
                    case FIELD_CRMREFERENCE:
                        entry = new DictionaryEntry(SOPOrderQuote.CHANGE_CRMDOCUMENTNO, value);
                        break;
                    case FIELD_ERPREFERENCE:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_DOCUMENTNO, value);
                        break;
                    case FIELD_SALESREPR:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_DOCUMENTCREATEDBY, value);
                        break;
                    case FIELD_STATUS:
                        entry = new DictionaryEntry(SOPOrderQuote.CHANGE_DOCUMENTSTATUS, value);
                        break;
                    case FIELD_ORDERITEMS:
                        // The item collections are passed through as the raw string value. No
                        // splitting or line conversion happens here.
                        entry = new DictionaryEntry(OrderQuote.CHANGE_ORDERITEMS, value);
                        break;
                    case FIELD_QUOTEITEMS:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_QUOTEITEMS, value);
                        break;
                    case FIELD_BILLADDRESS:
                        // Split is given each character of Environment.NewLine separately, not the
                        // sequence. For example, "A\r\nB\r\n" gives {"A", "", "B", "", ""}, so
                        // empty entries appear between and after lines.
                        addressList = value.Split(Environment.NewLine.ToCharArray());

                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_BILLADDRESS, addressList);
                        break;
                    case FIELD_SHIPADDRESS:
                        addressList = value.Split(Environment.NewLine.ToCharArray());

                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_SOPDOCDELADDRESS, addressList);
                        break;
                    case FIELD_DELIVERYADDRESSPOSTALNAME:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_DELIVERYADDRESSPOSTALNAME, value);
                        break;
                    case FIELD_DELIVERYADDRESSCONTACT:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_DELIVERYADDRESSCONTACT, value);
                        break;
                    case FIELD_DELIVERYADDRESSTELEPHONENUMBER:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_DELIVERYADDRESSTELEPHONENUMBER, value);
                        break;
                    case FIELD_DELIVERYADDRESSFAXNUMBER:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_DELIVERYADDRESSFAXNUMBER, value);
                        break;
                    case FIELD_DELIVERYADDRESSEMAILADDRESS:
                        entry = new DictionaryEntry(Sage.Web.Services.DataObjects.SOPOrderQuote.CHANGE_DELIVERYADDRESSEMAILADDRESS, value);
                        break;
                    // On import, deliverydate maps to the requested delivery date. The order
                    // export writes deliverydate from the promised delivery date, so the two
                    // directions use different source fields.
                    case FIELD_DELIVERYDATE:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_REQUESTEDDELIVERYDATE, value);
                        break;
                    case FIELD_EXTERNALREFERENCE:
                        entry = new DictionaryEntry(OrderQuote.CHANGE_EXTERNALREFERENCE, value);
                        break;
                    default:
                        // Unknown fields are only warned about, and null is returned so that the
                        // caller can skip them.
                        Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.GetTransactionRequestEntry({0}, {1}) not added to dictionary. It is not in the list of fields to transfer.", name, value));

                        break;
                }

                Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.GetTransactionRequestEntry complete."));

                return entry;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in GalleLix.SalesOrderQuoteConverter.GetTransactionRequestEntry: {0}", ex.Message), ex);

                // Unlike ConvertChangeLogCreated, this method rethrows the caught exception itself
                // rather than wrapping it.
                throw ex;
            }
        }

        /// <summary>
        /// Converts the currency of the order or quote.
        /// </summary>
        /// <param name="element">The XmlElement to add the child element to.</param>
        /// <param name="datalist">The datalist dictionary to retrieve the currency from.</param>
        private void ConvertCurrency(XmlElement element, Dictionary<string, object> datalist)
        {
            Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertCurrency({0}, {1})", element, datalist));

            if (element == null)
            {
                throw new ArgumentNullException("element", "Cannot process a Null XmlElement.");
            }

            if (datalist == null)
            {
                throw new ArgumentNullException("datalist", "Cannot process a Null Dictionary<string, object>.");
            }

            try
            {
                string value = string.Empty;
              
                // Get the Currency
                object objCurrency = Utilities.GetNamedValue(SOPOrderQuote.CHANGE_CURRENCY, datalist);

                // Check we have a valid value
                if (objCurrency == null)
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertCurrency: No currency was supplied for the Order."));
                  
                    return;
                }

                value = objCurrency.ToString();

                // A blank value, "?" or "£" are all written as "GBP". Any other value, such as
                // "EUR", is passed through unchanged.
                if (value.Length < 1)
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertCurrency: The value supplied for currency for the order was blank."));

                    value = "GBP";
                }
                else if (value == "?")
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertCurrency: The value supplied for currency for the order was \"{0}\".", value ));

                    value = "GBP";
                }
                else if (value == "£")
                { 
                    value = "GBP";
                }

                // Create the CRM element
                CreateChildElement(element, FIELD_CURRENCY, value);

                Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertCurrency complete."));
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in GalleLix.SalesOrderQuoteConverter.ConvertCurrency: {0}", ex.Message), ex);

                throw ex;
            }
        }
       
        /// <summary>
        /// Converts the status of the order or quote.
        /// </summary>
        /// <param name="element">The XmlElement to add the child element to.</param>
        /// <param name="datalist">The datalist dictionary to retrieve the status from.</param>
        private void ConvertDocumentStatus(XmlElement element, Dictionary<string, object> datalist)
        {
            Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDocumentStatus({0}, {1})", element, datalist));

            if (element == null)
            {
                throw new ArgumentNullException("element", "Cannot process a Null XmlElement.");
            }

            if (datalist == null)
            {
                throw new ArgumentNullException("datalist", "Cannot process a Null Dictionary<string, object>.");
            }

            try
            {
                string value = string.Empty;

                // Get the Status
                object objStatus = Utilities.GetNamedValue(SOPOrderQuote.CHANGE_DOCUMENTSTATUS , datalist);

                // Check we have a valid value
                if (objStatus == null)
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDocumentStatus: No document status was supplied for the Order."));

                    return;
                }

                // IsDefined is checked first so that Enum.Parse cannot throw. An undefined value
                // skips the status element rather than failing the whole conversion.
                if (!System.Enum.IsDefined(typeof(DocumentStatusEnum), objStatus))
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDocumentStatus: The specified DocumentStatusEnum \"{0}\" was not defined.", objStatus));

                    return;
                }

                // The parse goes through ToString, so the stored value may be either the enum
                // itself or its name.
                DocumentStatusEnum status = (DocumentStatusEnum)System.Enum.Parse(typeof(DocumentStatusEnum), objStatus.ToString());

                // Map the Document Status onto the Order Status.
                switch (status)
                {
                    case DocumentStatusEnum.Completed: { value = "Inactive"; break; }
                    case DocumentStatusEnum.InProgress: { value = "Completed"; break; }
                    case DocumentStatusEnum.Invoiced: { value = "Inactive"; break; }
                    case DocumentStatusEnum.OK: 
                        value = FIELD_ACTIVE;
                        break; 
                    case DocumentStatusEnum.OnHold: { value = "OnHold"; break; }
                    default:
                        // The warning formats value, which is still empty at this point, rather
                        // than the status that was not recognised.
                        Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDocumentStatus: The specified DocumentStatusEnum \"{0}\" was not recognised.", value));

                        value = "Inactive";

                        break;
                }

                // Create the CRM element
                CreateChildElement(element, FIELD_STATUS, value);

                Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDocumentStatus complete."));
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in GalleLix.SalesOrderQuoteConverter.ConvertDocumentStatus: {0}", ex.Message), ex);

                throw ex;
            }
        }
       
        /// <summary>
        /// Converts the discount fields of the order or quote.
        /// </summary>
        /// <param name="element">The XmlElement to add the child element to.</param>
        /// <param name="datalist">The datalist dictionary to retrieve the conditional discount fields from.</param>
        private void ConvertDiscountFields(XmlElement element, Dictionary<string, object> datalist)
        {
            Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDiscountFields({0}, {1})", element, datalist));

            if (element == null)
            {
                throw new ArgumentNullException("element", "Cannot process a Null XmlElement.");
            }

            if (datalist == null)
            {
                throw new ArgumentNullException("datalist", "Cannot process a Null Dictionary<string, object>.");
            }

            try
            {
                string value = string.Empty;

                // Get the DiscountOrSurchargeType
                object objDiscountOrSurchargeType = Utilities.GetNamedValue(SOPOrderQuote.CHANGE_DISCOUNTORSURCHARGETYPE, datalist);

                // Check we have a valid value
                if (objDiscountOrSurchargeType == null)
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDiscountFields: No discount or surcharge type was supplied for the Order."));

                    return;
                }

                // Undefined or missing types return early, which leaves discounttype, discountamt
                // and discountpc all absent from the output.
                if (!System.Enum.IsDefined(typeof(DiscountOrSurchargeTypeEnum), objDiscountOrSurchargeType))
                {
                    Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDiscountFields: The specified DiscountOrSurchargeTypeEnum \"{0}\" was not defined.", objDiscountOrSurchargeType));

                    return;
                }

                DiscountOrSurchargeTypeEnum discoutOrSurchargeType = (DiscountOrSurchargeTypeEnum)System.Enum.Parse(typeof(DiscountOrSurchargeTypeEnum), objDiscountOrSurchargeType.ToString());

                switch (discoutOrSurchargeType)
                {
                    // For a discount, the type is always written as "PC". The amount and the
                    // percent are each written only when they are present in the data list.
                    case DiscountOrSurchargeTypeEnum.Discount:
                        {
                            // Set the default to Percentage
                            CreateChildElement(element, FIELD_DISCOUNTTYPE, "PC");

                            CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_DOCUMENTDISCOUNTVALUE, FIELD_DISCOUNTAMT, datalist);
                            CheckAndCreateChildElement(element, OrderQuote.CHANGE_DOCUMENTDISCOUNTPERCENT, FIELD_DISCOUNTPC, datalist);

                            break;
                        }
                    // With no discount, the type is "PC", the amount is "0.00" and the percent is
                    // written as an empty element. This keeps all three fields present in the
                    // output.
                    case DiscountOrSurchargeTypeEnum.None:
                        {
                            // Set the default to Percentage
                            CreateChildElement(element, FIELD_DISCOUNTTYPE, "PC");
                            CreateChildElement(element, FIELD_DISCOUNTAMT, "0.00");
                            CreateChildElement(element, FIELD_DISCOUNTPC, string.Empty);
                            break;
                        }
                   // Defined types other than Discount and None, such as a surcharge, produce no
                   // discount elements at all.
                   default:
                        Logger.Warn(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDiscountFields: The specified DiscountOrSurchargeTypeEnum \"{0}\" was not recognised.", discoutOrSurchargeType));

                        break;
                }

                Logger.Debug(string.Format("GalleLix.SalesOrderQuoteConverter.ConvertDiscountFields complete."));
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in GalleLix.SalesOrderQuoteConverter.ConvertDiscountFields: {0}", ex.Message), ex);

                throw ex;
            }
        }
    }
}
