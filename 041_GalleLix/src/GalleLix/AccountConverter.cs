/*
 * Converts account records between ERP data and CRM XML in both directions.
 * ConvertChangeLogCreated reads named values from the ERP record and writes each one as a child
 * element of the supplied element. It then adds phones, addresses and contacts sub-elements,
 * delegating addresses to AddressConverter and contacts to PersonConverter.
 * GetTransactionRequestEntry goes the other way, mapping one incoming CRM field name and value to
 * the ERP change key. The field-name constants are shared by both paths, so a renamed constant
 * changes the XML written and the names accepted back. The payment terms basis is shifted up by
 * one on the way out and down by one on the way in.
 */
using GalleLix;
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using System.Collections;
namespace GalleLix
{
    /// <summary>
    /// The entity name and field constants below are the XML element names used in both conversion
    /// directions; FIELD_ID and FIELD_NAME come from CRMConverter.
    /// </summary>
    public class AccountConverter : CRMConverter
    {
        public const string CRMENTITYNAME = "account";
        private const string NODE_LOCAL_NAME = "state";
        /// <summary>
        /// Written as the state attribute on every phone element built in ConvertChangeLogCreated.
        /// </summary>
        private const string NODE_CREATED = "Created";
        private const string NODE_DELETED = "Deleted";

        /// <summary>
        /// Same text as FIELD_PHONE_TYPE; one is the account's type element and the other is the
        /// phone's, at different levels of the XML.
        /// </summary>
        private const string FIELD_TYPE = "type";
        private const string FIELD_CREDITLIMIT = "creditlimit";
        private const string FIELD_PEOPLE = "people";
        private const string FIELD_CURRENCYID = "currencyid";
        private const string FIELD_DISCOUNTGROUPID = "discountgroupid";
        private const string FIELD_VALUEDISCOUNTGROUPID = "valuediscountgroupid";
        private const string FIELD_INVOICEDISCOUNTPERC = "invoicediscountperc";
        private const string FIELD_LINEDISCOUNTPERC = "linediscountperc";
        private const string FIELD_ADDRESS = "address";
        private const string FIELD_ADDRESSES = "addresses";
        private const string FIELD_PHONE = "phone";
        private const string FIELD_PHONES = "phones";
        /// <summary>
        /// The public phone constants are used both as element names on each phone and as the keys
        /// looked up in each phone's own DataList.
        /// </summary>
        public const string FIELD_PHONE_TYPE = "type";
        public const string FIELD_PHONE_CONTRYCODE = "countrycode";
        public const string FIELD_PHONE_AREACODE = "areacode";
        public const string FIELD_PHONE_NUMBER = "number";
        public const string FIELD_PHONE_SEGMENTID = "segmentid";
        private const string FIELD_ATTRIBUTE_STATE = "state";
        private const string FIELD_ONHOLD = "onhold";
        private const string FIELD_PAYMENTTERMS = "payterms";
        private const string FIELD_TERMSAGREED = "termsagreed";
        private const string FIELD_BALANCE = "balance";
        private const string FIELD_TAXRATE = "taxrateid";
        private const string FIELD_ACCOUNTINGTYPE = "accountingtype";
        private const string FIELD_EARLYSETTLEMENTDISCOUNT = "earlysettlementdiscperc";
        private const string FIELD_REFERENCE = "reference";
        private const string FIELD_PAYMENTTERMSBASISID = "paytermsbasisid";
        private const string FIELD_COUNTRYCODEID = "countrycodeid";
        private const string FIELD_TAXREGNUMBER = "taxregnumber";
        private const string FIELD_ORDERPRIORITY = "orderpriority";
        private const string FIELD_SHORTNAME = "shortname";
        private const string FIELD_EARLYSETTLEMENTDAYS = "earlysettdays";
        private const string FIELD_PRICINGLISTID = "erppricinglistid";
        private const string FIELD_WEBSITE = "website";
        /// <summary>
        /// Written by ConvertChangeLogCreated, but it has no case of its own in
        /// GetTransactionRequestEntry, so an incoming value under this name goes to the extension
        /// lookup in the default branch.
        /// </summary>
        public const string FIELD_AVAILABLECREDIT = "availablecredit";

