using System;
using Sage.Web.Services.Framework;
using Sage.ObjectStore;
using Sage.Common.Data;
using Sage.Accounting.PriceBook;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.TradeLedger;
using Sage.Accounting.Common;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Data wrapper class for retrieving Value Discount Groups
    /// </summary>
    public class ValueDiscountGroup : CyraliaDataWrapper
    {
        #region Public Properties

        /// <summary>
        /// Name of the embedded XML resource that holds this wrapper's field configuration.
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.ValueDiscountGroup.xml";

        /// <summary>
        /// The name to use when logging CRM deletion messages for this class.
        /// </summary>
        public override string DeleteLogEntityName
        {
            // Deletions of value discounts are filtered in the delete log by this entity name.
            get { return DeleteLog.DELMSG_ORDERVALUEDISCOUNT; }
        }

        /// <summary>
        /// An instance of the Entity Class - to be used to query the repository
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            // A new empty collection is returned on each call, so each query starts from a fresh
            // set.
            get { return new OrderValueDiscounts(); }
        }

        /// <summary>
        /// The name of the row version column, which ProcessEntity reads to build the change token.
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get { return "OpLock"; }
        }

        /// <summary>
        /// The name of the configuration XML file for this wrapper
        /// </summary>
        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Constructor
        /// </summary>
        public ValueDiscountGroup()
        {
        }

        /// <summary>
        /// Create an entity and save it in the ERP.
        /// </summary>
        /// <param name="detailsToCreate">Array of Changes containing the data about the entity to save.</param>
        /// <param name="foreignID">Foreign ID used to create a link between the created entity and an entity in the parent application (e.g.CRM)</param>
        /// <returns>ERPTransactionResult containing the result</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Un-supported methods ...
            Logger.Warn(String.Format("GalleLixs.DataObjects.ValueDiscountGroup.Create - This entity does not spport CRM->ERP changes."));
            // This entity only flows from the ERP to the CRM, so any create, update or delete
            // request from the CRM is logged and then refused with an exception.
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Update an entity that already exisits in the ERP.
        /// </summary>
        /// <param name="detailsToUpdate">DataChange containing the data about the entity to save.</param>
        /// <returns>ERPTransactionResult containing the result</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Un-supported methods ...
            Logger.Warn(String.Format("GalleLixs.DataObjects.ValueDiscountGroup.Update - This entity does not spport CRM->ERP changes."));
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Delete an entity in the ERP.
        /// </summary>
        /// <param name="detailsToDelete">DataChange containing the data about the entity to delete.</param>
        /// <returns>ERPTransactionResult containing the result</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Un-supported methods ...
            Logger.Warn(String.Format("GalleLixs.DataObjects.ValueDiscountGroup.Delete - This entity does not spport CRM->ERP changes."));
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Processes the entity - populating the required fields and storing off any child objects
        /// </summary>
        /// <param name="entity">value discount entity.</param>
        /// <returns>ERPData with populated fields</returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            string logEntry = string.Format("Sage.Web.Services.DataObjects.ValueDiscountGroup.ProcessEntity({0})", entity);
            Logger.Debug(logEntry);

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }

            // The check is for the exact type, so a subclass of OrderValueDiscount is refused as
            // well.
            if (entity.GetType() != typeof(OrderValueDiscount))
            {
                throw new ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.PriceBook.OrderValueDiscount but got {0}", entity.GetType()));
            }

            try
            {
                OrderValueDiscount discount = entity as OrderValueDiscount;

                // The row version is turned into a string and used as the change token, so the CRM
                // side can ask for changes made after the last token it saw.
                string token = ConversionHelper.ByteArrayToString(discount.OpLock);

                ERPData erpData = new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate);

                // The discount's key is sent as the primary key, its Name as the code and its
                // Description as the name, so the CRM code field holds the short name.
                erpData.DataList.Add(CHANGE_PRIMARYKEY, discount.OrderValueDiscount.ToString());
                erpData.DataList.Add(CHANGE_CODE, discount.Name);
                erpData.DataList.Add(CHANGE_NAME, discount.Description);

                // process any additional fields ...
                base.ProcessAdditionalFields(discount, erpData, this.EntityName);

                Logger.Debug("Sage.Web.Services.DataObjects.ValueDiscountGroup.ProcessEntity complete.");

                return erpData;

            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.ValueDiscountGroup.ProcessEntity: {0}", ex.Message), ex);
                // Rethrowing with "throw ex" resets the stack trace to this line; the logged
                // exception above still holds the first trace.
                throw ex;
            }

        }

        #endregion

        #region Non-public Methods

        /// <summary>
        /// The name to use when logging events for this class.
        /// </summary>
        protected override string EntityName
        {
            // This name is passed on when the additional configured fields are processed and is
            // used in log messages.
            get { return "ValueDiscountGroup"; }
        }

        #endregion

        #region Public constants

        /// <summary>
        /// Name of the Primary key field constant.
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// Code field constant.
        /// </summary>
        public static string CHANGE_CODE = "Code";

        /// <summary>
        /// Name field constant.
        /// </summary>
        public static string CHANGE_NAME = "Name";

        #endregion

    }
}
