/*
 * Applies incoming change sets to trade-ledger accounts (customers and suppliers) and turns stored
 * accounts back into outgoing data records. Create and Update hand off to the abstract
 * CreateAccount and UpdateAccount, which derived classes implement. CreateOrUpdateAccount runs the
 * shared path in order: check prospect quotes, fetch the trader, apply scalar fields, then main
 * phones, addresses and people. It then saves the trader in one transaction, re-reads it, fills in
 * result IDs that only exist after saving, and moves prospect quotes onto the account. A
 * `processed` list of handled ChangeList keys is threaded through ProcessData,
 * ProcessUpdatedTrader and ProcessAccount. processEntity and processDeletion build the outbound
 * records.
 */
using System;
using System.Collections.Generic;
using System.Xml;
// web services and generated proxies
using Sage.Web.Services.Framework;

// Sage specifics
using Sage.Accounting.Common;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.PurchaseLedger;
using Sage.ObjectStore;
using Sage.Common.Data;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Accounting.TradeLedger;
using FilterOperator = Sage.Common.Data.FilterOperator;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// These methods are common to Customers and Suppliers.  The main call site is
    /// certainly Customers but there is also a call in Suppliers to here for 
    /// functions from Traders
    /// </summary>
    public abstract class Traders : CyraliaDataWrapper
    {
        /// <summary>
        /// Account-level keys. Each name is used both to read a value from an incoming ChangeList
        /// and, in processEntity, as the DataList key of the outgoing record, so renaming one
        /// changes both directions at once.
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        public static string CHANGE_PRICINGLISTID = "ERPPricingListID";
        public static string CHANGE_ACCOUNTNAME = "AccountName";
        public static string CHANGE_ACCOUNTTYPE = "AccountType";
        public static string CHANGE_ACCOUNTBALANCE = "AccountBalance";
        public static string CHANGE_CREDITLIMIT = "CreditLimit";
        public static string CHANGE_ONHOLD = "OnHold";
        public static string CHANGE_TERMSAGREED = "TermsAgreed";
        public static string CHANGE_CURRENCY = "Currency";
        public static string CHANGE_TAXRATE = "TaxRate";
        public static string CHANGE_PAYMENTTERMS = "PaymentTerms";
        public static string CHANGE_ACCOUNTINGTYPE = "AccountingType";
        public static string CHANGE_EARLYSETTLEMENTDISCOUNT = "EarlySettlementDiscount";
        public static string CHANGE_ACCOUNTREFERENCE = "AccountReference";
        public static string CHANGE_SETTLEMENTDAYS = "SettlementDays";
        public static string CHANGE_PAYMENTTERMSBASIS = "PaymentTermsBase";
        public static string CHANGE_TAXREGISTRATIONNUMBER = "TaxRegistrationNumber";
        public static string CHANGE_COUNTRYCODE = "CountryCode";
        public static string CHANGE_ORDERPRIORITY = "OrderPriority";
        public static string CHANGE_SHORTNAME = "ShortName";
        public static string CHANGE_WEBSITE = "WebSite";
        public static string CHANGE_MAINADDRESS = "MainAddress";
        /// <summary>
        /// Collection keys are compared against Entity.ToLower() throughout this class, so they
        /// must stay lowercase or no incoming entity will ever match them.
        /// </summary>
        public const string CHANGE_ADDRESSES = "addresses";
        public const string CHANGE_ADDRESS = "address";
        /// <summary>
        /// Person keys read from a person's ChangeList. ProcessContactDetails reads PrimaryPerson,
        /// Salutation, FirstName, MiddleName and LastName. ProcessAddress reuses the Type key to
        /// recognise a shipping address.
        /// </summary>
        public const string CHANGE_PERSON_PRIMARYPERSON = "PrimaryPerson";
        public const string CHANGE_PERSON_TYPE = "Type";
        public const string CHANGE_PERSON_COMPANYID = "ComapnyID";
        public const string CHANGE_PERSON_SALUTATION = "Salutation";
        public const string CHANGE_PERSON_FIRSTNAME = "FirstName";
        public const string CHANGE_PERSON_LASTNAME = "LastName";
        public const string CHANGE_PERSON_MIDDLENAME = "MiddleName";
        public const string CHANGE_PERSON_SUFFIX = "Suffix";
        public const string CHANGE_PERSON_GENDER = "Gender";
        public const string CHANGE_PERSON_TITLE = "Title";
        public const string CHANGE_PERSON_TITLECODE = "TitleCode";
        public const string CHANGE_PERSON_DEPARTMENT = "Department";
        public const string CHANGE_PERSON_STATUS = "Status";
        public const string CHANGE_PERSON_SOURCE = "Source";
        public const string CHANGE_PERSON_TERRITORY = "Territory";
        public const string CHANGE_PERSON_WEBSITE = "WebSite";
        public const string CHANGE_PERSON_SEGMENTID = "SegmentID";
        public const string CHANGE_PERSON_ACCOUNTID = "AccountID";

        public const string MSG_ENTITYNOTFOUND = "Entity cannot be found.";
        /// <summary>
        /// Nested changes pair a plural entity ("people", "phones", "emails") whose ChangeList
        /// holds the item list under the singular key ("person", "phone", "email").
        /// </summary>
        public const string CHANGE_PEOPLE = "people";
        public const string CHANGE_PERSON = "person";
        public const string CHANGE_EMAILS = "emails";
        public const string CHANGE_EMAIL = "email";
        public const string CHANGE_PHONES = "phones";
        public const string CHANGE_PHONE = "phone";
        /// <summary>
        /// Phone and email field keys. The phone and email "type" keys share one value, and
        /// ProcessEmails reads the literal "type" directly.
        /// </summary>
        public const string CHANGE_PHONE_TYPE = "type";
        public const string CHANGE_PHONE_COUNTRYCODE = "countrycode";
        public const string CHANGE_PHONE_AREACODE = "areacode";
        public const string CHANGE_PHONE_NUMBER = "number";
        public const string CHANGE_PHONE_SEGMENTID = "segmentid";
        public const string CHANGE_EMAIL_TYPE = "type";
        public const string CHANGE_EMAIL_EMAILADDRESS = "emailaddress";
        public const string CHANGE_EMAIL_SEGMENTID = "segmentid";
        /// <summary>
        /// GetAddressData rewrites an incoming "UK" (in any case) to "GB" before the country-code
        /// lookup. For example, "uk" becomes "GB".
        /// </summary>
        private const string COUNTRY_UK = "UK";
        private const string COUNTRY_GB = "GB";

        /// <summary>
        /// Supplies the ledger settings that ProcessUpdatedTrader and GetNextAccountReference read.
        /// The deciding setting is GenerateAccountReference, along with the NextAccountNumber
        /// counter.
        /// </summary>
        protected abstract TradeLedger GetTradeLedger();

        /// <summary>
        /// Check the provided reference to see if it exists in the main customer, supplier tables.
        /// </summary>
        /// <param name="accountRef"></param>
        /// <returns></returns>
        protected abstract bool IsExistingAccount(string accountRef);

        /// <summary>
        /// Called by CreateOrUpdateAccount right after ProcessUpdatedTrader, with the same
        /// `processed` list and trader, so it runs after the shared fields have been set.
        /// </summary>
        protected abstract void ProcessAccount(DataChange change, List<string> processed, Trader entity);

        /// <summary>
        /// return a list of the contacts.
        /// Pre:  trader != null.
        /// Post: The list of contacts or null if there are none.
        /// </summary>
        /// <param name="trader"></param>
        /// <returns>TraderContacts</returns>
        protected abstract Sage.Accounting.TradeLedger.TraderContacts GetTraderContacts(Trader trader);

        /// <summary>
        /// Its result becomes the account result's ERPID. CreateOrUpdateAccount then passes that
        /// ERPID through Convert.ToInt64 to re-fetch the trader, so it must be a numeric string.
        /// </summary>
        protected abstract string GetTraderPrimaryKey(Trader trader);

        /// <summary>
        /// Returns the trader a change applies to. CreateOrUpdateAccount and Delete modify or
        /// delete that object and then save it inside their own transaction.
        /// </summary>
        protected abstract Trader GetTrader(DataChange dataChange);

        protected abstract Trader GetTrader(long dbKey);
        /// <summary>
        /// Create and Update call these. Any exception thrown here is caught there and reported as
        /// an UnrecoverableError result.
        /// </summary>
        protected abstract ERPTransactionResult CreateAccount(DataChange dataChange);
        protected abstract ERPTransactionResult UpdateAccount(DataChange dataChange);

        #region People Processing
        /// <summary>
        /// Maps a value type name, ignoring case, to one of the contact's four value collections:
        /// "Mobile" maps to Mobiles and "business" to Telephones. Any other name, including
        /// websites, gives null, and callers skip such values. A null type name would throw on
        /// ToLower. The name comes either from a phone's "type" field or from a phone or email
        /// result's Message.
        /// </summary>
        private TraderContactValues GetTraderContactValues(TraderContact contact, string contactValueType)
        {
            //'business', 'fax', 'mobile', 'email'

            TraderContactValues value = null;

            // Lowercasing lets "Fax", "FAX" and "fax" all reach the same collection.
            switch (contactValueType.ToLower())
            {
                case "business":
                    value = contact.Telephones;
                    break;
                case "fax":
                    value = contact.Faxes;
                    break;
                case "mobile":
                    value = contact.Mobiles;
                    break;
                case "email":
                    value = contact.Emails;
                    break;
                default:
                    value = null;
                    break;
            }

            return value;
        }
        /// <summary>
        /// Method to check if there are Open prospect quotes for this account in Sage 200
        /// </summary>
        /// <param name="crmID">CRM Account ID of the customer</param>
        /// <param name="crmCurrency">CRM Currency of the customer</param>
        /// <param name="accountRef">Reference of the customer to be used in any exceptions which are thrown</param>
        /// <returns>Flag to indicate whether any open prospect quotes exists</returns>
        private bool CheckForProspectQuotes(long crmID, string crmCurrency, string accountRef)
        {
            //Create Flag to Say that prospect quotes exist
            bool hasProspectQuotes = false;
            //Get the Quotes
            Sage.Accounting.SOP.SOPOrderReturns orders = new Sage.Accounting.SOP.SOPOrderReturns();
            // The three filters apply together: quotes for this CRM account id, for a prospect
            // customer type, and still active. ConvertProspectQuotes uses the same three filters,
            // so it moves the set this method checked.
            orders.Query.Filters.Add(new Filter("CRMAccount", FilterOperator.Equals, crmID));
            orders.Query.Filters.Add(new Filter("CustomerType", FilterOperator.Equals, Sage.Accounting.SOP.CustomerAccountTypeEnum.Prospect));
            orders.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.Equals, Sage.Accounting.OrderProcessing.DocumentStatusEnum.Active));
            // Find runs the query. IsEmpty below then tells whether any quote matched.
            orders.Find();
            //Check to see if anything was found
            if (!orders.IsEmpty)
            {
                //Set the Flag
                hasProspectQuotes = true;
                //Check the currency of the quotes vs the customer - they must be the same
                foreach (Sage.Accounting.SOP.SOPOrderReturn order in orders)
                {
                    // The ISO code comparison is exact and case-sensitive. A quote in "EUR"
                    // against an account currency of "GBP" throws. CreateOrUpdateAccount calls
                    // this before touching the trader, so the throw aborts the whole change with
                    // nothing modified.
                    if (order.Currency.SYSCurrencyISOCode.Code != crmCurrency)
                    {
                        throw new Exception(string.Format("Account {0} can not be created in Sage 200. The account currency is {1} but there is an existing prospect quote for this account with a currency of {2}.", accountRef, crmCurrency, order.Currency.SYSCurrencyISOCode.Code));
                    }
                }
            }
            // True only when at least one matching quote exists and all of them share the account
            // currency. Otherwise the method has already thrown.
            return hasProspectQuotes;
        }

        /// <summary>
        /// Method to re-assign open prospect quotes to a newly created account
        /// </summary>
        /// <param name="customer">The account that has been created</param>
        /// <param name="crmID">The CRM ID of the account which has been created</param>
        private void ConvertProspectQuotes(Trader customer, long crmID)
        {
            //Get the Quotes
            Sage.Accounting.SOP.SOPOrderReturns orders = new Sage.Accounting.SOP.SOPOrderReturns();
            // Re-queries rather than reusing the earlier result, so it runs against the quotes as
            // they stand after the account has been saved.
            orders.Query.Filters.Add(new Filter("CRMAccount", FilterOperator.Equals, crmID));
            orders.Query.Filters.Add(new Filter("CustomerType", FilterOperator.Equals, Sage.Accounting.SOP.CustomerAccountTypeEnum.Prospect));
            orders.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.Equals, Sage.Accounting.OrderProcessing.DocumentStatusEnum.Active));
            orders.Find();
            //Check to see if anything was found
            if (!orders.IsEmpty)
            {
                //Update the account on the quotes
                foreach (Sage.Accounting.SOP.SOPOrderReturn order in orders)
                {
                    // Points each quote at the saved account's key. Each quote is saved by its own
                    // Update call, so a failure part way leaves the earlier quotes already moved.
                    order.CustomerDbKey = customer.PrimaryKey.GetDbKey();
                    order.Update();
                }
            }
        }

        /// <summary>
        /// Method to get the Address Data.
        /// </summary>
        /// <param name="oAddressChange"></param>
        /// <param name="defaultCountryCode"></param>
        /// <returns></returns>
        private AddressData GetAddressData(DataChange oAddressChange, Sage.Accounting.SystemManager.CountryCode defaultCountryCode)
        {
            // Copies an address change into an AddressData and resolves its country code according
            // to the system's segmented-address setting.
            Logger.GetLogger().Debug("Entering method...");

            // Every text field defaults to an empty string when its key is missing, so callers can
            // assign the fields without null checks.
            AddressData ret = new AddressData();
            object value = null;

            // The LocalId stays empty for a new address. ProcessAddress reads an empty LocalId on
            // a shipping address as a request to create a new delivery address.
            value = Utilities.GetNamedValue(CyraliaDataWrapper.CHANGES_LOCALID, oAddressChange.ChangeList);
            ret.LocalId = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESS1, oAddressChange.ChangeList);
            ret.AddressLine1 = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESS2, oAddressChange.ChangeList);
            ret.AddressLine2 = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESS3, oAddressChange.ChangeList);
            ret.AddressLine3 = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESS4, oAddressChange.ChangeList);
            ret.AddressLine4 = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESSCITY, oAddressChange.ChangeList);
            ret.City = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESSSTATE, oAddressChange.ChangeList);
            // The incoming state value is stored in County.
            ret.County = value != null ? value.ToString() : string.Empty;

            // The setting is copied into the result. When segmented addresses are off,
            // AddressCountryCode is never set, which is why callers check UseSegmentedAddress
            // before copying it.
            Sage.Accounting.SystemManager.SystemSetting setting = Sage.Accounting.SystemManager.SystemSettingFactory.Factory.Fetch();
            ret.UseSegmentedAddress = setting.UseSegmentedAddress;
            if (setting.UseSegmentedAddress)
            {
                Logger.GetLogger().Info("Using segmented addresses");

                Sage.Accounting.SystemManager.CountryCode countryCode = null;
                value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESSCOUNTRY, oAddressChange.ChangeList);
                // A missing country falls back to the caller's default. ProcessAddress passes the
                // trader's own CountryCode as that default.
                if (value == null)
                {
                    countryCode = defaultCountryCode;
                }
                else
                {
                    if (value != null && value.ToString().ToUpper().Equals(COUNTRY_UK))
                    {
                        value = COUNTRY_GB;
                    }
                    // The country is looked up by its code string, for example "GB", after any
                    // UK-to-GB rewrite.
                    countryCode = Sage.Accounting.SystemManager.CountryCodeFactory.Factory.Fetch(value != null ? value.ToString() : string.Empty);
                }

                ret.AddressCountryCode = countryCode;
            }

            // The post code is read whether or not segmented addresses are on, so its position
            // after the country block has no effect on the result.
            value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Address.CHANGE_ADDRESSPOSTCODE, oAddressChange.ChangeList);
            ret.PostCode = value != null ? value.ToString() : string.Empty;

            Logger.GetLogger().Debug("Exiting method...");
            return ret;
        }

        /// <summary>
        /// Method to process all people that have been added to the company.
        /// </summary>
        /// <param name="_entity">The business entity</param>
        /// <param name="changes">The list of changes for the person/people nodes.</param>
        /// <returns>An array of result statuses.</returns>
        protected ERPTransactionResult[] ProcessPeople(Trader _entity, List<DataChange> changes)
        {
            // Applies created, updated and deleted people to the trader's contacts. It returns one
            // Success result per person, with phone and email results attached as sub-results.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Customers.ProcessPeople({0}, {1})", _entity, changes));

            // A null trader is reported as out of range rather than null. A null change list
            // throws ArgumentNullException.
            if (_entity == null)
            {
                throw new ArgumentOutOfRangeException("_entity");
            }
            if (changes == null)
            {
                throw new ArgumentNullException("changes");
            }

            Sage.Accounting.TradeLedger.TraderContacts contacts = GetTraderContacts(_entity);
            // Lets only the first created person in the call take over the trader's first contact,
            // and only while that contact is still new (unsaved). Every later created person gets
            // AddNew. For example, creating an account with two people fills the blank first
            // contact and then adds one more.
            bool assignedContact = false;
            List<ERPTransactionResult> retResults = new List<ERPTransactionResult>();

            foreach (DataChange change in changes)
            {
                // The first change whose entity is not "people" ends the whole loop, so no later
                // change in the list is examined.
                if (change.Entity.ToLower() != Traders.CHANGE_PEOPLE)
                {
                    break;
                }
                // Each person comes from the list stored under the "person" key. A person whose
                // entity is not "person" ends this inner loop.
                foreach (DataChange person in change.ChangeList[CHANGE_PERSON] as List<DataChange>)
                {
                    if (person.Entity.ToLower() != Traders.CHANGE_PERSON)
                    {
                        break;
                    }

                    // Contacts are fetched again for every person, so the Updated and Deleted
                    // searches run over a freshly obtained collection.
                    contacts = GetTraderContacts(_entity);

                    #region Process Actions
                    ERPTransactionResult results = new ERPTransactionResult();
                    ERPTransactionResult[] subResults = null;
                    switch (person.ChangeType)
                    {
                        case ERPTransactionActionEnum.Created:
                            TraderContact contact = null;
                            // Any trader that is not a Customer is cast to Supplier, so another
                            // Trader subtype would throw InvalidCastException here.
                            if (_entity is Sage.Accounting.SalesLedger.Customer)
                            {
                                if (!assignedContact && ((Sage.Accounting.SalesLedger.Customer)_entity).Contacts.First.IsNew)
                                {
                                    contact = ((Sage.Accounting.SalesLedger.Customer)_entity).Contacts.First;
                                    assignedContact = true;
                                }
                                else
                                {
                                    contact = ((Sage.Accounting.SalesLedger.Customer)_entity).Contacts.AddNew((Sage.Accounting.SalesLedger.Customer)_entity);
                                }
                            }
                            else
                            {
                                if (!assignedContact && ((Sage.Accounting.PurchaseLedger.Supplier)_entity).Contacts.First.IsNew)
                                {
                                    contact = ((Sage.Accounting.PurchaseLedger.Supplier)_entity).Contacts.First;
                                    assignedContact = true;
                                }
                                else
                                {
                                    contact = ((Sage.Accounting.PurchaseLedger.Supplier)_entity).Contacts.AddNew((Sage.Accounting.PurchaseLedger.Supplier)_entity);
                                }
                            }

                            string contactNameCreateMessage = string.Empty;
                            // The contact's name comes back in the out parameter and is stored in
                            // Message. A created contact has no LocalID, so CreateOrUpdateAccount
                            // later finds its saved key by matching ContactName against this
                            // Message.
                            subResults = ProcessContactDetails(_entity, contact, person.ChangeList, out contactNameCreateMessage);
                            results.Message = contactNameCreateMessage;

                            break;
                        case ERPTransactionActionEnum.Updated:
                            // Updates need LocalID. The contact is matched by converting LocalID
                            // to a DbKey. If nothing matches, no sub-results are produced, yet the
                            // person still gets a Success result.
                            if (string.IsNullOrEmpty(person.LocalID))
                            {
                                throw new ArgumentOutOfRangeException("LocalID");
                            }

                            //// Iterate the contacts collection
                            foreach (TraderContact c in contacts)
                            {
                                if (c.PrimaryKey.GetDbKey() == (DbKey)person.LocalID)
                                {
                                    // Message stays empty for updates. The result's ERPID is the
                                    // numeric LocalID, so CreateOrUpdateAccount never needs a name
                                    // match for it.
                                    string contactNameUpdateMessage = string.Empty;
                                    subResults = ProcessContactDetails(_entity, c, person.ChangeList, out contactNameUpdateMessage);
                                    break;
                                }
                            }
                            break;
                        case ERPTransactionActionEnum.Deleted:
                            if (string.IsNullOrEmpty(person.LocalID))
                            {
                                throw new ArgumentOutOfRangeException("LocalID");
                            }
                            // Counted before the loop, so the decision reflects the collection as
                            // fetched for this person.
                            bool countOne = contacts.Count == 1;

                            //// Iterate the contacts collection
                            foreach (TraderContact c in contacts)
                            {
                                if (c.PrimaryKey.GetDbKey() == (DbKey)person.LocalID)
                                {
                                    try
                                    {
                                        // The default contact, or the only remaining contact, is
                                        // blanked instead of removed, so the trader always keeps
                                        // at least one contact record. Any other match is removed
                                        // from the collection.
                                        if (c.IsDefaultContact || countOne)
                                        {
                                            ClearContactDetails(c);
                                        }
                                        else
                                        {
                                            // Removal comes first, and then the flag is set on the
                                            // removed contact. The loop breaks straight after, so
                                            // iteration does not continue over the changed
                                            // collection.
                                            contacts.Remove(c);
                                            c.SuppressIsOnlyTraderContactException = true;
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // A delete failure is only logged. The person still
                                        // receives a Success result below.
                                        Logger.Error(string.Format("Sage.Web.Services.DataObjects.Customers.ProcessPeople({0}, {1}, {2})", _entity, changes, ex.Message));
                                    }
                                    break;
                                }
                            }
                            break;
                    }
                    #endregion

                    // Every person that reaches this point yields a result with its ChangeType,
                    // ForeignID, LocalID and entity name, always marked Success, whatever the
                    // branch above found.
                    results.Action = person.ChangeType;
                    results.ForeignID = person.ForeignID;
                    results.ERPID = person.LocalID;
                    results.Name = person.Entity;
                    results.Status = ERPTransactionStatusEnum.Success;
                    if (subResults != null)
                    {
                        foreach (ERPTransactionResult result in subResults)
                        {
                            results.AddSubResult(result);
                        }
                    }

                    retResults.Add(results);
                }
            }

            Logger.Debug("Sage.Web.Services.DataObjects.Customers.ProcessPeople - Completed.");

            return retResults.ToArray();
        }

        /// <summary>
        /// Method to clear contact data for a trader contact
        /// </summary>
        /// <param name="oContact"></param>
        private void ClearContactDetails(TraderContact oContact)
        {
            // Blanks the salutation and every name field. Each email, fax, mobile, telephone and
            // website value is cleared in place, so the contact and its value rows remain and only
            // their contents are emptied.
            oContact.Salutation = SalutationFactory.Factory.FetchWithBlank();
            oContact.ContactName = string.Empty;
            oContact.FirstName = string.Empty;
            oContact.MiddleName = string.Empty;
            oContact.LastName = string.Empty;
            foreach (TraderContactValue value in oContact.Emails)
            {
                ClearTraderContactValues(value);
            }
            foreach (TraderContactValue value in oContact.Faxes)
            {
                ClearTraderContactValues(value);
            }
            foreach (TraderContactValue value in oContact.Mobiles)
            {
                ClearTraderContactValues(value);
            }
            foreach (TraderContactValue value in oContact.Telephones)
            {
                ClearTraderContactValues(value);
            }
            foreach (TraderContactValue value in oContact.Websites)
            {
                ClearTraderContactValues(value);
            }
        }

        /// <summary>
        /// Empties the plain value and all three phone parts, so a value of either the phone kind
        /// or the text kind ends up blank.
        /// </summary>
        private void ClearTraderContactValues(TraderContactValue value)
        {
            value.Value = string.Empty;
            value.ValueAreaCode = string.Empty;
            value.ValueCountryCode = string.Empty;
            value.ValueSubscriberNumber = string.Empty;
        }

        /// <summary>
        /// Writes a contact's phones into the preferred value of the collection chosen by each
        /// phone's type. It returns one result per value written. The caller only invokes it when
        /// details holds a "phones" key.
        /// </summary>
        protected ERPTransactionResult[] ProcessPhones(TraderContact contact, Dictionary<string, object> details)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Traders.ProcessPhones({0}, {1})", contact, details));

            List<ERPTransactionResult> ret = new List<ERPTransactionResult>();
            object value = null;
            string countryCode = string.Empty;
            string areaCode = string.Empty;
            string number = string.Empty;

            foreach (DataChange change in details[CHANGE_PHONES] as List<DataChange>)
            {
                // An unexpected entity is logged and skipped. Unlike ProcessPeople, the next
                // change is still examined.
                if (change.Entity.ToLower() != CHANGE_PHONES)
                {
                    Logger.Warn(string.Format("Unexpected Entity type \"{0}\" specified where type expected was {1}.", change.Entity.ToLower(), CHANGE_PHONES));
                    continue;
                }

                foreach (DataChange phone in change.ChangeList[CHANGE_PHONE] as List<DataChange>)
                {
                    // A phone whose change type is None stops processing of the rest of this
                    // phones change.
                    if (phone.ChangeType == ERPTransactionActionEnum.None)
                    {
                        Logger.Warn(string.Format("Unexpected Change type \"{0}\" specified.", phone.ChangeType));
                        break;
                    }

                    // The parts are reset for every phone, so a Deleted phone writes empty strings
                    // into the preferred value.
                    countryCode = string.Empty;
                    areaCode = string.Empty;
                    number = string.Empty;

                    if (phone.ChangeType != ERPTransactionActionEnum.Deleted)
                    {
                        value = Utilities.GetNamedValue(CHANGE_PHONE_COUNTRYCODE, phone.ChangeList);
                        countryCode = value != null ? value.ToString() : string.Empty;
                        value = Utilities.GetNamedValue(CHANGE_PHONE_AREACODE, phone.ChangeList);
                        // Area code and number get a leading space and are then trimmed, which
                        // leaves just the trimmed value. For example, "20 " becomes " 20 " and
                        // then "20".
                        areaCode = value != null ? " " + value.ToString() : string.Empty;
                        value = Utilities.GetNamedValue(CHANGE_PHONE_NUMBER, phone.ChangeList);
                        number = value != null ? " " + value.ToString() : string.Empty;

                        countryCode = countryCode.Trim();
                        areaCode = areaCode.Trim();
                        number = number.Trim();
                    }

                    // "type" is read through the indexer, so a phone without a type throws
                    // KeyNotFoundException. An unrecognised type such as "home" gives null, and
                    // that phone produces no result.
                    TraderContactValues values = GetTraderContactValues(contact, phone.ChangeList[CHANGE_PHONE_TYPE].ToString());

                    if (values != null)
                    {
                        foreach (TraderContactValue value1 in values)
                        {
                            // Only the first preferred value is written. A collection with no
                            // preferred value takes no change and yields no result.
                            if (value1.IsPreferredValue)
                            {
                                value1.ValueCountryCode = countryCode;
                                value1.ValueAreaCode = areaCode;
                                value1.ValueSubscriberNumber = number;

                                ERPTransactionResult result = new ERPTransactionResult();
                                result.Action = phone.ChangeType;
                                result.ForeignID = phone.ForeignID;
                                result.ERPID = phone.LocalID;
                                // Message holds the lowercased type, for example "mobile".
                                // CreateOrUpdateAccount feeds it back to GetTraderContactValues to
                                // find the saved value's key.
                                result.Message = phone.ChangeList[CHANGE_PHONE_TYPE].ToString().ToLower();
                                result.Name = phone.Entity;
                                result.Status = ERPTransactionStatusEnum.Success;
                                ret.Add(result);
                                break;
                            }
                        }
                    }
                }
            }

            Logger.Debug("Sage.Web.Services.DataObjects.Traders.ProcessPhones complete.");
            return ret.ToArray();
        }

        /// <summary>
        /// Method to process all email details.
        /// </summary>
        /// <param name="contact"></param>
        /// <param name="details"></param>
        /// <returns></returns>
        protected ERPTransactionResult[] ProcessEmails(TraderContact contact, Dictionary<string, object> details)
        {
            // Writes the business email of a contact into its preferred email value. Any failure
            // is wrapped in an exception whose message starts with the email-processing text.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Traders.ProcessEmails({0}, {1})", contact, details));

            try
            {
                List<ERPTransactionResult> ret = new List<ERPTransactionResult>();
                foreach (DataChange change in details[CHANGE_EMAILS] as List<DataChange>)
                {
                    // An unexpected entity is logged and skipped. A change type of None below ends
                    // this emails change instead.
                    if (change.Entity.ToLower() != CHANGE_EMAILS)
                    {
                        Logger.Warn(string.Format("Unexpected Entity type \"{0}\" specified where type expected was {1}.", change.Entity.ToLower(), CHANGE_EMAILS));
                        continue;
                    }
                    foreach (DataChange email in change.ChangeList[CHANGE_EMAIL] as List<DataChange>)
                    {
                        if (email.ChangeType == ERPTransactionActionEnum.None)
                        {
                            Logger.Warn(string.Format("Unexpected Change type \"{0}\" specified.", email.ChangeType));
                            break;
                        }

                        object value;
                        // An email with no "type" is treated as business. One with any other type
                        // is logged and skipped.
                        if (email.ChangeList.TryGetValue("type", out value) && email.ChangeList["type"].ToString().ToLower() != "business")
                        {
                            Logger.Warn(string.Format("Ignoring Email type \"{0}\".", email.ChangeList["type"]));
                            continue;
                        }

                        string emailaddress = string.Empty;
                        // Deleted writes an empty address. Created and Updated must supply one: if
                        // the lookup yields null, the ToString call throws, the key name is
                        // logged, and the exception is rethrown. Any other change type writes an
                        // empty string.
                        switch (email.ChangeType)
                        {
                            case ERPTransactionActionEnum.Deleted:
                                emailaddress = string.Empty;
                                break;
                            case ERPTransactionActionEnum.Created:
                            case ERPTransactionActionEnum.Updated:
                                try
                                {
                                    emailaddress = Utilities.GetNamedValue(CHANGE_EMAIL_EMAILADDRESS, email.ChangeList).ToString();
                                }
                                catch (Exception ex)
                                {
                                    Logger.Error(CHANGE_EMAIL_EMAILADDRESS);
                                    throw ex;
                                }

                                break;
                        }

                        //// Iterate the emails collection
                        foreach (TraderContactValue emailValue in contact.Emails)
                        {
                            if (emailValue.IsPreferredValue)
                            {
                                emailValue.Value = emailaddress;

                                ERPTransactionResult result = new ERPTransactionResult();
                                result.Action = email.ChangeType;
                                result.ForeignID = email.ForeignID;
                                result.ERPID = email.LocalID;
                                // Message is set to the entity name. If that name is "email" in
                                // any case, CreateOrUpdateAccount maps it to the Emails collection
                                // when it fills in this result's ERPID.
                                result.Message = email.Entity;
                                result.Name = email.Entity;
                                result.Status = ERPTransactionStatusEnum.Success;
                                ret.Add(result);
                                break;
                            }
                        }
                    }
                }

                ERPTransactionResult[] results = ret.ToArray();

                Logger.Debug("Sage.Web.Services.DataObjects.Traders.ProcessEmails complete.");
                return results;
            }
            catch (Exception e)
            {
                // Exceptions from the whole loop, including the rethrown lookup failure, end here
                // and are wrapped once with the prefixed message.
                string message = string.Format("Error processesing emails: {0}.", e.Message);
                Logger.Error(message, e);
                throw new Exception(message, e);
            }
        }

        /// <summary>
        /// Method to process all contact details.
        /// </summary>
        /// <param name="contactName">The name of the contact found in Objects.</param>
        /// <returns>An array of results statuses for any other objects created in the interface.</returns>
        protected ERPTransactionResult[] ProcessContactDetails(Trader _entity, TraderContact contact, Dictionary<string, object> details, out string contactName)
        {
            // Applies a person's fields to one contact and collects the phone and email results.
            // The contact's name is returned for later key matching.
            List<ERPTransactionResult> ret = new List<ERPTransactionResult>();
            object value = null;

            // A missing salutation is looked up as an empty code. If the factory returns null, the
            // contact's current salutation is left unchanged.
            value = Utilities.GetNamedValue(CHANGE_PERSON_SALUTATION, details);
            if (value == null)
            {
                value = string.Empty;
            }
            Salutation salutation = SalutationFactory.Factory.FetchWithSalutationCode(value.ToString());
            if (salutation != null)
            {
                contact.Salutation = salutation;
            }

            // Every name part is overwritten. A key missing from details becomes an empty string,
            // so an update that omits MiddleName clears it.
            value = Utilities.GetNamedValue(CHANGE_PERSON_FIRSTNAME, details);
            contact.FirstName = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(CHANGE_PERSON_MIDDLENAME, details);
            contact.MiddleName = value != null ? value.ToString() : string.Empty;
            value = Utilities.GetNamedValue(CHANGE_PERSON_LASTNAME, details);
            contact.LastName = value != null ? value.ToString() : string.Empty;
            // Read after the name parts are assigned, so it is the contact's name at that point.
            // ProcessPeople stores it in a created person's Message.
            contactName = contact.ContactName;

            // Phones are handled before emails. Both add to the same result list in that order.
            if (details.ContainsKey(CHANGE_PHONES))
            {
                ERPTransactionResult[] rets = ProcessPhones(contact, details);
                ret.AddRange(rets);
            }

            if (details.ContainsKey(CHANGE_EMAILS))
            {
                ERPTransactionResult[] rets = ProcessEmails(contact, details);
                ret.AddRange(rets);
            }

            value = Utilities.GetNamedValue(CHANGE_PERSON_PRIMARYPERSON, details);
            // Convert.ToBoolean of null is false, so a missing PrimaryPerson leaves the trader's
            // default contact unchanged.
            bool isPrimaryPerson = Convert.ToBoolean(value);

            if (isPrimaryPerson)
            {
                _entity.SetDefaultContact(contact);
            }

            // The website is written only when the key is present with a non-null value. It goes
            // into every preferred website value, because this loop does not break after the
            // first.
            if (details.ContainsKey(Sage.Web.Services.DataObjects.Person.CHANGE_WEBSITE))
            {
                value = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.Person.CHANGE_WEBSITE, details);
                if (value != null)
                {
                    foreach (TraderContactValue webValue in contact.Websites)
                    {
                        if (webValue.IsPreferredValue)
                        {
                            webValue.Value = value.ToString();
                        }
                    }
                }
            }

            return ret.ToArray();
        }
        #endregion

        // Contains the common processing tasks for Customers and Suppliers
        protected ERPTransactionResult CreateOrUpdateAccount(DataChange dataChange)
        {
            // The shared create/update path. It applies every part of the change to one trader,
            // saves it once, then fills in IDs that exist only after saving.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Traders.CreateOrUpdateAccount({0})", dataChange));

            if (dataChange == null)
            {
                throw new ArgumentNullException("dataChange");
            }
            // Updates and deletes must name the target through LocalID. Creates may omit it.
            if ((dataChange.ChangeType == ERPTransactionActionEnum.Updated) || (dataChange.ChangeType == ERPTransactionActionEnum.Deleted))
            {
                if (string.IsNullOrEmpty(dataChange.LocalID))
                {
                    throw new ArgumentOutOfRangeException("LocalID must be specified on Update or Delete.", "dataChange.LocalID");
                }
            }

            // A single account result is built, and phone, address and contact results are
            // attached to it as sub-results.
            ERPTransactionResult results = new ERPTransactionResult();

            //// The list of items already processed from the ChangeList
            List<string> processed = new List<string>();
            bool prospectQuotesExist = false;

            try
            {
                //Get the CRM ID of the Account
                long crmID = Convert.ToInt64(dataChange.ChangeList[CyraliaDataWrapper.CHANGES_FOREIGNID]);
                //Get the Currency of the Account in the CRM
                string crmCurrency = Convert.ToString(dataChange.ChangeList[Traders.CHANGE_CURRENCY]);
                //Get the Account Name
                String accountRef = string.Empty;
                // The account name is optional and is used only in the prospect-quote currency
                // error message.
                if (dataChange.ChangeList.ContainsKey(Traders.CHANGE_ACCOUNTNAME))
                {
                    accountRef = Convert.ToString(dataChange.ChangeList[Traders.CHANGE_ACCOUNTNAME]);
                }
                //Check to see if there are any prospect quotes for this account with the same currency
                //We need to check that there are no prospect quotes which cannot be assigned to this account to avoid creating the account without
                //moving the prospect quotes
                prospectQuotesExist = CheckForProspectQuotes(crmID, crmCurrency, accountRef);
                //Get the trader
                Trader _entity = GetTrader(dataChange);
                // Scalar fields are applied first, then the derived class's account fields, then
                // the nested collections. Each ProcessData call adds its key to `processed`.
                ProcessUpdatedTrader(dataChange, processed, _entity);
                ProcessAccount(dataChange, processed, _entity);

                ERPTransactionResult[] rets = null;
                if (ProcessData(dataChange, processed, Traders.CHANGE_PHONES))
                {
                    // Main phone results may carry an ERPID starting "0-" while the trader is
                    // unsaved. They are patched further down.
                    rets = ProcessMainPhones(_entity, dataChange.ChangeList[Traders.CHANGE_PHONES] as List<DataChange>);
                }

                ERPTransactionResult[] retAddress = null;
                if (ProcessData(dataChange, processed, Traders.CHANGE_ADDRESSES))
                {
                    retAddress = ProcessAddresses(_entity, dataChange.ChangeList[Traders.CHANGE_ADDRESSES] as List<DataChange>);
                }

                ERPTransactionResult[] retContacts = null;
                // ProcessData marks the key and reports presence. ProcessPeople then receives the
                // list stored under it.
                if (ProcessData(dataChange, processed, Traders.CHANGE_PEOPLE))
                {
                    //// A Contact cannot be a replace by "Main" contact, the main contact is set by the
                    //// person.primaryperson flag when Iterating through the list of people
                    retContacts = ProcessPeople(_entity, dataChange.ChangeList[Traders.CHANGE_PEOPLE] as List<DataChange>);
                }

                //// Update the multi-level values to the database
                PersistentObjectTransaction transaction = new PersistentObjectTransaction();
                using (transaction)
                {
                    // IsDirty is forced to true before Update, so the save runs whether or not the
                    // setters above flagged the trader as changed. The single Commit covers the
                    // trader and the child objects saved with it.
                    _entity.IsDirty = true;
                    _entity.Update();

                    transaction.Commit();
                }

                //// ProcessAccount was successful
                results.Action = dataChange.ChangeType;
                results.ForeignID = dataChange.ForeignID;
                results.ERPID = GetTraderPrimaryKey(_entity);
                results.Message = "Account processed.";
                results.Name = dataChange.Entity;
                results.Status = ERPTransactionStatusEnum.Success;

                // The trader is re-read by its saved key, so keys created during the save can be
                // read: main address, contacts and contact values. A missing trader here is
                // treated as a failed update.
                _entity = GetTrader(Convert.ToInt64(results.ERPID));
                if (_entity == null)
                {
                    Logger.Error("The trader has been updated without an exception being thrown; but the trader cannot be located in the database");
                    throw new InvalidOperationException("Update of Trader Entity failed without data exception");
                }

                //// Phones of a new trader carry no account ID yet, so give them the saved one
                if (rets != null)
                {
                    foreach (ERPTransactionResult phoneResult in rets)
                    {
                        // Patches phone IDs built before the trader had an account ID. For
                        // example, ERPID "0-Business" with Message "Business Trader phone
                        // processed." is split on spaces, and words[0] "Business" turns the ID
                        // into "1234-Business" when the saved key is 1234.
                        if (phoneResult.ERPID.Substring(0, 2) == "0-")
                        {
                            string[] words = phoneResult.Message.Split(" ".ToCharArray());
                            phoneResult.ERPID = string.Format("{0}-{1}", results.ERPID, words[0]);
                        }

                        results.AddSubResult(phoneResult);
                    }
                }

                if (retAddress != null && retAddress.Length > 0)
                {
                    for (int i = 0; i < retAddress.Length; i++)
                    {
                        // Only successful address results whose ERPID is "0" are patched, to the
                        // saved main address key. Shipping and warning results keep their IDs.
                        if (retAddress[i].Status == ERPTransactionStatusEnum.Success && retAddress[i].ERPID == "0")
                        {
                            retAddress[i].ERPID = _entity.MainAddress.PrimaryKey.GetDbKey().ToString();
                        }

                        results.AddSubResult(retAddress[i]);
                    }
                }

                if (retContacts != null)
                {
                    Sage.Accounting.TradeLedger.TraderContacts contacts = GetTraderContacts(_entity);
                    foreach (ERPTransactionResult result in retContacts)
                    {
                        int ret;
                        // A created person's result has an empty or non-numeric ERPID. The first
                        // contact whose ContactName equals the stored Message supplies the key,
                        // and Message is replaced. If no name matches, the result is left
                        // unchanged.
                        if (string.IsNullOrEmpty(result.ERPID) || !int.TryParse(result.ERPID, out ret))
                        {
                            foreach (TraderContact contact in contacts)
                            {
                                if (contact.ContactName == result.Message)
                                {
                                    result.ERPID = contact.PrimaryKey.GetDbKey().ToString();
                                    result.Message = "Contact processed.";

                                    break;
                                }
                            }
                        }

                        if (result.HasSubResults)
                        {
                            foreach (ERPTransactionResult subResult in result.GetSubResults())
                            {
                                int i;
                                // Phone and email sub-results without a numeric ERPID are resolved
                                // through the contact whose key equals the person's ERPID. Their
                                // Message picks the collection, and the first preferred value's
                                // key becomes the ERPID.
                                if (string.IsNullOrEmpty(subResult.ERPID) || !int.TryParse(subResult.ERPID, out i))
                                {
                                    // Contacts are fetched again for every sub-result instead of
                                    // reusing the collection obtained above.
                                    foreach (TraderContact contact in GetTraderContacts(_entity))
                                    {
                                        if (contact.PrimaryKey.GetDbKey().ToString() == result.ERPID)
                                        {
                                            TraderContactValues values = GetTraderContactValues(contact, subResult.Message);
                                            if (values == null)
                                            {
                                                // A Message that names no collection leaves the
                                                // sub-result's ERPID unchanged.
                                                break;
                                            }

                                            foreach (TraderContactValue value in values)
                                            {
                                                if (value.IsPreferredValue)
                                                {
                                                    subResult.ERPID = value.PrimaryKey.GetDbKey().ToString();
                                                    break;
                                                }
                                            }

                                            break;
                                        }
                                    }
                                }
                            }
                        }

                        results.AddSubResult(result);
                    }
                }
                //Convert the prospect quotes
                if (prospectQuotesExist)
                {
                    try
                    {
                        ConvertProspectQuotes(_entity, crmID);
                    }
                    catch (Exception ex1)
                    {
                        //There was a problem re-assigning the quotes so log this as a major problem
                        Logger.Debug("Sage.Web.Services.DataObjects.Traders.CreateOrUpdateAccount - Completed Sucessfully");
                        Logger.Error("Sage.Web.Services.DataObjects.Traders.CreateOrUpdateAccount - Failed to reassign prospect quotes");
                        throw ex1;
                    }
                }



                Logger.Debug("Sage.Web.Services.DataObjects.Traders.CreateOrUpdateAccount - Completed Sucessfully");
            }
            catch (Exception ex)
            {
                Logger.Error("Sage.Web.Services.DataObjects.Traders.CreateOrUpdateAccount - Failed");
                throw ex;
            }

            return results;
        }

        /// <summary>
        /// Method to process a Customer Business Entity, and return the data in an SData enabled object.
        /// </summary>
        /// <param name="entity">The business entity coming from Objects.</param>
        /// <returns>An SData business entity</returns>
        protected ERPData processEntity(Trader entity, string token)
        {
            // Flattens a trader into an outgoing record tagged with the given token, with phones
            // and the main address nested as lists.
            Logger.GetLogger().Debug(string.Format("({0}, {1})", entity, token));

            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }

            try
            {
                // Every record built here is marked create-or-update. Deletions go through
                // processDeletion instead.
                ERPChangeTypeEnum changeType = ERPChangeTypeEnum.ChangeCreateUpdate;

                ERPData retCustomer = new ERPData(token, changeType);
                // Values are added as the ledger returns them, unconverted apart from the payment
                // terms basis, which is sent as its integer value. A null TradingAccount,
                // DefaultTaxCode or CountryCode would throw here, and the exception is wrapped
                // below.
                retCustomer.DataList.Add(CHANGE_ACCOUNTNAME, entity.Name);
                retCustomer.DataList.Add(CHANGE_ACCOUNTBALANCE, entity.TradingAccount.Balance);
                retCustomer.DataList.Add(CHANGE_CREDITLIMIT, entity.TradingAccount.CreditLimit);
                retCustomer.DataList.Add(CHANGE_ONHOLD, entity.OnHold);
                retCustomer.DataList.Add(CHANGE_TERMSAGREED, entity.CreditInfo.TermsAgreed);
                retCustomer.DataList.Add(CHANGE_CURRENCY, entity.TradingAccount.Currency.CurrencyISOCode.Code);
                retCustomer.DataList.Add(CHANGE_TAXRATE, entity.DefaultTaxCode.SYSTaxRate);
                retCustomer.DataList.Add(CHANGE_PAYMENTTERMS, entity.PaymentTermsDays);
                retCustomer.DataList.Add(CHANGE_EARLYSETTLEMENTDISCOUNT, entity.EarlySettlementDiscountPercent);
                retCustomer.DataList.Add(CHANGE_ACCOUNTREFERENCE, entity.Reference);
                retCustomer.DataList.Add(CHANGE_SETTLEMENTDAYS, entity.EarlySettlementDiscountDays);
                retCustomer.DataList.Add(CHANGE_PAYMENTTERMSBASIS, (int)entity.PaymentTermsBasis);
                retCustomer.DataList.Add(CHANGE_TAXREGISTRATIONNUMBER, entity.TaxRegistrationCode);
                retCustomer.DataList.Add(CHANGE_COUNTRYCODE, entity.CountryCode.SYSCountryCode);
                retCustomer.DataList.Add(CHANGE_ORDERPRIORITY, entity.OrderPriority);
                retCustomer.DataList.Add(CHANGE_SHORTNAME, entity.ShortName);
                retCustomer.DataList.Add(CHANGE_WEBSITE, entity.MainWebSite);

                List<ERPData> pd = null;
                // Starts from any phones list already under the key, removing it so it can be
                // re-added after the two main phones are appended. Otherwise it starts from a new
                // list.
                if (retCustomer.DataList.ContainsKey(CHANGE_PHONES))
                {
                    // We need to massage this.
                    pd = retCustomer.DataList[CHANGE_PHONES] as List<ERPData>;
                    retCustomer.DataList.Remove(CHANGE_PHONES);
                }
                else
                {
                    pd = new List<ERPData>();
                }
                // Two phone records are always produced, Business and Fax, each built from the
                // trader's main country code, area code and subscriber number.
                ERPData erpd = new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate);
                erpd.DataList.Add("type", "Business");
                erpd.DataList.Add(CHANGE_PHONE_COUNTRYCODE, entity.MainTelephoneCountryCode);
                erpd.DataList.Add(CHANGE_PHONE_AREACODE, entity.MainTelephoneAreaCode);
                erpd.DataList.Add(CHANGE_PHONE_NUMBER, entity.MainTelephoneSubscriberNumber);
                pd.Add(erpd);

                erpd = new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate);
                erpd.DataList.Add("type", "Fax");
                erpd.DataList.Add(CHANGE_PHONE_COUNTRYCODE, entity.MainFaxCountryCode);
                erpd.DataList.Add(CHANGE_PHONE_AREACODE, entity.MainFaxAreaCode);
                erpd.DataList.Add(CHANGE_PHONE_NUMBER, entity.MainFaxSubscriberNumber);
                pd.Add(erpd);

                retCustomer.DataList.Add(CHANGE_PHONES, pd);


                // Now should we process the address
                Address address = new Address();
                List<ERPData> a = null;
                if (retCustomer.DataList.ContainsKey(CHANGE_ADDRESSES))
                {
                    a = retCustomer.DataList[CHANGE_ADDRESSES] as List<ERPData>;
                    retCustomer.DataList.Remove(CHANGE_ADDRESSES);
                }
                else
                {
                    a = new List<ERPData>();
                }

                // The main address is converted by Address.ProcessEntity and nested as a one-item
                // list under "addresses".
                ERPData addressEntity = address.ProcessEntity(entity.MainAddress, token);
                a.Add(addressEntity);

                retCustomer.DataList.Add(CHANGE_ADDRESSES, a);

                Logger.GetLogger().Debug("Complete");

                return retCustomer;
            }
            catch (Exception ex)
            {
                // Failures are logged and rethrown wrapped in an exception carrying the same
                // message.
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Builds a delete record for a delete-log entry. The row version bytes, converted to a
        /// string, serve as the record's token.
        /// </summary>
        protected ERPData processDeletion(Sage.Accounting.Integration.CRM.DeleteLog deletion)
        {
            if (deletion == null)
            {
                throw new ArgumentNullException("deletion", "Cannot process Null Delete Log entry");
            }

            //// Convert the OpLock to a string
            string oplock = Sage.Web.Services.Framework.ConversionHelper.ByteArrayToString(deletion.OpLock);

            //// add a new ERPdata object on the response set
            ERPData response = new ERPData(oplock, ERPChangeTypeEnum.ChangeDelete);
            // The foreign ID is written under both the foreign-id key and PrimaryKey.
            response.DataList.Add(ERPData.FOREIGN_ID, deletion.ForeignID);
            response.DataList.Add(CHANGE_PRIMARYKEY, deletion.ForeignID);

            return response;
        }

        /// <summary>
        /// Go searching for the list change and if it exists add it to the
        /// list of processed objects and return true so it will be processed.
        /// </summary>
        /// <param name="detailsToCreate"></param>
        /// <param name="processed"></param>
        /// <param name="FieldToProcess"></param>
        /// <returns></returns>
        protected bool ProcessData(DataChange detailsToCreate, List<string> processed, string FieldToProcess)
        {
            // Returns true when the key is present, even with a null value, and appends the key to
            // `processed`. Nothing prevents duplicates, so calling it twice for one key adds the
            // key twice.
            bool process = false;

            if (detailsToCreate.ChangeList.ContainsKey(FieldToProcess))
            {
                // Mark this as having been processed
                processed.Add(FieldToProcess);
                process = true;
            }

            return process;
        }

        /// <summary>
        /// Method to process all addresses.
        /// </summary>
        /// <param name="changes">The list of changes.</param>
        /// <returns>An array of results statuses.</returns>
        protected ERPTransactionResult[] ProcessAddresses(Trader trader, List<DataChange> changes)
        {
            // Expects exactly one "addresses" change holding the address list. Zero or two changes
            // throw ArgumentOutOfRangeException.
            if (trader == null)
            {
                throw new ArgumentNullException("trader");
            }
            if (changes == null)
            {
                throw new ArgumentNullException("changes");
            }
            if (changes.Count != 1)
            {
                throw new ArgumentOutOfRangeException("changes", "The list of data changes must have one and only one change.");
            }

            List<DataChange> addresses = new List<DataChange>();
            List<ERPTransactionResult> rets = new List<ERPTransactionResult>();
            ERPTransactionResult ret = null;
            DataChange rootChanges = changes[0];

            // A root entity other than "addresses" returns null. CreateOrUpdateAccount checks for
            // null before using the result.
            if (rootChanges.Entity.ToLower() != CHANGE_ADDRESSES)
            {
                return null;
            }

            // Each item is handed to ProcessAddress. Items that are not "address" come back null
            // and are dropped from the results.
            addresses = rootChanges.ChangeList[CHANGE_ADDRESS] as List<DataChange>;
            //// Start to run through the address detail list
            foreach (DataChange address in addresses)
            {
                ret = ProcessAddress(trader, address);
                if (ret != null)
                {
                    rets.Add(ret);
                }
            }

            return rets.ToArray();
        }

        /// <summary>
        /// Method to process a main or shipping address change.
        /// </summary>
        /// <param name="trader">The trader to modify the address on.</param>
        /// <param name="oAddressChange">The address change.</param>
        /// <returns>The result of the address change.</returns>
        protected ERPTransactionResult ProcessAddress(Trader trader, DataChange oAddressChange)
        {
            // Applies one address change. A primary address goes onto the trader's main address; a
            // shipping address creates or updates a customer delivery address; any other address
            // yields a warning result.
            Logger.GetLogger().Debug(string.Format("({0})", oAddressChange));

            if (trader == null)
            {
                throw new ArgumentNullException("trader");
            }
            if (oAddressChange == null)
            {
                throw new ArgumentNullException("oAddressChange");
            }

            ERPTransactionResult ret = new ERPTransactionResult();
            try
            {
                // A non-address entity returns null, so ProcessAddresses leaves it out of the
                // results.
                if (oAddressChange.Entity.ToLower() != CHANGE_ADDRESS)
                {
                    return null;
                }

                AddressData oAddressData = new AddressData();
                switch (oAddressChange.ChangeType)
                {
                    case ERPTransactionActionEnum.Created:
                    case ERPTransactionActionEnum.Updated:
                        // The trader's own country code is the fallback when the change names no
                        // country.
                        oAddressData = GetAddressData(oAddressChange, trader.CountryCode);
                        // Process a Main Trader Address
                        if (oAddressChange.ChangeList.ContainsKey("PrimaryAddress") && Convert.ToBoolean(oAddressChange.ChangeList["PrimaryAddress"]))
                        {
                            
                            // The primary flag is checked before the type, so an address marked
                            // both primary and shipping updates only the main address. The country
                            // is copied only when segmented addresses are on.
                            trader.MainAddress.AddressLine1 = oAddressData.AddressLine1;
                            trader.MainAddress.AddressLine2 = oAddressData.AddressLine2;
                            trader.MainAddress.AddressLine3 = oAddressData.AddressLine3;
                            trader.MainAddress.AddressLine4 = oAddressData.AddressLine4;
                            trader.MainAddress.City = oAddressData.City;
                            trader.MainAddress.County = oAddressData.County;
                            trader.MainAddress.PostCode = oAddressData.PostCode;
                            if (oAddressData.UseSegmentedAddress)
                            {
                                trader.MainAddress.AddressCountryCode = oAddressData.AddressCountryCode;
                            }

                            ret.Action = oAddressChange.ChangeType;
                            // For a trader not yet saved, this key can be "0".
                            // CreateOrUpdateAccount replaces it with the key read after saving.
                            ret.ERPID = trader.MainAddress.PrimaryKey.GetDbKey().ToString();
                            ret.Message = "Address processed.";
                            ret.Name = oAddressChange.Entity;
                            ret.Status = ERPTransactionStatusEnum.Success;
                            ret.ForeignID = oAddressChange.ForeignID;
                        }
                        //// Check if it's a shipping address
                        else if (oAddressChange.ChangeList.ContainsKey(CHANGE_PERSON_TYPE) && oAddressChange.ChangeList[CHANGE_PERSON_TYPE].ToString().Contains("Shipping"))
                        {
                            // Shipping addresses become customer delivery addresses, so the trader
                            // is cast to Customer below. A supplier would throw
                            // InvalidCastException, which the catch wraps.
                            Logger.GetLogger().Info("Processing shipping address");
                            //// If shipping address entered then we don't want to erroneously return false
                            bool bStatus = true;

                            Sage.Accounting.SOP.CustDeliveryAddress oCustDeliveryAddress = null;
                            // With no LocalId, a new delivery address is made and given a
                            // description that no delivery address of this customer already uses.
                            // The loop tries AddressLine1, then AddressLine1 followed by " 1", "
                            // 2" and so on. For example, if "1 High St" is taken and "1 High St 1"
                            // is free, the latter is used.
                            if (string.IsNullOrEmpty(oAddressData.LocalId))
                            {
                                oCustDeliveryAddress = new Sage.Accounting.SOP.CustDeliveryAddress();
                                Sage.Accounting.SOP.CustDeliveryAddresses oCustDeliveryAddresses = new Sage.Accounting.SOP.CustDeliveryAddresses();
                                string addressDescription = oAddressData.AddressLine1;
                                bool addressDerivationDone = false;
                                int addressCount = 0;
                                while (addressDerivationDone == false)
                                {
                                    Logger.GetLogger().Info(string.Format("Using new shipping address description: '{0}'", addressDescription));
                                    //// Seeing as there is no Live Shipping Address entered will create a new and attach to customer
                                    oCustDeliveryAddresses.Query.Filters.Clear();
                                    oCustDeliveryAddresses.Query.Filters.Add(new Sage.ObjectStore.Filter("Description", addressDescription));
                                    oCustDeliveryAddresses.Query.Filters.Add(new Sage.ObjectStore.Filter("CustomerDbKey", trader.PrimaryKey));
                                    oCustDeliveryAddresses.Find();

                                    if (oCustDeliveryAddresses.IsEmpty)
                                    {
                                        //// No delivery address of the customer uses this description yet
                                        addressDerivationDone = true;
                                        oCustDeliveryAddress.Description = addressDescription;
                                    }
                                    else
                                    {
                                        addressCount++;
                                        addressDescription = oAddressData.AddressLine1 + " " + addressCount.ToString();
                                    }
                                }
                            }
                            else
                            {
                                ////Check the delivery address exists - always true or report error
                                Sage.Accounting.SOP.CustDeliveryAddresses oCustDelAddress = new Sage.Accounting.SOP.CustDeliveryAddresses();
                                // With a LocalId, the delivery address is looked up by its ID. If
                                // none is found, the result becomes a RecoverableError warning,
                                // with a new GUID standing in for a missing ForeignID or LocalID.
                                Filter filter = new Sage.ObjectStore.Filter("CustDeliveryAddressID", oAddressData.LocalId);
                                oCustDelAddress.Query.Filters.Add(filter);
                                oCustDelAddress.Find();

                                if (oCustDelAddress.IsEmpty)
                                {
                                    //// Couldn't find Delivery Address
                                    string strMessage = string.Format("Cannot locate a delivery address with primary key: '{0}'. Check main customer address reference.", oAddressData.LocalId);
                                    Logger.GetLogger().Warn(strMessage);
                                    bStatus = false;
                                    ret.Action = oAddressChange.ChangeType;
                                    ret.ForeignID = string.IsNullOrEmpty(oAddressChange.ForeignID) ? System.Guid.NewGuid().ToString() : oAddressChange.ForeignID;
                                    ret.ERPID = string.IsNullOrEmpty(oAddressChange.LocalID) ? System.Guid.NewGuid().ToString() : oAddressChange.LocalID;
                                    ret.Message = strMessage;
                                    ret.Name = oAddressChange.Entity;
                                    ret.Status = ERPTransactionStatusEnum.RecoverableError;
                                }
                                else
                                {
                                    oCustDeliveryAddress = oCustDelAddress.First;
                                }
                            }

                            ////If the status is ok then do the update
                            if (bStatus == true)
                            {
                                // Every address field is overwritten from the change. The postal
                                // contact comes from "AddressPostalContact" and defaults to an
                                // empty string.
                                oCustDeliveryAddress.Customer = (Sage.Accounting.SalesLedger.Customer)trader;
                                oCustDeliveryAddress.AddressLine1 = oAddressData.AddressLine1;
                                oCustDeliveryAddress.AddressLine2 = oAddressData.AddressLine2;
                                oCustDeliveryAddress.AddressLine3 = oAddressData.AddressLine3;
                                oCustDeliveryAddress.AddressLine4 = oAddressData.AddressLine4;
                                oCustDeliveryAddress.City = oAddressData.City;
                                oCustDeliveryAddress.County = oAddressData.County;
                                oCustDeliveryAddress.PostCode = oAddressData.PostCode;

                                object value;
                                value = Utilities.GetNamedValue("AddressPostalContact", oAddressChange.ChangeList);
                                oCustDeliveryAddress.Contact = value != null ? value.ToString() : string.Empty;

                                if (oAddressData.UseSegmentedAddress)
                                {
                                    oCustDeliveryAddress.AddressCountryCode = oAddressData.AddressCountryCode;
                                }

                                // Saved immediately by its own Update call, separately from the
                                // trader save in CreateOrUpdateAccount.
                                oCustDeliveryAddress.Update();

                                ret.Action = oAddressChange.ChangeType;
                                // The ERPID is the delivery address's own key, not the trader's.
                                ret.ERPID = oCustDeliveryAddress.CustDeliveryAddress.ToString();
                                ret.Message = "SOP Customer delivery address processed.";
                                ret.Name = oAddressChange.Entity;
                                ret.Status = ERPTransactionStatusEnum.Success;
                                ret.ForeignID = oAddressChange.ForeignID;
                            }
                        }
                        else
                        {
                            ////Not a main address or shipping address, so just return no action
                            ret.Action = oAddressChange.ChangeType;
                            // Addresses that are neither primary nor shipping change nothing. They
                            // are reported as RecoverableError so the caller can see why the
                            // address was ignored, with GUIDs filling any missing IDs.
                            ret.ForeignID = !string.IsNullOrEmpty(oAddressChange.ForeignID) ? oAddressChange.ForeignID : System.Guid.NewGuid().ToString();
                            ret.ERPID = !string.IsNullOrEmpty(oAddressChange.LocalID) ? oAddressChange.LocalID : System.Guid.NewGuid().ToString();
                            ret.Message = "Address not processed: Only the address marked as the Primary Address will be processed.";
                            ret.Name = oAddressChange.Entity;
                            ret.Status = ERPTransactionStatusEnum.RecoverableError; ////This is a warning so the user can see why the address as been ignored and save the e-mail change which is returned
                        }
                        break;
                    case ERPTransactionActionEnum.Deleted:
                        // The main address is cleared only when the change's local id equals its
                        // key. The country is reset to the trader's country rather than left
                        // empty. A missing local id key throws from the indexer. The result is
                        // Success whether or not the keys matched.
                        if (trader.MainAddress.PrimaryKey.GetDbKey() == Convert.ToInt64(oAddressChange.ChangeList[CyraliaDataWrapper.CHANGES_LOCALID].ToString()))
                        {
                            //// Clear the address details
                            trader.MainAddress.AddressLine1 = string.Empty;
                            trader.MainAddress.AddressLine2 = string.Empty;
                            trader.MainAddress.AddressLine3 = string.Empty;
                            trader.MainAddress.AddressLine4 = string.Empty;
                            trader.MainAddress.City = string.Empty;
                            trader.MainAddress.County = string.Empty;
                            trader.MainAddress.AddressCountryCode = trader.CountryCode;
                            trader.MainAddress.PostCode = string.Empty;
                        }

                        ret.Action = oAddressChange.ChangeType;
                        ret.ERPID = trader.MainAddress.PrimaryKey.GetDbKey().ToString();
                        ret.Message = "Address deleted.";
                        ret.Name = oAddressChange.Entity;
                        ret.Status = ERPTransactionStatusEnum.Success;
                        ret.ForeignID = oAddressChange.ForeignID;
                        break;
                }

                Logger.GetLogger().Debug("Complete");

                return ret;
            }
            catch (Exception ex)
            {
                // Any failure is logged and wrapped, keeping the original message.
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Method to process the main telephone and fax changes.
        /// </summary>
        /// <param name="trader">The trader to modify the main phones on.</param>
        /// <param name="changes">The list of changes contained within the phones node.</param>
        /// <returns>An array of results, one result for each value updated.</returns>
        protected ERPTransactionResult[] ProcessMainPhones(Trader trader, List<DataChange> changes)
        {
            // Sets the trader's main telephone and fax from the phones changes, one result per
            // phone with a recognised change type and a type value. The trader itself is not
            // null-checked.
            if (changes == null)
            {
                throw new ArgumentNullException("changes");
            }

            List<ERPTransactionResult> retResults = new List<ERPTransactionResult>();

            object value = null;
            string countryCode, areaCode, phoneNumber;
            foreach (DataChange change in changes)
            {
                // The first change whose entity is not "phones" ends the loop. A phones change
                // with an empty ChangeList, or a null "phone" entry, throws.
                if (change.Entity.ToLower() != CHANGE_PHONES)
                {
                    break;
                }

                if (change.ChangeList.Count < 1 || change.ChangeList[CHANGE_PHONE] == null)
                {
                    throw new Exception("There were no phones specified in the phons node. There is nothing to update.");
                }

                //// Process the change
                foreach (DataChange phone in change.ChangeList[CHANGE_PHONE] as List<DataChange>)
                {

                    // The first item whose entity is not "phone" ends this phones change.
                    if (phone.Entity.ToLower() != CHANGE_PHONE)
                    {
                        break;
                    }

                    value = null;
                    countryCode = string.Empty;
                    areaCode = string.Empty;
                    phoneNumber = string.Empty;
                    ERPTransactionResult result = null;
                    // The phone must carry a type. Only "business" and "fax" change the trader,
                    // but any other type still produces a Success result.
                    switch (phone.ChangeType)
                    {
                        case ERPTransactionActionEnum.Created:
                        case ERPTransactionActionEnum.Updated:
                            value = Utilities.GetNamedValue("type", phone.ChangeList);
                            if (value != null)
                            {
                                string type = value.ToString();
                                // Each part defaults to an empty string, so a created or updated
                                // phone that omits a part clears it.
                                countryCode = Utilities.GetNamedValue(CHANGE_PHONE_COUNTRYCODE, phone.ChangeList, string.Empty);
                                areaCode = Utilities.GetNamedValue(CHANGE_PHONE_AREACODE, phone.ChangeList, string.Empty);
                                phoneNumber = Utilities.GetNamedValue(CHANGE_PHONE_NUMBER, phone.ChangeList, string.Empty);

                                switch (type.ToLower())
                                {
                                    case "business":
                                        trader.MainTelephoneCountryCode = countryCode;
                                        trader.MainTelephoneAreaCode = areaCode;
                                        trader.MainTelephoneSubscriberNumber = phoneNumber;
                                        break;
                                    case "fax":
                                        trader.MainFaxCountryCode = countryCode;
                                        trader.MainFaxAreaCode = areaCode;
                                        trader.MainFaxSubscriberNumber = phoneNumber;
                                        break;
                                }

                                result = new ERPTransactionResult();
                                result.Action = phone.ChangeType;
                                // The ID is the trading account ID and the type as sent, for
                                // example "57-Business". An unsaved trader yields "0-Business",
                                // which CreateOrUpdateAccount rewrites after saving.
                                result.ERPID = string.Format("{0}-{1}", trader.TradingAccountID, type);
                                result.Message = string.Format("{0} Trader phone processed.", type);
                                result.Name = phone.Entity;
                                result.Status = ERPTransactionStatusEnum.Success;
                                result.ForeignID = phone.ForeignID;
                                retResults.Add(result);
                            }
                            break;
                        // Deletion blanks all three parts of the named phone, and the result
                        // reports it as deleted.
                        case ERPTransactionActionEnum.Deleted:
                            value = Utilities.GetNamedValue("type", phone.ChangeList);
                            if (value != null)
                            {
                                string type = value.ToString();
                                switch (type.ToLower())
                                {
                                    case "business":
                                        trader.MainTelephoneCountryCode = string.Empty;
                                        trader.MainTelephoneAreaCode = string.Empty;
                                        trader.MainTelephoneSubscriberNumber = string.Empty;
                                        break;
                                    case "fax":
                                        trader.MainFaxCountryCode = string.Empty;
                                        trader.MainFaxAreaCode = string.Empty;
                                        trader.MainFaxSubscriberNumber = string.Empty;
                                        break;
                                }

                                result = new ERPTransactionResult();
                                result.Action = phone.ChangeType;
                                result.ERPID = string.Format("{0}-{1}", trader.TradingAccountID, type);
                                result.Message = string.Format("{0} Trader phone deleted.", type);
                                result.Name = phone.Entity;
                                result.Status = ERPTransactionStatusEnum.Success;
                                result.ForeignID = phone.ForeignID;
                                retResults.Add(result);
                            }
                            break;
                    }
                }
            }

            ERPTransactionResult[] rets = retResults.ToArray();

            return rets;

        }

        /// <summary>
        /// Method to process the trader update properties.
        /// </summary>
        /// <param name="change">The change holding the details to process.</param>
        /// <param name="processed">The list of details already processed.</param>
        /// <param name="entity">The trader to process the updates on.</param>
        protected void ProcessUpdatedTrader(DataChange change, List<string> processed, Trader entity)
        {
            // Copies the shared account fields that are present in the change onto the trader.
            // Each one is recorded through ProcessData, and extension fields are handled last.
            Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", change, processed, entity));

            if (change == null)
            {
                throw new ArgumentNullException("change");
            }
            if (processed == null)
            {
                throw new ArgumentNullException("processed");
            }
            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }

            TradeLedger tradeLedger = null;
            string shortName = string.Empty;

            //// Set the Account Name
            if (ProcessData(change, processed, CHANGE_ACCOUNTNAME))
            {
                entity.Name = change.ChangeList[CHANGE_ACCOUNTNAME].ToString();
            }

            // The short name applies only on create and is cut to 8 characters, so "ABCDEFGHIJ"
            // becomes "ABCDEFGH". On update the key is still marked processed but ignored.
            if (ProcessData(change, processed, CHANGE_SHORTNAME))
            {
                if (change.ChangeType == ERPTransactionActionEnum.Created)
                {
                    shortName = change.ChangeList[CHANGE_SHORTNAME].ToString();
                    if (shortName.Length > 8)
                    {
                        shortName = shortName.Substring(0, 8);
                    }

                    entity.ShortName = shortName;
                }
            }

            tradeLedger = GetTradeLedger();

            ////Only need to process if the interface is creating the reference, the user should not be able to change it on an update - U2 in Sage
            if (change.ChangeType == ERPTransactionActionEnum.Created)
            {
                // A reference is set only on create, and only when the ledger does not generate
                // references itself. A supplied reference is cut to 8 characters and uppercased,
                // so "acme-ltd-uk" becomes "ACME-LTD". An empty one is taken from
                // GetNextAccountReference.
                if (!tradeLedger.GenerateAccountReference)
                {
                    string strAccountReference = string.Empty;
                    // In every other case AccountReference is not added to `processed`.
                    if (ProcessData(change, processed, CHANGE_ACCOUNTREFERENCE))
                    {
                        strAccountReference = System.Convert.ToString(change.ChangeList[CHANGE_ACCOUNTREFERENCE]);
                    }

                    if (strAccountReference == null || strAccountReference.Length < 1)
                    {
                        ////Get the next account reference
                        strAccountReference = GetNextAccountReference();
                    }
                    else
                    {
                        ////If the refererence is longer than the maximum allowed size then lets make it shorter to avoid a data error
                        if (strAccountReference.Length > 8)
                        {
                            strAccountReference = strAccountReference.Substring(0, 8);
                        }
                    }

                    entity.Reference = strAccountReference.ToUpper();
                }
            }

            if (ProcessData(change, processed, CHANGE_ONHOLD))
            {
                bool onHold = false;
                try
                {
                    // bool.Parse accepts "true" or "false" in any case. Anything else falls back
                    // to comparing with "Y", so "Y" means on hold, while "y" or "N" mean not on
                    // hold.
                    onHold = bool.Parse(change.ChangeList[CHANGE_ONHOLD].ToString());
                }
                catch
                {
                    onHold = change.ChangeList[CHANGE_ONHOLD].ToString() == "Y" ? true : false;
                }

                entity.OnHold = onHold;
            }

            if (ProcessData(change, processed, CHANGE_ORDERPRIORITY))
            {
                entity.OrderPriority = change.ChangeList[CHANGE_ORDERPRIORITY].ToString();
            }

            if (ProcessData(change, processed, CHANGE_TAXRATE))
            {
                // The tax rate arrives as a number, is converted to short, and is resolved to a
                // tax code by TaxRate.GetTaxCode.
                short taxRate = -1;
                TaxCode taxCode = null;
                TaxRate oTaxRate = new TaxRate();

                //// Set the tax rate
                taxRate = Convert.ToInt16(change.ChangeList[CHANGE_TAXRATE]);
                taxCode = oTaxRate.GetTaxCode(taxRate);
                entity.DefaultTaxCode = taxCode;
            }

            if (ProcessData(change, processed, CHANGE_TAXREGISTRATIONNUMBER))
            {
                try
                {
                    entity.TaxRegistrationCode = change.ChangeList[CHANGE_TAXREGISTRATIONNUMBER].ToString();
                }
                catch (Sage.Accounting.Exceptions.Ex10741Exception)
                {
                    ////Invalid tax reference number
                    ////Allow the account to be created even though the tax reference number validation fails and is incorrect - this will allow the user to amend in the UI afterwards
                    ////Instead of throwing exception.
                }
            }

            if (ProcessData(change, processed, CHANGE_CREDITLIMIT))
            {
                // The amount goes through ToString and Convert.ToDecimal, so the text is parsed
                // with the current culture's number format.
                entity.TradingAccount.CreditLimit = Convert.ToDecimal(change.ChangeList[CHANGE_CREDITLIMIT].ToString());
            }

            if (ProcessData(change, processed, CHANGE_EARLYSETTLEMENTDISCOUNT))
            {
                entity.EarlySettlementDiscountPercent = Convert.ToDecimal(change.ChangeList[CHANGE_EARLYSETTLEMENTDISCOUNT].ToString());
            }

            if (ProcessData(change, processed, CHANGE_SETTLEMENTDAYS))
            {
                // Settlement days and payment terms are converted to short, so a value above 32767
                // throws OverflowException.
                entity.EarlySettlementDiscountDays = Convert.ToInt16(change.ChangeList[CHANGE_SETTLEMENTDAYS].ToString());
            }

            if (ProcessData(change, processed, CHANGE_PAYMENTTERMS))
            {
                entity.PaymentTermsDays = Convert.ToInt16(change.ChangeList[CHANGE_PAYMENTTERMS].ToString());
            }

            if (ProcessData(change, processed, CHANGE_WEBSITE))
            {
                entity.MainWebSite = change.ChangeList[CHANGE_WEBSITE].ToString();
            }

            if (ProcessData(change, processed, CHANGE_PAYMENTTERMSBASIS))
            {
                // The basis arrives as the enum's integer value. Enum.ToObject accepts a number
                // even if it names no member.
                entity.PaymentTermsBasis = (Sage.Accounting.TraderPaymentDueFromEnum)Enum.ToObject(typeof(Sage.Accounting.TraderPaymentDueFromEnum), Convert.ToInt16(change.ChangeList[CHANGE_PAYMENTTERMSBASIS].ToString()));
            }

            if (ProcessData(change, processed, CHANGE_CURRENCY))
            {
                string sCurrencyCode = change.ChangeList[CHANGE_CURRENCY].ToString();
                // The currency is reassigned only when the ISO code differs, ignoring case.
                // Sending the current currency again leaves the trading account untouched.
                if (entity.TradingAccount.Currency.CurrencyISOCode.Code.ToUpper() != sCurrencyCode.ToUpper())
                {
                    CurrencyISOCode currencyCode = CurrencyISOCodeFactory.Factory.Fetch(sCurrencyCode);
                    FinancialCurrency currency = FinancialCurrencyFactory.Factory.FetchByISOCode(currencyCode);
                    entity.TradingAccount.Currency = currency;
                }
            }

            if (ProcessData(change, processed, CHANGE_COUNTRYCODE))
            {
                // The account country arrives as a numeric key and is fetched by DbKey. Address
                // countries, by contrast, are fetched by code string.
                DbKey ck = (DbKey)(Convert.ToInt64(change.ChangeList[CHANGE_COUNTRYCODE].ToString()));
                Sage.Accounting.SystemManager.CountryCode countryCode = CountryCodeFactory.Factory.Fetch(ck);
                entity.CountryCode = countryCode;
            }

            //// Custom field processing
            ProcessExtentionFields(change, processed, entity, "Account");
            Logger.GetLogger().Debug(string.Format("Complete"));
        }

        /// <summary>
        /// Method to create a new reference number for a trader account
        /// </summary>
        /// <returns></returns>
        protected string GetNextAccountReference()
        {
            // Allocates the next free numeric account reference from the ledger counter, padded to
            // 8 digits. It skips numbers already in use, and the counter changes are committed in
            // one transaction.
            Logger.GetLogger().Debug(string.Format("()"));

            int refNum = 0;
            bool bReset = false;
            string account = string.Empty;
            TradeLedger oTradeLedger = null;
            oTradeLedger = GetTradeLedger();

            // Only valid when the ledger does not generate references itself. ProcessUpdatedTrader
            // calls it only in that case.
            if (oTradeLedger.GenerateAccountReference)
            {
                throw new ApplicationException("Trade Ledger is set to Auto-Generate Account Reference.");
            }
            else
            {
                // The current reference is used only for the null check. It is overwritten inside
                // the loop.
                account = oTradeLedger.NextAccountReference;
                if (account == null)
                {
                    throw new ApplicationException("The TradeLedger.NextAccountReference property should not be null.");
                }

                PersistentObjectTransaction transaction = new PersistentObjectTransaction();
                using (transaction)
                {
                    do
                    {
                        ////Add one to the autonumber
                        oTradeLedger.NextAccountNumber = oTradeLedger.NextAccountNumber + 1;
                        //// Save it
                        oTradeLedger.Update();
                        //// Done it to commit it so we have a new TradeLedger object now
                        oTradeLedger.Read();

                        // Each pass bumps the counter, saves it, re-reads it, and takes the number
                        // just passed. For example, NextAccountNumber 41 is saved as 42, so the
                        // candidate is 41, shown as "00000041". The loop repeats while
                        // IsExistingAccount reports the candidate as taken.
                        refNum = (int)oTradeLedger.NextAccountNumber - 1;
                        account = refNum.ToString().PadLeft(8, '0');

                        //// Check to see we are not at the end of this system
                        if (oTradeLedger.NextAccountNumber >= 99999999) ////Value is from the object store model and cannot exceed 99999999 more than once
                        {
                            if (bReset)
                            {
                                //// It's bad if we get here
                                throw new Exception("Trade Ledger has exceed the available Account Reference numbers.");
                            }
                            else
                            {
                                bReset = true;
                                Sage.ObjectStore.DeltaField field = (Sage.ObjectStore.DeltaField)oTradeLedger.Fields["NextAccountNumber"];
                                field.AbsoluteValue = 1;
                                account = "00000001";
                                oTradeLedger.Update();
                            }
                        }
                    } while (this.IsExistingAccount(account));

                    // A single commit after the loop covers every counter increment made while
                    // searching.
                    transaction.Commit();
                }
            }

            Logger.GetLogger().Debug(string.Format("Complete"));
            return account;
        }

        /// <summary>
        /// Method to process a Create Request on any Traders (Customers or Suppliers).
        /// </summary>
        /// <param name="dataChange">An instance of an DataChange containing the object to be created.</param>
        /// <param name="foreignID">The ID of the object in FensaTec.</param>
        /// <returns>An instance of an ERPTransactionResult containing the status, and the new object.</returns>
        public override ERPTransactionResult Create(DataChange dataChange, string foreignID)
        {
            // Calls CreateAccount and never lets its failures escape. An exception becomes an
            // UnrecoverableError result with an empty ERPID and the exception's message. The
            // ForeignID comes from the parameter, not from the change.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Traders.Create({0}, {1})", dataChange, foreignID));

            if (dataChange == null)
            {
                throw new ArgumentNullException("dataChange");
            }

            ERPTransactionResult results = new ERPTransactionResult();

            try
            {
                results = CreateAccount(dataChange);
                Logger.Debug("Sage.Web.Services.DataObjects.TraderTrader.Create Completed Successfully");
            }
            catch (Exception ex)
            {
                results.Action = dataChange.ChangeType;
                results.ForeignID = foreignID;
                results.ERPID = string.Empty;
                results.Message = ex.Message;
                results.Name = dataChange.Entity;
                results.Status = ERPTransactionStatusEnum.UnrecoverableError;
                Logger.Debug("Sage.Web.Services.DataObjects.Traders.Create failed", ex);
            }

            return results;
        }

        /// <summary>
        /// Method to process an Update Request on any Traders (Customers or Suppliers).
        /// </summary>
        /// <param name="dataChange">An instance of an DataChange containing the object to be updated and any changes.</param>
        /// <returns>An instance of an ERPTransactionResult containing the status, and the new object.</returns>
        public override ERPTransactionResult Update(DataChange dataChange)
        {
            // Requires LocalID before calling UpdateAccount. Failures become an UnrecoverableError
            // result carrying the change's own ForeignID.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Trader.Update({0})", dataChange));

            if (dataChange == null)
            {
                throw new ArgumentNullException("dataChange");
            }
            if (string.IsNullOrEmpty(dataChange.LocalID))
            {
                throw new ArgumentOutOfRangeException("dataChange", "Update requires property LocalID to be present.");
            }

            ERPTransactionResult results = new ERPTransactionResult();

            try
            {
                results = UpdateAccount(dataChange);

                Logger.Debug("Sage.Web.Services.DataObjects.Trader.Update Completed Successfully");
            }
            catch (Exception ex)
            {
                results.Action = dataChange.ChangeType;
                results.ForeignID = dataChange.ForeignID;
                results.ERPID = string.Empty;
                results.Message = ex.Message;
                results.Name = dataChange.Entity;
                results.Status = ERPTransactionStatusEnum.UnrecoverableError;
                Logger.Error("Sage.Web.Services.DataObjects.Trader.Update() failed.", ex);
            }

            return results;
        }

        /// <summary>
        /// Method to process a Delete Request on any Traders (Customers or Suppliers).
        /// </summary>
        /// <param name="datachange">An instance of an DataChange containing the object to be deleted.</param>
        /// <returns>An instance of an ERPTransactionResult containing the status, and the new object.</returns>
        public override ERPTransactionResult Delete(DataChange datachange)
        {
            // Deletes the trader inside a transaction. The result is prefilled from the change, so
            // on failure only Message and a RecoverableError status need to be set.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Trader.Delete({0})", datachange));

            if (datachange == null)
            {
                throw new ArgumentNullException("datachange");
            }

            ERPTransactionResult results = new ERPTransactionResult();
            results.Action = datachange.ChangeType;
            results.ForeignID = datachange.ForeignID;
            results.Name = datachange.Entity;
            results.ERPID = datachange.LocalID;

            Trader entity = null;
            try
            {
                //// Extract the entity
                entity = GetTrader(datachange);

                try
                {
                    PersistentObjectTransaction transaction = new PersistentObjectTransaction();
                    using (transaction)
                    {
                        entity.Delete();

                        transaction.Commit();
                    }
                }
                catch (Exception oException)
                {
                    // A failing delete is rethrown with a fixed message, and the outer catch
                    // stores that message in the result.
                    Logger.Error("Account cannot be deleted.", oException);
                    throw new Exception("Account cannot be deleted.", oException);
                }

                Logger.Debug("Sage.Web.Services.DataObjects.Trader.Delete - Completed Sucessfully");
            }
            catch (Exception ex)
            {
                results.Message = ex.Message;
                results.Status = ERPTransactionStatusEnum.RecoverableError;
                Logger.Error("Sage.Web.Services.DataObjects.Trader.Delete failed. ", ex);
            }

            return results;
        }

        /// <summary>
        /// Returns the base configuration unchanged.
        /// </summary>
        public override XmlNode GetConfiguration()
        {
            return base.GetConfiguration();
        }
        /// <summary>
        /// The same "Account" name that ProcessUpdatedTrader passes for extension fields.
        /// </summary>
        protected override string EntityName
        {
            get
            {
                return "Account";
            }
        }

        /// <summary>
        /// Protected, so only Customer and Supplier subclasses can construct it.
        /// </summary>
        protected Traders()
        { }
    }
}