        /// <summary>
        /// Returns "account" as the CRM entity name for this converter.
        /// </summary>
        protected override string  CrmEntityName
        {
            get {return CRMENTITYNAME;}
        }
        
        public AccountConverter()
        {
        }

        /// <summary>
        /// Fills element with the account's fields and sub-lists. document is used to create the
        /// phone, address and contact elements, so it should be the document that owns element.
        /// Null arguments throw ArgumentNullException before the try block, so they are not
        /// wrapped.
        /// </summary>
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", erpData, document, element));

            if (erpData == null)
                throw new ArgumentNullException("erpData");
            if (document == null)
                throw new ArgumentNullException("document");
            if (element == null)
                throw new ArgumentNullException("element");

            // Any failure inside is logged and rethrown as a plain Exception with the same message
            // and the original as inner exception.
            try
            {
                // The primary key is read with GetObject and also used later to build phone ids.
                // If it comes back null, ToString throws and the catch block rethrows the error.
                object accountId = erpData.GetObject(Sage.Web.Services.DataObjects.Traders.CHANGE_PRIMARYKEY);
                element.SetAttribute(FIELD_ID, accountId.ToString());

                // Values from GetNamedValue are passed to CreateChildElement as raw objects, so
                // how null or non-string values are written is decided by the inherited
                // CreateChildElement.
                object descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTNAME, erpData.DataList);
                CreateChildElement(element, FIELD_NAME, descriptionObject);

