/*
 * Read-only data wrappers that publish reference data to the CRM side. UnitOfMeasure turns a stock
 * Unit into an ERPData record holding its key, base-unit multiple, name and each value, plus any
 * fields named in its XML configuration. It can also fetch a single unit by key. PaymentTermsBasis
 * has no stored records: it builds one record for every TraderPaymentDueFromEnum member, and only
 * when sync starts from FIRSTTOKEN; later syncs and the delete check return empty lists. In both
 * classes Create, Update and Delete throw, so changes coming from the CRM side are refused.
 */
using System;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Sage.Accounting;
using Sage.Accounting.Stock;
using Sage.Accounting.Integration.CRM;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
	/// Data wrapper representing the Sage 200 UOM.
	/// </summary>
	public class UnitOfMeasure : CyraliaDataWrapper
	{

        #region Constants
        //Configuration filename
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.UOM.xml";

        //Required details for the unit of measure change
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        public static string CHANGE_MULTIPLEOFBASEUNIT = "MultipleOfBaseUnit";
        public static string CHANGE_NAME = "Name";
        /// <summary>
        /// The key "defaultvalue" carries the unit's EachValue, as filled in by ProcessEntity.
        /// </summary>
        public static string CHANGE_DEFAULTVALUE = "defaultvalue";

        #endregion Constants

        #region construtors

        #endregion constructors

        #region Properties

        /// <summary>
        /// Returns The DeleteLog Entity Name (associated to this wrapper)
        /// </summary>
        public override string DeleteLogEntityName
        {
            // The entity name under which deletions of units are recorded in the delete log.
            get { return DeleteLog.DELMSG_UNITOFMEASURE; }
        }


        public override Sage.ObjectStore.PersistentObjectCollection EntityCollection
        {
            // A new Units collection is built on every access, so a filter added to one instance
            // does not carry over to the next read.
            get { return new Units(); }
        }

        /// <summary>
        /// Names the optimistic-lock column; ProcessEntity turns that column's bytes into the
        /// record's change token.
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get
            {
                return "OpLock";
            }
        }

        /// <summary>
        /// Resource name of the XML configuration for this wrapper.
        /// </summary>
        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        #endregion Properties

        #region PublicMethods

        /// <summary>
        /// Units are read-only here: any create coming from the CRM side is refused with an
        /// exception.
        /// </summary>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        ///<summary>
        ///Provides an Unit Of Measure instance
        ///</summary>
        ///<param name="primaryKey">The primary key of the Unit Of Measure</param>
        ///<returns>A Unit Of Measure Entity </returns>
        ///<exception cref="ArgumentOutOfRangeException">Incorrect parameter value</exception>
        ///<exception cref="Exception">Unit Of Measure is null</exception>
        public Unit GetUnitOfMeasure(int primaryKey)
        {
            String EntityContext = "Sage.Web.Services.DataObjects.UnitOfMeasure.GetUnitOfMeasure";
            Logger.Debug(string.Format("{0}({1})", EntityContext, primaryKey));
            // Only negative keys are rejected; zero is allowed through to the query.
            if (primaryKey < 0)
            {
                throw new ArgumentOutOfRangeException("primaryKey");
            }
            Unit myUnitOfMeasure = null;
            try
            {
                DbKey uomKey = new DbKey(primaryKey);
                Units myUnits = EntityCollection as Units;
                // Filters the fresh collection on the Unit column and takes the first match, so at
                // most one unit is returned even if several rows match.
                myUnits.Query.Filters.Add(new Filter("Unit", primaryKey));
                myUnits.Find();
                myUnitOfMeasure = myUnits.First as Unit;
                // A unit found with an empty name is treated the same as no match.
                if (myUnitOfMeasure == null || string.IsNullOrEmpty(myUnitOfMeasure.Name))
                {
                    throw new Exception("Unit Of Measure is null.");
                }
                Logger.Debug(string.Format("{0} complete.", EntityContext));

                return myUnitOfMeasure;
            }
            catch (Exception ex)
            {
                string errMsg = String.Format("Exception in {0}: {1}", EntityContext, ex.Message);
                Logger.Error(errMsg);
                // Failures inside the try, including the not-found case above, come back wrapped
                // with the method name in the message; the range check above throws unwrapped.
                throw new Exception(errMsg, ex);
            }
        }

        //Overriden from base class
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Logger.Debug(String.Format("Sage.Web.Services.DataObjects.UnitOfMeasure.ProcessEntity({0})", entity));
            if (entity == null)
            {
                throw new System.ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }

            // Requires the exact type Unit, so an instance of a class derived from Unit is
            // rejected as well.
            if (entity.GetType() != typeof(Unit))
            {
                throw new System.ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.Stock.Unit but got {0}", entity.GetType()));
            }

            try
            {
                Sage.Accounting.Stock.Unit uom = entity as Sage.Accounting.Stock.Unit;
                // The lock bytes, as a string, become the record's identity token, so any update
                // to the unit produces a different token.
                String opLock = ConversionHelper.ByteArrayToString(uom.OpLock);
                ERPData data = new ERPData(opLock, ERPChangeTypeEnum.ChangeCreateUpdate);
                // The stored key is the unit's Unit value, the same value GetUnitOfMeasure filters
                // on.
                data.DataList.Add(UnitOfMeasure.CHANGE_PRIMARYKEY, uom.Unit);
                data.DataList.Add(UnitOfMeasure.CHANGE_MULTIPLEOFBASEUNIT, uom.MultipleOfBaseUnit);
                data.DataList.Add(UnitOfMeasure.CHANGE_NAME, uom.Name);
                data.DataList.Add(UnitOfMeasure.CHANGE_DEFAULTVALUE, uom.EachValue);
                //Adding the additional fields
                base.ProcessAdditionalFields(uom, data, EntityName);
                Logger.Debug("Sage.Web.Services.DataObjects.UnitOfMeasure.ProcessEntity complete.");
                return data;
            }
            catch (Exception ex)
            {
                Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.UnitOfMeasure.ProcessEntity: {0}", ex.Message), ex);
                throw ex;
            }

        }
        #endregion PublicMethods

        #region privatemethods

        #endregion privatemethods

        #region Overrides
        protected override string EntityName
        {
            get { return "UnitOfMeasure"; }
        }
        #endregion Overrides


    }

    /// <summary>
    /// Publishes the fixed set of TraderPaymentDueFromEnum members as read-only records; it has no
    /// collection or lock field, and it overrides change and delete detection to use the enum.
    /// </summary>
    public class PaymentTermsBasis : CyraliaDataWrapper
    {

        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.PaymentTermsBasis.xml";

        //Required details for the payment terms basis change
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        public static string CHANGE_NAME = "Name";

        public override string DeleteLogEntityName
        {
            // The delete-log name for this entity; GetDeleted below never reads the delete log.
            get { return DeleteLog.DELMSG_TRADERPAYMENTDUEFROM; }
        }

        public override Sage.ObjectStore.PersistentObjectCollection EntityCollection
        {
            // No stored collection: records are built from the enum in GetCreatedAndUpdated.
            get { return null; }
        }

        public override string FIELD_OPLOCK
        {
            get
            {
                return null;
            }
        }

        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        public override ERPDataList GetChanges(CyraliaApplication application, string lastToken)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.PaymentTermsBasis.GetChanges({0}, {1})", application, lastToken));
            if (application == null)
            {
                throw new ArgumentNullException("Application", "Cannot process a null application");
            }
            // An empty token is rejected the same way as a null one.
            if (string.IsNullOrEmpty(lastToken))
            {
                throw new ArgumentNullException("lastToken", "Cannot process a null or empty last token");
            }
            // Any token other than FIRSTTOKEN returns an empty list, so the enum members are
            // published only on a sync that starts from the beginning.
            if (lastToken != FIRSTTOKEN)
            {
                //The Payment Terms Basis enums have a fixed number of entries. The create event should happen only once. 
                //Returning an empty list.
                return new ERPDataList();
            }
            
            ERPDataList dataToReturn = base.GetChanges(application, lastToken);
            Logger.Debug("Sage.Web.Services.DataObjects.PaymentTermsBasis.GetChanges - Completed Sucessfully");
            return dataToReturn;
            
        }

        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Logs a warning before refusing, so rejected CRM changes show up in the log.
            Logger.Warn("GalleLixs.DataObjects.PaymentTermsBasis.Create - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            Logger.Warn("GalleLixs.DataObjects.PaymentTermsBasis.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            Logger.Warn("GalleLixs.DataObjects.PaymentTermsBasis.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            // Never used for this entity, because records are built directly in
            // GetCreatedAndUpdated.
            throw new Exception("The method or operation is not implemented.");
        }

        protected override ERPDataList GetCreatedAndUpdated(CyraliaApplication application, string lastIdentity)
        {
            Logger.Debug("Sage.Web.Services.DataObjects.PaymentTermsBasis.GetCreatedAndUpdated");
            if (application == null)
            {
                throw new ArgumentNullException("Application", "Cannot process a null application");
            }

            if (string.IsNullOrEmpty(lastIdentity))
            {
                throw new ArgumentNullException("lastIdentity", "Cannot process a null or empty last identity");
            }

            ERPDataList dataToReturn = new ERPDataList();

            // One record per enum name. For a member whose underlying value is 2, both the
            // identity and PrimaryKey are "2". Two names that share one value would give two
            // records with the same key.
            foreach (string name in Enum.GetNames(typeof(TraderPaymentDueFromEnum)))
            {
                TraderPaymentDueFromEnum enumValue = (TraderPaymentDueFromEnum)Enum.Parse(typeof(TraderPaymentDueFromEnum), name);
                String strEnumValue = ((int)enumValue).ToString();
                // The integer is converted back to the enum so that EnumToText can supply the
                // display name stored under Name.
                String strEnumDescription = GetEnumDescription((int)enumValue);
                ERPData enumData = new ERPData(strEnumValue, ERPChangeTypeEnum.ChangeCreateUpdate);
                enumData.DataList.Add(PaymentTermsBasis.CHANGE_PRIMARYKEY, strEnumValue);
                enumData.DataList.Add(PaymentTermsBasis.CHANGE_NAME, strEnumDescription);
                dataToReturn.DataList.Add(enumData);
            }

            Logger.Debug("Sage.Web.Services.DataObjects.PaymentTermsBasis.GetCreatedAndUpdated - Completed sucessfully");
            return dataToReturn;
        }

        protected override ERPDataList GetDeleted(CyraliaApplication application, string lastToken)
        {
            // Always empty: enum members cannot be deleted, so there are never any removals to
            // report.
            ERPDataList lData = new ERPDataList();
            return lData;
        }

        private String GetEnumDescription(int value)
        {
            Logger.Debug("Sage.Web.Services.DataObjects.PaymentTermsBasis.GetEnumDescription");
            String returnValue = String.Empty;
            TraderPaymentDueFromEnum paymentTermsBasis = (TraderPaymentDueFromEnum)Enum.ToObject(typeof(TraderPaymentDueFromEnum), value);
            // The display text comes from the accounting library's EnumToText for the member; an
            // integer matching no member is still converted, and the text it gets depends on that
            // library.
            returnValue = Sage.Accounting.Common.EnumUtilities.EnumToText(paymentTermsBasis);
            Logger.Debug("Sage.Web.Services.DataObjects.PaymentTermsBasis.GetEnumDescription - Completed sucessfully");
            return returnValue;
        }
    }
}
