/*
 * Exposes customer discount groups as a read-only entity for change synchronisation. Reading
 * changes goes through the base wrapper after argument checks, and ProcessEntity turns each
 * CustomerDiscountGroup into an ERPData record. The base class gets the collection, delete log
 * name, OpLock field name and configuration file from the overridden accessors, and adds further
 * fields to each record. Create, Update and Delete log a warning and then throw, so no change
 * flows back into the accounting data.
 */
using System;
using Sage.Web.Services.Framework;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.Stock;
using Sage.Accounting.Integration.CRM;
using Sage.Web.Services.DataObjects;
using Unity;

namespace Sage.Web.Services.DataObjects
{
    public class DiscountGroup : CyraliaDataWrapper
    {
        #region CONSTANTS

        /// <summary>
        /// Name of the XML configuration resource, returned through ConfigurationFileName.
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.DiscountGroup.xml";

        // Mandatory field names
        public static String CHANGE_PRIMARYKEY = "PrimaryKey";
        /// <summary>
        /// These are the keys under which ProcessEntity stores its values. The Code key carries the
        /// group's Name, and the Name key carries its Description.
        /// </summary>
        public static String CHANGE_CODE = "Code";
        public static String CHANGE_NAME = "Name";

        #endregion //CONSTANTS

        #region ABSTRACT METHODS

        #region ... Accessors ...

        public override string DeleteLogEntityName
        {
            // Name used to match this entity's entries in the delete log.
            get { return Sage.Accounting.Integration.CRM.DeleteLog.DELMSG_CUSTOMERDISCOUNTGROUP; }
        }

        public override PersistentObjectCollection EntityCollection
        {
            // A new collection instance is created on each read.
            get { return new CustomerDiscountGroups(); }
        }

        public override string FIELD_OPLOCK
        {
            // Names the OpLock field, the same value that ProcessEntity turns into the record's
            // change token.
            get { return "OpLock"; }
        }

        /// <summary>
        /// Retrieves the XML configuration file name
        /// </summary>
        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        #endregion

        #region ... Methods ...

        public override ERPDataList GetChanges(CyraliaApplication application, string lastToken)
        {
            Sage.Web.Services.Framework.Logger.Debug(String.Format("Sage.Web.Services.DataObjects.DiscountGroup.GetChanges({0}, {1})", application, lastToken));

            if (application == null)
            {
                // Both arguments are checked here before the base call. An empty token is rejected
                // with ArgumentNullException, the same as a null one.
                throw new ArgumentNullException("Application", "Cannot process a null application");
            }

            if (string.IsNullOrEmpty(lastToken))
            {
                throw new ArgumentNullException("lastToken", "Cannot process a null or empty last token");
            }

            // The change query itself runs in the base wrapper.
            ERPDataList dataList = base.GetChanges(application, lastToken);

            Sage.Web.Services.Framework.Logger.Debug("Sage.Web.Services.DataObjects.DiscountGroup.GetChanges - Completed Sucessfully");

            return dataList;
        }

        /// <summary>
        /// Not supported, this entity is read only.
        /// </summary>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            Sage.Web.Services.Framework.Logger.Warn("GalleLixs.DataObjects.DiscountGroup.Create - This entity does not spport CRM->ERP changes.");
            // Each write operation throws after the warning, whatever the input.
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Not supported, this entity is read only.
        /// </summary>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            Sage.Web.Services.Framework.Logger.Warn("GalleLixs.DataObjects.DiscountGroup.Update - This entity does not spport CRM->ERP changes.");
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Not supported, this entity is read only.
        /// </summary>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            Sage.Web.Services.Framework.Logger.Warn("GalleLixs.DataObjects.DiscountGroup.Delete - This entity does not spport CRM->ERP changes.");
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Process a customer discount group entity into its change data
        /// </summary>
        /// <param name="entity">The entity to process</param>
        /// <returns>The ERPData containing the data</returns>
        public override ERPData ProcessEntity(object entity, String lastIdentity)
        {
            Sage.Web.Services.Framework.Logger.Debug(String.Format("Sage.Web.Services.DataObjects.DiscountGroup.ProcessEntity({0})", entity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }

            // The check compares exact types, so a subclass of CustomerDiscountGroup is rejected
            // as well.
            if (entity.GetType() != typeof(CustomerDiscountGroup))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.PriceBook.CustomerDiscountGroup but got {0}", entity.GetType()));
            }

            try
            {
                // cast the entity
                CustomerDiscountGroup _productGroup = entity as CustomerDiscountGroup;

                // grab the Sage 200 identity
                String strChangeOpLock = ConversionHelper.ByteArrayToString(_productGroup.OpLock);

                // The OpLock bytes, converted to a string, become the record's token. Every record
                // this method builds is marked as create-or-update.
                ERPData dataList = new ERPData(strChangeOpLock, ERPChangeTypeEnum.ChangeCreateUpdate);

                // add Create or Update specific data items
                dataList.DataList.Add(CHANGE_PRIMARYKEY, _productGroup.CustomerDiscountGroup.ToString());
                dataList.DataList.Add(CHANGE_CODE, _productGroup.Name);
                dataList.DataList.Add(CHANGE_NAME, _productGroup.Description);                
                // The base wrapper appends further fields for this entity name to the same record.
                base.ProcessAdditionalFields(_productGroup, dataList, EntityName);
                Logger.Debug("Sage.Web.Services.DataObjects.DiscountGroup.ProcessEntity complete.");

                return dataList;
            }
            catch (Exception ex)
            {
                Sage.Web.Services.Framework.Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.DiscountGroup.ProcessEntity: {0}", ex.Message), ex);
                // Errors are logged together with the exception and then rethrown.
                throw ex;
            }
        }

        #endregion

        #region ... Enums ...

        /// <summary>
        /// Entity name passed to ProcessAdditionalFields.
        /// </summary>
        protected override string EntityName
        {
            get { return "DiscountGroup"; }
        }

        #endregion
        
        #endregion
    }
}
