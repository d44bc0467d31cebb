/*
 * Turns an accounting trader contact into an ERPData record and reports deleted contacts as delete
 * records. ProcessEntity copies the name fields and default-contact flag, builds one list each for
 * e-mails, faxes, mobiles, telephones and websites through ProcessContactValues and
 * ProcessContactValue, and nests an address record built by Address. GetDeleted queries delete-log
 * entries newer than a caller's token and passes each to ProcessDeletion. The virtual
 * DeleteLogEntityName decides which delete-log entries GetDeleted selects;
 * CustomerContactDataWrapper overrides it for customer contacts.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Sage.Web.Services.Framework;
using Sage.Accounting.PriceBook;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.TradeLedger;
using Sage.Accounting.Common;
using Sage.Common.Data;
using Sage.ObjectStore;
using FilterOperator = Sage.Common.Data.FilterOperator;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Data wrapper class for retrieving TraderContact Data
    /// </summary>
    public class Person
    {
        #region Public Methods

        /// <summary>
        /// Constructor
        /// </summary>
        public Person()
        {
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The name to use when logging CRM deletion messages for this class.
        /// </summary>
        protected virtual string DeleteLogEntityName
        {
            // Person itself supplies null, so GetDeleted on a plain Person filters EntityName
            // against null; subclasses override this to select their own entries.
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Processes deleted entities.
        /// </summary>
        /// <param name="deletion">Deletion entity to extract changes from.</param>
        /// <returns>ERPData with a single entry for a specific deleted entity.</returns>
        protected ERPData ProcessDeletion(DeleteLog deletion)
        {
            // Builds a delete record whose token comes from the deletion's own OpLock, so a caller
            // can pass that token back to GetDeleted as its next lastToken.
            String procName = "Sage.Web.Services.DataObjects.Person.ProcessDeletion";
            Logger.Debug(String.Format("{0}({1})", procName, deletion));
            // The null check sits outside the try block, so callers get a plain
            // ArgumentNullException rather than the wrapped exception thrown below.
            if (deletion == null)
            {
                throw new ArgumentNullException(
                    "deletion", "Cannot process Null Delete Log entry"
                );
            }

            try
            {
                var oplockString = ConversionHelper.ByteArrayToString(deletion.OpLock);

                // create change record...
                ERPData changes = new ERPData(oplockString, ERPChangeTypeEnum.ChangeDelete);

                // Only the foreign ID is carried, which is how the parent application identifies
                // the record that was removed; no ERP primary key is added.
                changes.DataList.Add(ERPData.FOREIGN_ID, deletion.ForeignID);

                Logger.Debug(String.Format("{0} complete.", procName));
                return changes;
            }
            catch (Exception e)
            {
                // Failures are rethrown as a new Exception naming this method, with the original
                // kept as the inner exception.
                String msg = string.Format("Exception in {0}: {1}", procName, e.Message);
                Logger.Error(msg);
                throw new Exception(msg, e);
            }
        }

        /// <summary>
        /// These strings are the keys written into ERPData.DataList; several also serve as the
        /// contactType argument of ProcessContactValue, which picks the keys for each value from
        /// them.
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        public static string CHANGE_CONTACT = "Contact";
        public static string CHANGE_CONTACTNAME = "ContactName";
        public static string CHANGE_DEFAULTCONTACT = "DefaultContact";
        public static string CHANGE_DEFAULTEMAIL = "DefaultEmail";
        public static string CHANGE_EMAIL = "Email";
        public static string CHANGE_EMAILLIST = "EmailList";
        public static string CHANGE_DEFAULTFAX = "DefaultFax";
        public static string CHANGE_FAX = "Fax";
        public static string CHANGE_FAXCOUNTRYCODE = "FaxCountryCode";
        public static string CHANGE_FAXAREACODE = "FaxAreaCode";
        public static string CHANGE_FAXSUBSCRIBERNUMBER = "FaxSubscriberNumber";
        public static string CHANGE_FAXLIST = "FaxList";
        public static string CHANGE_DEFAULTMOBILE = "DefaultMobile";
        public static string CHANGE_MOBILE = "Mobile";
        public static string CHANGE_MOBILECOUNTRYCODE = "MobileCountryCode";
        public static string CHANGE_MOBILEAREACODE = "MobileAreaCode";
        public static string CHANGE_MOBILESUBSCRIBERNUMBER = "MobileSubscriberNumber";
        public static string CHANGE_MOBILELIST = "MobileList";
        public static string CHANGE_DEFAULTTELEPHONE = "DefaultTelephone";
        public static string CHANGE_TELEPHONE = "Telephone";
        public static string CHANGE_TELEPHONECOUNTRYCODE = "TelephoneCountryCode";
        public static string CHANGE_TELEPHONEAREACODE = "TelephoneAreaCode";
        public static string CHANGE_TELEPHONESUBSCRIBERNUMBER = "TelephoneSubscriberNumber";
        public static string CHANGE_TELEPHONELIST = "TelephoneList";
        public static string CHANGE_WEB = "Web";
        public static string CHANGE_WEBSITE = "WebSite";
        public static string CHANGE_DEFAULTWEB = "DefaultWeb";
        public static string CHANGE_WEBLIST = "WebList";
        public static string CHANGE_CONTACTADDRESS = "ContactAddress";
        public static string CHANGE_SALUTATION = "Salutation";
        public static string CHANGE_FIRSTNAME = "FirstName";
        public static string CHANGE_MIDDLENAME = "MiddleName";
        public static string CHANGE_LASTNAME = "LastName";

        /// <summary>
        /// Collects one ERPData per non-preferred value; an empty collection gives an empty list.
        /// ProcessEntity appends the default value separately after this list.
        /// </summary>
        private ArrayList ProcessContactValues(TraderContactValues contactValues, string contactType, string token)
        {
            ArrayList ValueList = new ArrayList();
            foreach (TraderContactValue value in contactValues)
            {
                if (value.IsPreferredValue == false)
                    ValueList.AddRange(ProcessContactValue(value, contactType, token));
            }
            return ValueList;
        }

        /// <summary>
        /// Returns a list of zero or one entries, so a null default value adds nothing when the
        /// caller uses AddRange.
        /// </summary>
        private ArrayList ProcessContactValue(TraderContactValue contactValue, string contactType, string token)
        {
            ArrayList ValueList = new ArrayList();
            ERPData erpData = null;
            if (contactValue != null)
            {
                erpData = new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate);
                // Every entry carries the value's primary key, whatever the contact type.
                erpData.DataList.Add(CHANGE_PRIMARYKEY, contactValue.PrimaryKey.Value);

                // Matching is case-insensitive after ToUpper; for example CHANGE_DEFAULTFAX
                // ("DefaultFax") becomes "DEFAULTFAX" and stores the number under FaxCountryCode,
                // FaxAreaCode and FaxSubscriberNumber.
                switch (contactType.ToUpper())
                {
                    // The default and non-default fax, mobile and telephone values use the same
                    // keys, so within a list only the position tells them apart.
                    case "FAX":
                    case "DEFAULTFAX":
                        erpData.DataList.Add(CHANGE_FAXCOUNTRYCODE, contactValue.ValueCountryCode);
                        erpData.DataList.Add(CHANGE_FAXAREACODE, contactValue.ValueAreaCode);
                        erpData.DataList.Add(CHANGE_FAXSUBSCRIBERNUMBER, contactValue.ValueSubscriberNumber);
                        break;
                    case "MOBILE":
                    case "DEFAULTMOBILE":
                        erpData.DataList.Add(CHANGE_MOBILECOUNTRYCODE, contactValue.ValueCountryCode);
                        erpData.DataList.Add(CHANGE_MOBILEAREACODE, contactValue.ValueAreaCode);
                        erpData.DataList.Add(CHANGE_MOBILESUBSCRIBERNUMBER, contactValue.ValueSubscriberNumber);
                        break;
                    case "TELEPHONE":
                    case "DEFAULTTELEPHONE":
                        erpData.DataList.Add(CHANGE_TELEPHONECOUNTRYCODE, contactValue.ValueCountryCode);
                        erpData.DataList.Add(CHANGE_TELEPHONEAREACODE, contactValue.ValueAreaCode);
                        erpData.DataList.Add(CHANGE_TELEPHONESUBSCRIBERNUMBER, contactValue.ValueSubscriberNumber);
                        break;
                    // Both plain and default e-mail values are stored as a single whole value
                    // under the "Email" key.
                    case "EMAIL":
                    case "DEFAULTEMAIL":
                        erpData.DataList.Add(CHANGE_EMAIL, contactValue.Value);
                        break;
                    // Any other type, such as CHANGE_WEB or CHANGE_DEFAULTWEB, uses the
                    // contactType string itself as the key; "DefaultWeb" values are therefore
                    // stored under "DefaultWeb" and plain ones under "Web".
                    default:
                        erpData.DataList.Add(contactType, contactValue.Value);
                        break;
                }
                ValueList.Add(erpData);
            }
            return ValueList;
        }

        /// <summary>
        /// Processes the entity - populating the required fields and storing off any child objects
        /// </summary>
        /// <param name="entity">Sage.Accounting.TradeLedger.TraderContact object</param>
        /// <returns>ERPData with populated fields</returns>
        public ERPData ProcessEntity(object entity, string token)
        {
            // Flattens one TraderContact into an ERPData whose token is the caller's token; every
            // nested entry reuses that same token.
            String procName = "Sage.Web.Services.DataObjects.Person.ProcessEntity";
            String logEntry = string.Format("{0}({1})", procName, entity);
            Logger.Debug(logEntry);

            // The argument checks run before the try block, so their exceptions reach the caller
            // without the logging below.
            if (entity == null)
            {
                throw new ArgumentNullException(
                    "entity", "Cannot process a Null Product Group Entity"
                );
            }

            // The is test also accepts subclasses of TraderContact.
            if (!(entity is TraderContact))
            {
                throw new ArgumentOutOfRangeException(
                    "entity", string.Format(
                        "Expected type Sage.Accounting.TradeLedger.TraderContact but got {0}", entity.GetType()
                    ));
            }
            try
            {
                TraderContact person = entity as TraderContact;
                ERPData erpData = new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate);
                erpData.DataList.Add(CHANGE_CONTACTNAME, person.ContactName);
                // A contact without a salutation gives an empty salutation code.
                erpData.DataList.Add(CHANGE_SALUTATION, person.Salutation == null ? string.Empty : person.Salutation.Code);
                erpData.DataList.Add(CHANGE_FIRSTNAME, person.FirstName);
                erpData.DataList.Add(CHANGE_MIDDLENAME, person.MiddleName);
                erpData.DataList.Add(CHANGE_LASTNAME, person.LastName);
                erpData.DataList.Add(CHANGE_DEFAULTCONTACT, person.IsDefaultContact);

                // Each list holds the non-preferred values in collection order, followed by the
                // default value if there is one. For example, three e-mails, one of them
                // preferred, plus a default give a list of two non-preferred entries and then the
                // default entry.
                ArrayList emailList = ProcessContactValues(person.Emails, CHANGE_EMAIL, token);
                emailList.AddRange(ProcessContactValue(person.DefaultEmail, CHANGE_DEFAULTEMAIL, token));
                erpData.DataList.Add(CHANGE_EMAILLIST, emailList);

                ArrayList faxList = ProcessContactValues(person.Faxes, CHANGE_FAX, token);
                faxList.AddRange(ProcessContactValue(person.DefaultFax, CHANGE_DEFAULTFAX, token));
                erpData.DataList.Add(CHANGE_FAXLIST, faxList);

                ArrayList mobileList = ProcessContactValues(person.Mobiles, CHANGE_MOBILE, token);
                mobileList.AddRange(ProcessContactValue(person.DefaultMobile, CHANGE_DEFAULTMOBILE, token));
                erpData.DataList.Add(CHANGE_MOBILELIST, mobileList);

                ArrayList tellist = ProcessContactValues(person.Telephones, CHANGE_TELEPHONE, token);
                tellist.AddRange(ProcessContactValue(person.DefaultTelephone, CHANGE_DEFAULTTELEPHONE, token));
                erpData.DataList.Add(CHANGE_TELEPHONELIST, tellist);

                ArrayList weblist = ProcessContactValues(person.Websites, CHANGE_WEB, token);
                weblist.AddRange(ProcessContactValue(person.DefaultWebsite, CHANGE_DEFAULTWEB, token));
                erpData.DataList.Add(CHANGE_WEBLIST, weblist);

                Address addressDataWrapper = new Address();
                // The address is built by the Address wrapper with the same token and nested as a
                // whole ERPData under ContactAddress.
                ERPData addressDataList = addressDataWrapper.ProcessEntity(person.TraderContactAddress, token);
                erpData.DataList.Add(CHANGE_CONTACTADDRESS, addressDataList);

                Logger.Debug("Sage.Web.Services.DataObjects.Person.ProcessEntity complete.");

                return erpData;

            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.Person.ProcessEntity: {0}", ex.Message), ex);
                // After logging, the same exception object is rethrown rather than wrapped, unlike
                // ProcessDeletion and GetDeleted.
                throw ex;
            }
        }

        /// <summary>
        /// Returns all the Entities deleted after the given token.
        /// </summary>
        /// <param name="application">CyraliaApplication in use.</param>
        /// <param name="lastToken">last token passed by parent application.</param>
        /// <param name="parentKey">Key of the parent entity the deletions are associated with.</param>
        /// <returns>ERPDataList holding all changes.</returns>
        public ERPDataList GetDeleted(CyraliaApplication application, string lastToken, object parentKey)
        {
            // Returns delete records for entries logged after lastToken, optionally limited to a
            // single parent; if nothing matches, the list is empty.
            string procName = "Sage.Web.Services.DataObjects.Person.GetDeleted";
            Logger.Debug(string.Format("{0}({1}, {2}, {3})", procName, application, lastToken, parentKey));

            try
            {
                // The token string is turned back into bytes and then into the delete-log form of
                // an oplock, so it can be compared with the ParentOpLock column.
                var lastTokenBytes = ConversionHelper.StringToByteArray(lastToken);
                var oplockString = ConversionHelper.ByteArrayToDeleteLogString(lastTokenBytes);

                ERPDataList dataList = new ERPDataList();

                DeleteLogs logs = DeleteLogsFactory.Factory.CreateNew();
                // GreaterThan excludes an entry whose oplock equals the token, so deletions
                // already reported under that token are not returned again.
                logs.Query.Filters.Add(new Filter("ParentOpLock", FilterOperator.GreaterThan, oplockString));
                logs.Query.Filters.Add(new Filter("EntityName", FilterOperator.Equals, this.DeleteLogEntityName));
                // With a null parentKey, deletions for every parent are returned.
                if (parentKey != null)
                {
                    logs.Query.Filters.Add(new Filter("ParentKey", FilterOperator.Equals, parentKey.ToString()));
                }

                // Sorting by OpLock keeps the records in a fixed oplock order, so the order of the
                // returned list follows the delete log.
                logs.Query.Sorts.Add(new Sort("OpLock", true));
                // The query runs only here; the filters and sort above must be added before this
                // call.
                logs.Find();

                // A null First means the query found no rows, and the empty list is returned.
                if (logs.First != null)
                {
                    foreach (DeleteLog deletion in logs)
                    {
                        dataList.DataList.Add(this.ProcessDeletion(deletion));
                    }
                }
                
                Logger.Debug(string.Format("{0} complete.", procName));
                return dataList;
            }
            catch (Exception e)
            {
                // The original exception is kept as the inner exception of the wrapper.
                String msg =string.Format("Exception in {0}: {1}", procName, e.Message);
                Logger.Error(msg);
                throw new Exception(msg, e);
            }
        }

        #endregion
    }

    /// <summary>
    /// Data wrapper for retrieving a trader's customer contacts
    /// </summary>
    public class CustomerContactDataWrapper : Person
    {

        #region Protected Methods

        /// <summary>
        /// The name to use when logging CRM deletion messages for this class.
        /// </summary>
        protected override string DeleteLogEntityName
        {
            // Limits GetDeleted to delete-log entries recorded for customer contacts.
            get { return DeleteLog.DELMSG_CUSTOMERCONTACT; }
        }

        #endregion
    }
}
