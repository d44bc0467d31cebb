/*
 * Publishes the members of the EnumTradingAccountType enumeration as read-only change records.
 * GetChanges checks its arguments, returns an empty list for any token other than FIRSTTOKEN, and
 * otherwise hands the work to the base class. GetCreatedAndUpdated builds one create/update record
 * for each enumeration member. GetDeleted reports nothing. Create, Update and Delete always throw,
 * because this entity is read only.
 */
using System;
using System.Collections.Generic;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore.Builder;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Sage.Accounting;
using Sage.Common.Helper;
using Sage.Accounting.Integration.CRM;

namespace Sage.Web.Services.DataObjects
{
    public class AccountType : CyraliaDataWrapper
    {
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.AccountType.xml";

        /// <summary>
        /// Key used to hold the primary key value
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// Key used to hold the name value
        /// </summary>
        public static string CHANGE_NAME = "Name";

        public override string DeleteLogEntityName
        {
            get { return DeleteLog.DELMSG_TRADINGACCOUNTTYPE; }
        }

        public override PersistentObjectCollection EntityCollection
        {
            // Returns null because the records are built from the enumeration in
            // GetCreatedAndUpdated, not read from a persistent collection.
            get { return null; }
        }

        public override string FIELD_OPLOCK
        {
            get { return null ; }
        }

        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        protected override ERPDataList GetCreatedAndUpdated(CyraliaApplication application, string lastIdentity)
        {
            Logger.Debug("Sage.Web.Services.DataObjects.AccountType.GetCreatedAndUpdated");

            if (application == null)
            {
                throw new ArgumentNullException("Application", "Cannot process a null application");
            }

            // lastIdentity is not used when the records are built, but it still has to be
            // non-empty or the call fails here.
            if (string.IsNullOrEmpty(lastIdentity))
            {
                throw new ArgumentNullException("lastIdentity", "Cannot process a null or empty last identity");
            }

            ERPDataList foundData = new ERPDataList();
            // Each enumeration member becomes one record. For example, a member named Customer
            // with value 0 gives the identity "0", a Name of "Customer" and a PrimaryKey of "0".
            Array values = Enum.GetValues(typeof(EnumTradingAccountType));            

            foreach (var value in values)
            {
                string name = value.ToString();
                // Unboxing the boxed member straight to int needs the enumeration's underlying
                // type to be int. With any other underlying type, the cast throws
                // InvalidCastException.
                string primarykey = ((int)value).ToString();
                // The member's numeric value is both the record identity and its PrimaryKey field,
                // so the two always match.
                var output = new ERPData(primarykey, ERPChangeTypeEnum.ChangeCreateUpdate);
                ((Dictionary<string, object>)output.DataList).Add(AccountType.CHANGE_NAME, name);
                ((Dictionary<string, object>)output.DataList).Add(AccountType.CHANGE_PRIMARYKEY, primarykey);
                foundData.DataList.Add(output);
            }

            Logger.Debug("Sage.Web.Services.DataObjects.AccountType.GetCreatedAndUpdated - Completed sucessfully");

            return foundData;
        }

        protected override ERPDataList GetDeleted(CyraliaApplication application, string lastToken)
        {
            // The members of an enumeration are fixed, so there are never deletions to report.
            return new ERPDataList();
        }

        #region - Custom GetChanges Member -
        public override ERPDataList GetChanges(CyraliaApplication application, string lastToken)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.AccountType.GetChanges({0}, {1})", application, lastToken));

            if (application == null)
            {
                throw new ArgumentNullException("Application", "Cannot process a null application");
            }

            if (string.IsNullOrEmpty(lastToken))
            {
                throw new ArgumentNullException("lastToken", "Cannot process a null or empty last token");
            }
            
            // Only the first synchronisation gets data. Every later token returns an empty list,
            // because the set of members cannot change between calls.
            if (lastToken != FIRSTTOKEN)
            {
                return new ERPDataList();
            }

            // The base class does the work for the first token.
            ERPDataList foundData = base.GetChanges(application, lastToken);

            Logger.Debug("Sage.Web.Services.DataObjects.AccountType.GetChanges - Completed Sucessfully");
            return foundData;
        }
        #endregion //GetChanges

        #region - Custom CRUD operations -
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            Logger.Warn("GalleLixs.DataObjects.AccountType.Create - This entity does not spport CRM->ERP changes.");
            // The entity cannot be changed from outside. Create, Update and Delete log a warning
            // and then throw.
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            Logger.Warn("GalleLixs.DataObjects.AccountType.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            Logger.Warn("GalleLixs.DataObjects.AccountType.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }
        #endregion //CRUD      

    }
}
