/*
 * Builds a "person" XmlElement for a CRM transaction request from an ERPData person change,
 * reading every value from the change's DataList through Utilities.GetNamedValue. ConvertPerson
 * checks its arguments and then branches on the change type: a delete gets only a deleted state
 * and the foreign id, while a create/update gets a created state, the primary key, name fields and
 * a "phones" child filled through ConvertPhoneRecord, plus "emails" and website children when
 * present. A missing required value is logged as fatal and raised as ApplicationException.
 * GetTransactionRequestEntry maps the lowercase field names declared here to capitalized entry
 * keys.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Schema;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
    /// <summary>
    /// This class converts a ERPData object to a CRM entity.
    /// </summary>
    public class PersonConverter:CRMConverter
    {
        /// <summary>
        /// These lowercase names serve two roles: ConvertPerson writes several of them as child
        /// element names, and GetTransactionRequestEntry matches incoming names against all of
        /// them. Changing a value here therefore changes both the produced XML and which names that
        /// mapping recognizes.
        /// </summary>
        public const string FIELD_PRIMARYPERSON = "primaryperson";
        public const string FIELD_TYPE = "type";
        public const string FIELD_COMPANYID = "companyid";
        public const string FIELD_SALUTATION = "salutation";
        public const string FIELD_FIRSTNAME = "firstname";
        public const string FIELD_LASTNAME = "lastname";
        public const string FIELD_MIDDLENAME = "middlename";
        public const string FIELD_SUFFIX = "suffix";
        public const string FIELD_GENDER = "gender";
        public const string FIELD_TITLE = "title";
        public const string FIELD_TITLECODE = "titlecode";
        public const string FIELD_DEPARTMENT = "department";
        public const string FIELD_STATUS = "status";
        public const string FIELD_SOURCE = "source";
        public const string FIELD_TERRITORY = "territory";
        public const string FIELD_WEBSITE = "website";
        public const string FIELD_SEGMENTID = "segmentid";
        public const string FIELD_ACCOUNTID = "accountid";

        /// <summary>
        /// Gets the crm entity name.
        /// </summary>
        public const string CRMENTITYNAME = "person";
        /// <summary>
        /// Returns the same "person" string that ConvertPerson uses as the root element name, so
        /// the two stay in step through the shared constant.
        /// </summary>
        protected override string CrmEntityName
        {
            get { return PersonConverter.CRMENTITYNAME; }
        }

        /// <summary>
        /// Converts a PhoneLog record into a Phone XML element
        /// </summary>
        /// <param name="phoneRecord">The phone record to convert.</param>
        /// <param name="document">The document creating the element.</param>
        /// <param name="type">The phone type: business, mobile or fax.</param>
        /// <returns>The phone element.</returns>
        private XmlElement ConvertPhoneRecord(ERPData phoneRecord, XmlDocument document, string type)
        {
            // Entry trace; the record and document are formatted with their ToString output.
            Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", phoneRecord, document, type));
            XmlElement phoneElement = null;
            object erpValue = null;
            string countryCode = string.Empty;
            string areaCode = string.Empty;
            string subscriberNumber = string.Empty;
            string errorMessage = string.Empty;
            // Lowercasing lets ConvertPerson pass "Business" and still hit the "business" case. A
            // type that matches no case leaves the three parts as empty strings, and the element
            // is still built with empty countrycode, areacode and number children. A null type
            // throws NullReferenceException here.
            switch (type.ToLower())
            {
                case "business":
                    // Country code, area code and subscriber number are all required for a
                    // business phone; the first null lookup logs a fatal message and throws, so no
                    // partial element is returned.
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_TELEPHONECOUNTRYCODE, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                        , Person.CHANGE_TELEPHONECOUNTRYCODE, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        // The "as" cast gives null when the stored value is not a string, for
                        // example an int 44 becomes null. That null is replaced by an empty string
                        // when the child elements are written.
                        countryCode = erpValue as string;
                    }
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_TELEPHONEAREACODE, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                        , Person.CHANGE_TELEPHONEAREACODE, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        areaCode = erpValue as string;
                    }
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_TELEPHONESUBSCRIBERNUMBER, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                        , Person.CHANGE_TELEPHONESUBSCRIBERNUMBER, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        subscriberNumber = erpValue as string;
                    }
                    break;
                // Mirrors the business case but reads the mobile keys; all three parts are again
                // required.
                case "mobile":
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_MOBILECOUNTRYCODE, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_MOBILECOUNTRYCODE, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        countryCode = erpValue as string;
                    }
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_MOBILEAREACODE, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_MOBILEAREACODE, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        areaCode = erpValue as string;
                    }
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_MOBILESUBSCRIBERNUMBER, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_MOBILESUBSCRIBERNUMBER, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        subscriberNumber = erpValue as string;
                    }
                    break;
                // Mirrors the business case using the fax keys, with the same rule that a null
                // part throws.
                case "fax":
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_FAXCOUNTRYCODE, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_FAXCOUNTRYCODE, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        countryCode = erpValue as string;
                    }
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_FAXAREACODE, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_FAXAREACODE, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        areaCode = erpValue as string;
                    }
                    erpValue = Utilities.GetNamedValue(Person.CHANGE_FAXSUBSCRIBERNUMBER, phoneRecord.DataList);
                    if (erpValue == null)
                    {
                        errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_FAXSUBSCRIBERNUMBER, phoneRecord.DataList);
                        Logger.GetLogger().Fatal(errorMessage);
                        throw new ApplicationException(errorMessage);
                    }
                    else
                    {
                        subscriberNumber = erpValue as string;
                    }
                    break;


            }

            // The element is created only after the switch, so a throw in any case leaves the
            // document untouched apart from elements already built. Every phone gets the created
            // state.
            phoneElement = document.CreateElement("phone");
            phoneElement.SetAttribute(FIELD_STATE, FIELD_CREATED);
            // The phone's own primary key is required and becomes its id attribute; without it the
            // whole person conversion fails through the caller.
            erpValue = Utilities.GetNamedValue(Person.CHANGE_PRIMARYKEY, phoneRecord.DataList);
            if (erpValue == null)
            {
                errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                    , Person.CHANGE_PRIMARYKEY, phoneRecord.DataList);
                Logger.GetLogger().Fatal(errorMessage);
                throw new ApplicationException(errorMessage);
            }
            else
            {
                phoneElement.SetAttribute(FIELD_ID, erpValue != null ? erpValue.ToString() : string.Empty);
            }
            // Children are written in the order countrycode, areacode, number, type. Null parts
            // become empty text. The type is written exactly as passed, so a business phone
            // carries "Business" while mobile and fax carry lowercase values.
            CreateChildElement(phoneElement, "countrycode", countryCode != null ? countryCode : string.Empty);
            CreateChildElement(phoneElement, "areacode", areaCode != null ? areaCode : string.Empty);
            CreateChildElement(phoneElement, "number", subscriberNumber != null ? subscriberNumber : string.Empty);
            CreateChildElement(phoneElement, FIELD_TYPE, type);
            // Extension entries for the phone record are added under the label "Phone", after the
            // fixed children.
            AddEntriesForExtensions(phoneElement, phoneRecord, "Phone");

            
            Logger.GetLogger().Debug(string.Format("Complete"));
            return phoneElement;
        }

        /// <summary>
        /// Produces a "web" element from the default web value, or returns null when that value is
        /// absent. The id attribute is set only when a primary key exists; a missing key is not an
        /// error here, unlike for phones.
        /// </summary>
        private XmlElement ConvertWebAddressRecord(ERPData record, XmlDocument document)
        {
            XmlElement webElement = null;
            object erpValue = Utilities.GetNamedValue(Person.CHANGE_DEFAULTWEB, record.DataList);
            if (erpValue != null)
            {
                // The address is kept in its own variable because erpValue is reused for the
                // primary key lookup before the child element is written.
                object webAddress = erpValue;
                webElement = document.CreateElement("web");
                webElement.SetAttribute(FIELD_STATE, FIELD_CREATED);
                erpValue = Utilities.GetNamedValue(Person.CHANGE_PRIMARYKEY, record.DataList);
                if (erpValue!=null)
                {
                    webElement.SetAttribute(FIELD_ID, erpValue.ToString());
                }
                CreateChildElement(webElement, "webaddress", webAddress);
            }
            return webElement;
        }

        /// <summary>
        /// Converts a email log record into an email XML element.
        /// </summary>
        /// <param name="record">The email record to convert.</param>
        /// <param name="document">The document creating the element.</param>
        /// <returns>The email element, or null if the record holds no email.</returns>
        private XmlElement ConvertEmailRecord(ERPData record, XmlDocument document)
        {
            // Entry trace for the email conversion.
            Logger.GetLogger().Debug(string.Format("({0}, {1})",record,document));
            XmlElement emailLog = null;
            // ConvertPerson skips a null result, so a record without an email value simply adds no
            // element to "emails".
            object erpValue = Utilities.GetNamedValue(Person.CHANGE_EMAIL, record.DataList);
            if (erpValue != null)
            {
                emailLog = document.CreateElement("email");
                CreateChildElement(emailLog, "emailaddress", erpValue);
                // Every email is typed "Business" regardless of the record's contents. The state
                // attribute is set after the children, which does not affect the XML since
                // attributes and child nodes are separate.
                CreateChildElement(emailLog, FIELD_TYPE, "Business");
                emailLog.SetAttribute(FIELD_STATE, FIELD_CREATED);
                // As with web addresses, a missing primary key only leaves out the id attribute
                // rather than throwing.
                erpValue = Utilities.GetNamedValue(Person.CHANGE_PRIMARYKEY, record.DataList);
                if (erpValue != null)
                {
                    emailLog.SetAttribute(FIELD_ID, erpValue.ToString());
                }
            }

            Logger.GetLogger().Debug(string.Format("Complete"));
            return emailLog;
        }

        /// <summary>
        /// Reads the plain web value rather than the default web value used by
        /// ConvertWebAddressRecord, and adds a "Business" type child that ConvertWebAddressRecord
        /// does not write.
        /// </summary>
        private XmlElement ConvertWebsiteRecord(ERPData record, XmlDocument document)
        {
            Logger.GetLogger().Debug(string.Format("({0}, {1})", record, document));
            XmlElement webElement = null;
            object erpValue = Utilities.GetNamedValue(Person.CHANGE_WEB, record.DataList);
            if (erpValue != null)
            {
                webElement = document.CreateElement("web");
                CreateChildElement(webElement, "webaddress", erpValue);
                CreateChildElement(webElement, FIELD_TYPE, "Business");
                webElement.SetAttribute(FIELD_STATE, FIELD_CREATED);
                // The id attribute is optional here; without a primary key the element is still
                // returned.
                erpValue = Utilities.GetNamedValue(Person.CHANGE_PRIMARYKEY, record.DataList);
                if (erpValue != null)
                {
                    webElement.SetAttribute(FIELD_ID, erpValue.ToString());
                }
            }

            Logger.GetLogger().Debug(string.Format("Complete"));
            return webElement;
        }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Starts from an empty nullable, so a name that matches no case returns null (HasValue
        /// false). Matching is case-sensitive against the lowercase constants: ("lastname",
        /// "Smith") yields the entry key "LastName" with value "Smith", while "LastName" as input
        /// yields null.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            DictionaryEntry? entry = new DictionaryEntry?();
            switch (name)
            {
                case FIELD_ACCOUNTID:
                    entry = new DictionaryEntry("AccountID", value);
                    break;
                case FIELD_COMPANYID:
                    entry = new DictionaryEntry("ComapnyID", value);
                    break;
                case FIELD_DEPARTMENT:
                    entry = new DictionaryEntry("Department", value);
                    break;
                case FIELD_FIRSTNAME:
                    entry = new DictionaryEntry("FirstName", value);
                    break;
                case FIELD_GENDER:
                    entry = new DictionaryEntry("Gender", value);
                    break;
                case FIELD_LASTNAME:
                    entry = new DictionaryEntry("LastName", value);
                    break;
                case FIELD_MIDDLENAME:
                    entry = new DictionaryEntry("MiddleName", value);
                    break;
                case FIELD_PRIMARYPERSON:
                    entry = new DictionaryEntry("PrimaryPerson", value);
                    break;
                case FIELD_SALUTATION:
                    entry = new DictionaryEntry("Salutation", value);
                    break;
                case FIELD_SEGMENTID:
                    entry = new DictionaryEntry("SegmentID", value);
                    break;
                case FIELD_SOURCE:
                    entry = new DictionaryEntry("Source", value);
                    break;
                case FIELD_STATUS:
                    entry = new DictionaryEntry("Status", value);
                    break;
                case FIELD_SUFFIX:
                    entry = new DictionaryEntry("Suffix", value);                    
                    break;
                case FIELD_TERRITORY:
                    entry = new DictionaryEntry("Territory", value);
                    break;
                case FIELD_TITLE:
                    entry = new DictionaryEntry("Title", value);
                    break;
                case FIELD_TITLECODE:
                    entry = new DictionaryEntry("TitleCode", value);
                    break;
                // The "type" name maps to "Type", the same constant ConvertPhoneRecord uses for
                // the phone type child.
                case FIELD_TYPE:
                    entry = new DictionaryEntry("Type", value);
                    break;
                // The "website" name maps to "WebSite", matching the website child that
                // ConvertPerson adds from the first web record.
                case FIELD_WEBSITE:
                    entry = new DictionaryEntry("WebSite", value);
                    break;
            }
            return entry;
        }

        /// <summary>
        /// Converts the specified ERPData into a person XML element of a transaction request.
        /// </summary>
        /// <param name="change">The person change to convert.</param>
        /// <param name="document">The document creating the element.</param>
        /// <returns>The person element.</returns>
        public XmlElement ConvertPerson(ERPData change, XmlDocument document)
        {
            // Entry trace before argument checks, so a null change is still logged.
            Logger.GetLogger().Debug(string.Format("({0}, {1})", change, document));
            string errorMessage = string.Empty;
            // The three guards run before any XML is created; a change with a null DataList is
            // rejected because every later lookup reads from it.
            if (change == null)
            {
                throw new ArgumentNullException("change", "Cannot process a Null change.");
            }
            if (change.DataList == null)
            {
                throw new ArgumentNullException("change", "Cannot process an ERPData with a null DataList collection.");
            }
            if (document == null)
            {
                throw new ArgumentNullException("document", "Cannot process a Null document.");
            }
            try
            {
                object erpValue = null;
                // The root element is named from CRMENTITYNAME, so it always matches
                // CrmEntityName.
                XmlElement contactElement = document.CreateElement(PersonConverter.CRMENTITYNAME);
                if (contactElement == null)
                {
                    errorMessage = string.Format("document.CreateElement(\"person\") returned null.");
                    Logger.GetLogger().Fatal(errorMessage);
                    throw new ApplicationException(errorMessage);
                }
                else
                {
                    // Only delete and create/update are handled. Any other change type returns a
                    // bare "person" element with no state, id or children.
                    if (change.ChangeType == ERPChangeTypeEnum.ChangeDelete)
                    {
                        contactElement.SetAttribute(FIELD_STATE, FIELD_DELETED);
                        // A delete is identified by the foreign id rather than the person's
                        // primary key, and it is required; no other data is written for a delete.
                        erpValue = Utilities.GetNamedValue(ERPData.FOREIGN_ID, change.DataList);
                        if (erpValue == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , ERPData.FOREIGN_ID, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        contactElement.SetAttribute(FIELD_ID, erpValue.ToString());
                    }
                    else if (change.ChangeType == ERPChangeTypeEnum.ChangeCreateUpdate)
                    {
                        // Create and update share one path: both are marked with the created state
                        // and identified by the primary key.
                        contactElement.SetAttribute(FIELD_STATE, FIELD_CREATED);
                        erpValue = Utilities.GetNamedValue(Person.CHANGE_PRIMARYKEY, change.DataList);
                        if (erpValue == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_PRIMARYKEY, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        contactElement.SetAttribute(FIELD_ID, erpValue.ToString());

                        // Salutation, first name, middle name and last name are each required, in
                        // that order; the first missing one throws and the partly built element is
                        // discarded.
                        erpValue = Utilities.GetNamedValue(Person.CHANGE_SALUTATION, change.DataList);
                        if (erpValue == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_SALUTATION, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        CreateChildElement(contactElement, FIELD_SALUTATION, erpValue);
                        erpValue = Utilities.GetNamedValue(Person.CHANGE_FIRSTNAME, change.DataList);
                        if (erpValue == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_FIRSTNAME, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        CreateChildElement(contactElement, FIELD_FIRSTNAME, erpValue);
                        erpValue = Utilities.GetNamedValue(Person.CHANGE_MIDDLENAME, change.DataList);
                        if (erpValue == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_MIDDLENAME, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        CreateChildElement(contactElement, FIELD_MIDDLENAME, erpValue);
                        erpValue = Utilities.GetNamedValue(Person.CHANGE_LASTNAME, change.DataList);
                        if (erpValue == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_LASTNAME, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        CreateChildElement(contactElement, FIELD_LASTNAME, erpValue);
                        string contactName = Utilities.GetNamedValue(Person.CHANGE_CONTACTNAME, change.DataList, string.Empty);
                        if (contactName == null)
                        {
                            errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                            , Person.CHANGE_CONTACTNAME, change.DataList);
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        // Suffix, title and type are always written as empty elements, whatever
                        // the change holds.
                        CreateChildElement(contactElement, FIELD_SUFFIX, string.Empty);
                        CreateChildElement(contactElement, FIELD_TITLE, string.Empty);
                        CreateChildElement(contactElement, FIELD_TYPE, string.Empty);
                        // A missing default-contact flag counts as false. The flag is written as
                        // lowercase "true" or "false", because bool.TrueString is "True".
                        bool isPrimaryPerson = Utilities.GetNamedValue(Person.CHANGE_DEFAULTCONTACT, change.DataList, false);
                        CreateChildElement(contactElement, FIELD_PRIMARYPERSON, isPrimaryPerson ? bool.TrueString.ToLower() : bool.FalseString.ToLower());
                        // Extension entries for the person are added under the label "Person",
                        // before the phones child.
                        AddEntriesForExtensions(contactElement, change, "Person");

                        // The phones element is appended before any lists are read, so a person
                        // with no numbers still carries an empty "phones" element.
                        XmlElement phonesElement = document.CreateElement("phones");
                        if (phonesElement == null)
                        {
                            errorMessage = string.Format("document.CreateElement(\"phones\") returned null.");
                            Logger.GetLogger().Fatal(errorMessage);
                            throw new ApplicationException(errorMessage);
                        }
                        else
                        {
                            contactElement.AppendChild(phonesElement);
                            // The telephone list is required while the mobile, fax, email and web
                            // lists are optional. A value that is present but not an ArrayList
                            // passes this check yet is skipped by the "as" cast below.
                            erpValue = Utilities.GetNamedValue(Person.CHANGE_TELEPHONELIST, change.DataList);
                            if (erpValue == null)
                            {
                                errorMessage = string.Format("Utilities.GetNamedValue({0}, {1}) returned null."
                                , Person.CHANGE_TELEPHONELIST, change.DataList);
                                Logger.GetLogger().Fatal(errorMessage);
                                throw new ApplicationException(errorMessage);
                            }

                            ArrayList phoneList = erpValue as ArrayList;
                            if (phoneList != null && phoneList.Count > 0)
                            {
                                // The foreach casts every item to ERPData, so a list holding
                                // another type throws InvalidCastException, which the catch logs
                                // and rethrows.
                                foreach (ERPData phoneRecord in phoneList)
                                {
                                    // "Business" is passed capitalized; ConvertPhoneRecord
                                    // lowercases it for matching but writes it unchanged as the
                                    // type child.
                                    XmlElement phoneElement = ConvertPhoneRecord(phoneRecord, document, "Business");                                    
                                    if (phoneElement != null)
                                    {
                                        phonesElement.AppendChild(phoneElement);
                                    }
                                }
                            }

                            // Mobile numbers are appended to the same phones element after the
                            // telephone numbers, so document order is business, then mobile, then
                            // fax.
                            erpValue = Utilities.GetNamedValue(Person.CHANGE_MOBILELIST, change.DataList);
                            ArrayList mobileList = erpValue as ArrayList;
                            if (mobileList != null && mobileList.Count > 0)
                            {
                                foreach (ERPData phoneRecord in mobileList)
                                {
                                    XmlElement phoneElement = ConvertPhoneRecord(phoneRecord, document, "mobile");
                                    if (phoneElement != null)
                                    {
                                        phonesElement.AppendChild(phoneElement);
                                    }
                                }
                            }

                            // Fax numbers come last in phones; a missing or empty fax list adds
                            // nothing.
                            erpValue = Utilities.GetNamedValue(Person.CHANGE_FAXLIST, change.DataList);
                            ArrayList faxList = erpValue as ArrayList;
                            if (faxList != null && faxList.Count > 0)
                            {
                                foreach (ERPData phoneRecord in faxList)
                                {
                                    XmlElement phoneElement = ConvertPhoneRecord(phoneRecord, document, "fax");
                                    if (phoneElement != null)
                                    {
                                        phonesElement.AppendChild(phoneElement);
                                    }
                                }
                            }
                            // Unlike phones, the emails element is created only when the list is
                            // non-empty, so a person without emails has no "emails" child.
                            erpValue = Utilities.GetNamedValue(Person.CHANGE_EMAILLIST, change.DataList);
                            ArrayList emailList = erpValue as ArrayList;
                            if (emailList!=null && emailList.Count > 0)
                            {
                                XmlElement emailsElement = document.CreateElement("emails");
                                contactElement.AppendChild(emailsElement);
                                foreach (ERPData emailRecord in emailList)
                                {
                                    XmlElement emailElement = ConvertEmailRecord(emailRecord, document);
                                    if (emailElement != null)
                                    {
                                        emailsElement.AppendChild(emailElement);
                                    }
                                }

                            }
                            // Only the first web record is read; its default web value becomes the
                            // website child text, and later records are ignored. A first item that
                            // is not ERPData yields no website child.
                            erpValue = Utilities.GetNamedValue(Person.CHANGE_WEBLIST, change.DataList);
                            ArrayList webList = erpValue as ArrayList;
                            if (webList != null && webList.Count > 0)
                            {
                                ERPData erpData = webList[0] as ERPData;
                                if (erpData != null)
                                {
                                    erpValue = Utilities.GetNamedValue(Person.CHANGE_DEFAULTWEB, erpData.DataList);
                                    if (erpValue != null)
                                    {
                                        CreateChildElement(contactElement, FIELD_WEBSITE, erpValue.ToString());
                                    }
                                }
                            }
                        }
                    }
                }
                // Success trace; the element is formatted with its ToString output.
                Logger.GetLogger().Debug(string.Format("Sucess: {0}", contactElement));
                return contactElement;
            }
            catch (Exception exc)
            {
                // Every failure, including the argument-independent ApplicationExceptions above,
                // is logged with its message before being rethrown to the caller.
                Logger.Error(string.Format("Error: {0}", exc.Message), exc);
                throw exc;
            }
        }

    }
}
