using System;
using System.Collections.Generic;
using log4net;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Sage.Accounting.Integration.CRM;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// This provides the callable methods to deal with the product group object 
    /// </summary>
    public class ProductGroup : CyraliaDataWrapper
    {
        /// <summary>
        /// Holds the name that the configurator plugin uses to holds changes to the configuration file.
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.ProductGroup.xml";

        #region Properties

        /// <summary>
        /// Delete entity name
        /// </summary>
        public override string DeleteLogEntityName => DeleteLog.DELMSG_PRODUCTGROUP;

        /// <summary>
        /// Get the entity collection
        /// </summary>
        public override PersistentObjectCollection EntityCollection => new ProductGroups();

        /// <summary>
        /// Gets the field name of the oplock field
        /// </summary>
        public override string FIELD_OPLOCK => "OpLock";

        #endregion

        /// <summary>
        /// Change name for Product Group ID
        /// </summary>
        public static string CHANGE_ID = "id";

        /// <summary>
        /// Change name for Product key
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// Change name for Product code
        /// </summary>
        public static string CHANGE_CODE = "Code";

        /// <summary>
        /// Change name for Description
        /// </summary>
        public static string CHANGE_DESCRIPTION = "Description";




        #region Construction


        /// <summary>
        /// Default Constructor
        /// </summary>
        public ProductGroup()
            : base()
        {
        }

        #endregion


        #region Production methods

        /// <summary>
        /// Get A list of Product groups
        /// </summary>
        /// <returns>ProductGroup[]</returns>
        public Sage.Accounting.Stock.ProductGroup[] GetProductGroups()
        {
            var logSource = "Sage.Web.Services.DataObjects.Customers.GetProductGroups";
            Logger.Debug(string.Format("{0}()", logSource));
            
            var pgs = new List<Sage.Accounting.Stock.ProductGroup>();
            ProductGroups productGroup;

            try
            {
                productGroup = new ProductGroups();
                productGroup.Query.Filters.Add(new Filter("ThisIsTheSOPProductGroup", false));
                productGroup.Query.Sorts.Add(new Sort("Description"));
                productGroup.Find();

                foreach (Sage.Accounting.Stock.ProductGroup pg in productGroup)
                {
                    pgs.Add(pg);
                }

                return pgs.ToArray();
            }
            catch (System.Exception exception)
            {
                string exMessage = string.Format("Exception in {0}: {1}", logSource, exception.Message);
                Logger.Error(exMessage);
                throw new Exception(exMessage, exception);
            }

        }



        /// <summary>
        /// Create
        /// </summary>
        /// <param name="detailsToCreate"></param>
        /// <param name="foreignID"></param>
        /// <returns></returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Update 
        /// </summary>
        /// <param name="detailsToUpdate"></param>
        /// <returns></returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Delete
        /// </summary>
        /// <param name="detailsToDelete"></param>
        /// <returns></returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Called to process defined entity fields
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="lastIdentity"></param>
        /// <returns></returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.ProductGroup.ProcessEntity({0})", entity));
            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }
            if (entity.GetType() != typeof(Sage.Accounting.Stock.ProductGroup))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.Stock.ProductGroup but got {0}", entity.GetType()));
            }
            try
            {

                Sage.Accounting.Stock.ProductGroup proGroup = entity as Sage.Accounting.Stock.ProductGroup;

                ERPData addItem = null;

                //The default SOP Product Group is skipped and returns no data.
                if (!proGroup.ThisIsTheSOPProductGroup)
                {

                    var opLock = ConversionHelper.ByteArrayToString(proGroup.OpLock);
                    addItem = new ERPData(opLock, ERPChangeTypeEnum.ChangeCreateUpdate);

                    addItem.DataList.Add(CHANGE_ID, proGroup.PrimaryKey.Value);
                    addItem.DataList.Add(CHANGE_PRIMARYKEY, proGroup.ProductGroup);
                    addItem.DataList.Add(CHANGE_CODE, proGroup.Code);
                    addItem.DataList.Add(CHANGE_DESCRIPTION, proGroup.Description);

                    ProcessAdditionalFields(proGroup, addItem, this.EntityName);
                }

                Logger.Debug("Sage.Web.Services.DataObjects.ProductGroup.ProcessEntity complete.");

                return addItem;


            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.ProductGroup.ProcessEntity: {0}", ex.Message), ex);
                throw ex;
            }
        }

        #endregion

        #region Overrides of CyraliaDataWrapper

        /// <summary>
        /// Name of the Configuration File
        /// </summary>
        protected override string ConfigurationFileName => CONFIGURATIONFILENAME;

        /// <summary>
        /// String that represents the type of Entity that is in play.
        /// </summary>
        protected override string EntityName =>"ProductGroup";

        #endregion

    }//End of Class
}
