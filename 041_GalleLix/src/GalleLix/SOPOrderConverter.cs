using System;
using System.Xml;

using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    /// <summary>
    /// Import Converter for Sales Order Processing Sales Orders.
    /// <para>
    /// CRM Fields Not Added To The ERP Tranaction Object
    /// </para>
    ///     accountid                   = ERP Customer Code
    ///     opportunity                 = opportunityid
    ///     pricinglistid               = ERP Price List Inclusive Code
    ///     status                      = Open,Won,Lost.  Read only in the ERP Transaction
    ///     discounttype                = PC.
    ///     discountamt                 = 0
    ///     discountpc                  = 0
    ///     settdiscdays                = ERP Payments.discountdays
    ///     statuscode                  = 1
    ///     totallineitem               = nettamt.
    ///     stateregioncode             = 
    ///     countryregioncode           =
    ///     contactpersoncontactfax     = Primary Contact Fax
    ///     contactpersonemailaddress   = Primary Contact Email
    ///     contactpersonname           = Primary Contact Name
    ///     contactpersonweb            = null
    ///     contactpersonphone          = Primary Contact Phone
    ///
    /// </summary>
    public class SOPOrderConverter : SOPOrderQuoteConverter
    {
        /// <summary>
        /// The field for line item discount.
        /// </summary>
        private const string FIELD_LINEITEMDISC = "lineitemdisc";
        /// <summary>
        /// The field for the customer po reference.
        /// </summary>
        private const string FIELD_POREF = "poref";
        /// <summary>
        /// The field for the CRM Requested Delivery Date
        /// </summary>
        private const string FIELD_DELIVERYDATE = "deliverydate";
        /// <summary>
        /// The CRM entity to export to.
        /// </summary>
        public const string CRMENTITYNAME = "orders";

        /// <summary>
        /// Gets the CRM entity to export to.
        /// </summary>
        /// <value>The name of the CRM entity.</value>
        protected override string CrmEntityName
        {
            // The order entity name is fixed, and the quote converter supplies its own entity
            // name.
            get { return CRMENTITYNAME; }
        }

        /// <summary>
        /// Gets the items element name.
        /// </summary>
        /// <value>The items element name.</value>
        protected override string ItemsElementName
        {
            // This name is used both for the items container and for each line element written by
            // the base class.
            get { return "orderitems"; }
        }

        /// <summary>
        /// Handles a created or changed ChangeLog object.
        /// </summary>
        /// <param name="erpData">The ERPData object for the changelog.</param>
        /// <param name="document">The XmlDocument instance being created.</param>
        /// <param name="element">The XmlElement we are adding the changes to.</param>
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            // As in the base class, the arguments are checked outside the try block so that null
            // arguments surface as ArgumentNullException.
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", erpData, document, element));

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
                // The base fields are written first, so the order-specific children below follow
                // the common fields and the item lines in the element.
                base.ConvertChangeLogCreated(erpData, document, element);

                // map in the order level fields
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_CUSTOMERDOCUMENTNO, FIELD_POREF, erpData.DataList);
                // The order export writes deliverydate from the promised delivery date, while the
                // import maps deliverydate to the requested delivery date.
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_PROMISEDDELIVERYDATE, FIELD_DELIVERYDATE, erpData.DataList);

                // Order Specific
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_INVOICEADDRESSPOSTALNAME, FIELD_INVOICEADDRESSPOSTALNAME, erpData.DataList);
                // These delivery contact fields are exported only for orders. The base class does
                // accept them back on import for both orders and quotes.
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_DELIVERYADDRESSPOSTALNAME, FIELD_DELIVERYADDRESSPOSTALNAME, erpData.DataList);
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_DELIVERYADDRESSCONTACT, FIELD_DELIVERYADDRESSCONTACT, erpData.DataList);
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_DELIVERYADDRESSTELEPHONENUMBER, FIELD_DELIVERYADDRESSTELEPHONENUMBER, erpData.DataList);
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_DELIVERYADDRESSFAXNUMBER, FIELD_DELIVERYADDRESSFAXNUMBER, erpData.DataList);
                CheckAndCreateChildElement(element, SOPOrderQuote.CHANGE_DELIVERYADDRESSEMAILADDRESS, FIELD_DELIVERYADDRESSEMAILADDRESS, erpData.DataList);
                
                // map in the extension fields
                AddEntriesForExtensions(element, erpData, "Order");
                
                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception ex)
            {
                // The base class has already logged and wrapped any failure it raised, so such
                // errors are logged twice and wrapped twice.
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
        protected override System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            // There is no argument check here. Null or empty names and values are rejected by the
            // base call.
            Logger.Debug(string.Format("GalleLix.SalesOrderConverter.GetTransactionRequestEntry({0}, {1})", name, value));

            try
            {
                System.Collections.DictionaryEntry? entry = null;

                // Check for an order specific field
                entry = base.GetTransactionRequestEntry(name, value);

                // Only "poref" is added at the order level. For every other name, the result from
                // the base class is returned unchanged.
                switch (name)
                {
                    case FIELD_POREF:
                        entry = new System.Collections.DictionaryEntry(SOPOrderQuote.CHANGE_CUSTOMERDOCUMENTNO, value);
                        break;
                   default:

                        break;
                }

                Logger.Debug(string.Format("GalleLix.SalesOrderConverter.GetTransactionRequestEntry complete."));

                return entry;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in GalleLix.SalesOrderConverter.GetTransactionRequestEntry: {0}", ex.Message), ex);

                // The exception is rethrown as is, so exceptions from the base call reach the
                // caller with their original type.
                throw ex;
            }
        }
    }
}