                // Account type is read with GetString rather than GetNamedValue, unlike the fields
                // around it.
                string accountType = erpData.GetString(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTTYPE);
                CreateChildElement(element, FIELD_TYPE, accountType);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_CREDITLIMIT, erpData.DataList);
                CreateChildElement(element, FIELD_CREDITLIMIT, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_CURRENCY, erpData.DataList);
                CreateChildElement(element, FIELD_CURRENCYID, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTBALANCE, erpData.DataList);
                CreateChildElement(element, FIELD_BALANCE, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_ONHOLD, erpData.DataList);
                CreateChildElement(element, FIELD_ONHOLD, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_TERMSAGREED, erpData.DataList);
                // Lowercased before writing, so a Boolean True becomes "true". Unlike the other
                // fields, a null value here throws on ToString.
                CreateChildElement(element, FIELD_TERMSAGREED, descriptionObject.ToString().ToLower());

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_TAXRATE, erpData.DataList);
                CreateChildElement(element, FIELD_TAXRATE, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_TAXREGISTRATIONNUMBER, erpData.DataList);
                CreateChildElement(element, FIELD_TAXREGNUMBER, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_PAYMENTTERMS, erpData.DataList);
                CreateChildElement(element, FIELD_PAYMENTTERMS, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_PAYMENTTERMSBASIS, erpData.DataList);
                // The ERP value is sent to CRM one higher: 0 becomes "1" and 2 becomes "3".
                // GetTransactionRequestEntry subtracts one again. Convert.ToInt32 turns null into
                // 0, so a missing value is written as "1".
                int i = 0;
                try
                {
                    i = System.Convert.ToInt32(descriptionObject);
                    i++;
                    descriptionObject = i.ToString();
                }
                catch (Exception exc)
                {
                    Logger.Error("Error converting object value of enumerated PaymantTermsBasis", exc);
                    throw new Exception("Error converting object value of enumerated PaymantTermsBasis", exc);
                }
                CreateChildElement(element, FIELD_PAYMENTTERMSBASISID, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTINGTYPE, erpData.DataList);
                CreateChildElement(element, FIELD_ACCOUNTINGTYPE, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_EARLYSETTLEMENTDISCOUNT, erpData.DataList);
                CreateChildElement(element, FIELD_EARLYSETTLEMENTDISCOUNT, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_SETTLEMENTDAYS, erpData.DataList);
                CreateChildElement(element, FIELD_EARLYSETTLEMENTDAYS, descriptionObject);

                // These four discount fields use literal keys instead of Traders constants. The
                // same literals appear in GetTransactionRequestEntry, so both places must change
                // together.
                descriptionObject = Utilities.GetNamedValue("DiscountGroup", erpData.DataList);
                CreateChildElement(element, FIELD_DISCOUNTGROUPID, descriptionObject);

                descriptionObject = Utilities.GetNamedValue("ValueDiscountGroup", erpData.DataList);
                CreateChildElement(element, FIELD_VALUEDISCOUNTGROUPID, descriptionObject);

                descriptionObject = Utilities.GetNamedValue("InvoiceDiscount", erpData.DataList);
                CreateChildElement(element, FIELD_INVOICEDISCOUNTPERC, descriptionObject);

                descriptionObject = Utilities.GetNamedValue("LineDiscount", erpData.DataList);
                CreateChildElement(element, FIELD_LINEDISCOUNTPERC, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTREFERENCE, erpData.DataList);
                CreateChildElement(element, FIELD_REFERENCE, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_COUNTRYCODE, erpData.DataList);
                CreateChildElement(element, FIELD_COUNTRYCODEID, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_ORDERPRIORITY, erpData.DataList);
                CreateChildElement(element, FIELD_ORDERPRIORITY, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_SHORTNAME, erpData.DataList);
                CreateChildElement(element, FIELD_SHORTNAME, descriptionObject);

                descriptionObject = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Traders.CHANGE_WEBSITE, erpData.DataList);
                CreateChildElement(element, FIELD_WEBSITE, descriptionObject);

                descriptionObject = Utilities.GetNamedValue("AvailableCredit", erpData.DataList);
                CreateChildElement(element, FIELD_AVAILABLECREDIT, descriptionObject);

                // Read with GetObject and converted with ToString, so a null pricing list id
                // throws and is reported by the outer catch.
                object pricingListId = erpData.GetObject(Sage.Web.Services.DataObjects.Traders.CHANGE_PRICINGLISTID);
                CreateChildElement(element, AccountConverter.FIELD_PRICINGLISTID, pricingListId.ToString());

                // "Account" is the same entity name that GetTransactionRequestEntry passes to
                // GetFieldExtension, which keeps extension fields consistent in both directions.
                AddEntriesForExtensions(element, erpData, "Account");

                #region Phones
                // The phones entry must be a List<ERPData>. The loop has no null check, so a
                // missing or differently typed value ends in the catch block instead of yielding
                // an empty list.
                List<ERPData> phonesData = erpData.DataList[FIELD_PHONES] as List<ERPData>;
                XmlElement phonesElement = document.CreateElement(FIELD_PHONES);

                foreach (ERPData phoneData in phonesData)
                {
                    XmlElement phoneElement = document.CreateElement(FIELD_PHONE);

                    // Every phone produced by this path is marked Created, whatever its state in
                    // the ERP.
                    phoneElement.SetAttribute(FIELD_ATTRIBUTE_STATE, NODE_CREATED);

                    descriptionObject = Utilities.GetNamedValue(FIELD_PHONE_TYPE, phoneData.DataList);
                    // The phone id is the account id and the phone type joined by a hyphen:
                    // account 42 with type 1 gives "42-1". Two phones of the same type on one
                    // account therefore get the same id.
                    phoneElement.SetAttribute(FIELD_ID, String.Format("{0}-{1}", accountId.ToString(), descriptionObject));

                    // The type is written before descriptionObject is reused for the remaining
                    // phone fields.
                    CreateChildElement(phoneElement, FIELD_PHONE_TYPE, descriptionObject);
                    descriptionObject = Utilities.GetNamedValue(FIELD_PHONE_CONTRYCODE, phoneData.DataList);
                    CreateChildElement(phoneElement, FIELD_PHONE_CONTRYCODE, descriptionObject);
                    descriptionObject = Utilities.GetNamedValue(FIELD_PHONE_AREACODE, phoneData.DataList);
                    CreateChildElement(phoneElement, FIELD_PHONE_AREACODE, descriptionObject);
                    descriptionObject = Utilities.GetNamedValue(FIELD_PHONE_NUMBER, phoneData.DataList);
                    CreateChildElement(phoneElement, FIELD_PHONE_NUMBER, descriptionObject);
                    descriptionObject = Utilities.GetNamedValue(FIELD_PHONE_SEGMENTID, phoneData.DataList);
                    CreateChildElement(phoneElement, FIELD_PHONE_SEGMENTID, descriptionObject);

                    AddEntriesForExtensions(phoneElement, phoneData, "Phone");

                    phonesElement.AppendChild(phoneElement);
                }
                // The phones element is appended even when the list is empty.
                element.AppendChild(phonesElement);
                #endregion Phones
                #region Addresses

                {
                    // Unlike phones, a null or empty address list is tolerated and produces an
                    // empty addresses element, which is still appended.
                    List<ERPData> addressesData = erpData.DataList[FIELD_ADDRESSES] as List<ERPData>;
                    XmlElement addressesElement = document.CreateElement(FIELD_ADDRESSES);
                    {
                        // One AddressConverter is reused for every address; ConvertAddress fills
                        // the pre-created element in place.
                        AddressConverter addressConverter = new AddressConverter();
                        if (addressesData != null && addressesData.Count > 0) //We have addresses fields populated
                        {
                            foreach (ERPData addressData in addressesData)
                            {
                                XmlElement addressElement = document.CreateElement(FIELD_ADDRESS);
                                addressConverter.ConvertAddress(addressData, addressElement);
                                addressesElement.AppendChild(addressElement);
                            }

                        }
                        element.AppendChild(addressesElement);
                    }
                }
                #endregion Addresses

                #region Contacts
                {
                    // Contacts are expected as an ArrayList rather than a List<ERPData>. When the
                    // value is missing or of another type, no people element is written at all,
                    // whereas phones and addresses always are.
                    object contacts = Utilities.GetNamedValue("Contact", erpData.DataList);
                    ArrayList contactsList = contacts as ArrayList;
                    if (contactsList != null)
                    {
                        XmlElement contactsElement = document.CreateElement(FIELD_PEOPLE);
                        element.AppendChild(contactsElement);
                        PersonConverter contactConverter = new PersonConverter();
                        // foreach casts each item to ERPData, so an item of another type throws
                        // InvalidCastException and ends in the catch block.
                        foreach (ERPData personData in contactsList)
                        {
                            // ConvertPerson creates the contact element from document itself; it
                            // is appended here under people.
                            XmlElement contactElement = contactConverter.ConvertPerson(personData, document);
                            contactsElement.AppendChild(contactElement);
                        }
                    }
                }
            #endregion Contacts
            // Logged only when every step above succeeded.
            Logger.GetLogger().Debug("Complete");
            }
            catch (Exception exc)
            {
                Logger.GetLogger().Error(exc.Message, exc);
                throw new Exception(exc.Message, exc);
            }
        }

        /// <summary>
        /// Maps one CRM field name and value to an ERP change key, passing the value through
        /// unchanged except for the payment terms basis. A null result means the name is neither a
        /// known account field nor a registered "Account" extension.
        /// </summary>
        protected override  System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            Sage.Web.Services.Framework.Logger.Debug("GalleLixs.AccountConverter.GetTransactionRequestEntry");

            System.Collections.DictionaryEntry? returnValue = null;

            // Each case mirrors a field written by ConvertChangeLogCreated; adding a field to one
            // method without the other makes it one-way.
            switch (name)
            {
                case FIELD_NAME:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTNAME, value);
                    break;
                case FIELD_TYPE:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTTYPE, value);
                    break;
                case FIELD_BALANCE:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTBALANCE, value);
                    break;
                case FIELD_CREDITLIMIT:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_CREDITLIMIT, value);
                    break;
                case FIELD_ONHOLD:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ONHOLD, value);
                    break;
                case FIELD_TERMSAGREED:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_TERMSAGREED, value);
                    break;
                case FIELD_CURRENCYID:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_CURRENCY, value);
                    break;
                case FIELD_TAXRATE:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_TAXRATE, value);
                    break;
                case FIELD_PAYMENTTERMS:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_PAYMENTTERMS, value);
                    break;
                case FIELD_ACCOUNTINGTYPE:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTINGTYPE, value);
                    break;
                case FIELD_EARLYSETTLEMENTDISCOUNT:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_EARLYSETTLEMENTDISCOUNT, value);
                    break;
                case FIELD_REFERENCE:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ACCOUNTREFERENCE, value);
                    break;
                case FIELD_WEBSITE:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_WEBSITE, value);
                    break;

                case FIELD_PAYMENTTERMSBASISID:
                    // Reverses the increment applied on export: "1" becomes "0" and "3" becomes
                    // "2". Convert.ToInt32 turns a null string into 0, so null is sent as "-1".
                    // Non-numeric text is logged and rethrown.
                    int i;
                    try
                    {
                        i = System.Convert.ToInt32(value);
                        i--;
                        value = i.ToString();
                    }
                    catch (Exception exc)
                    {
                        Logger.Error("Error converting string value of enumerated PaymantTermsBasis", exc);
                        throw new Exception("Error converting string value of enumerated PaymantTermsBasis", exc);
                    }
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_PAYMENTTERMSBASIS, value);
                    break;
                case FIELD_TAXREGNUMBER:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_TAXREGISTRATIONNUMBER, value);
                    break;
                case FIELD_COUNTRYCODEID:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_COUNTRYCODE, value);
                    break;
                case FIELD_ORDERPRIORITY:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_ORDERPRIORITY, value);
                    break;
                case FIELD_SHORTNAME:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_SHORTNAME, value);
                    break;
                case FIELD_EARLYSETTLEMENTDAYS:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_SETTLEMENTDAYS, value);
                    break;
                case FIELD_DISCOUNTGROUPID:
                    returnValue = new System.Collections.DictionaryEntry("DiscountGroup", value);
                    break;
                case FIELD_VALUEDISCOUNTGROUPID:
                    returnValue = new System.Collections.DictionaryEntry("ValueDiscountGroup", value);
                    break;
                case FIELD_INVOICEDISCOUNTPERC:
                    returnValue = new System.Collections.DictionaryEntry("InvoiceDiscount", value);
                    break;
                case FIELD_LINEDISCOUNTPERC:
                    returnValue = new System.Collections.DictionaryEntry("LineDiscount", value);
                    break;
                case FIELD_PRICINGLISTID:
                    returnValue = new System.Collections.DictionaryEntry(Sage.Web.Services.DataObjects.Traders.CHANGE_PRICINGLISTID, value);
                    break;
                default:
                    // Any other name is looked up as an extension field of "Account". If one is
                    // found, its FieldName becomes the ERP key; if not, returnValue stays null.
                    Sage.Web.Services.Framework.FieldExtension customField = this.GetFieldExtension("Account", name);

                    if (customField != null)
                    {
                        returnValue = new System.Collections.DictionaryEntry(customField.FieldName, value);
                    }
                    break;
            }
            Sage.Web.Services.Framework.Logger.Debug("GalleLixs.AccountConverter.GetTransactionRequestEntry - Completed Sucessfully");

            return returnValue;
        }
    }
}
