using System;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Sage.Accounting.Integration.CRM;
using Sage.Web.Services.Framework;
using Filter = Sage.ObjectStore.Filter;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Represents a class that implements the Sage Data Object
    /// </summary>
    public class StockItemUnitDataWrapper : CyraliaDataWrapper
    {
        /// <summary>
        /// Represents the name of the configuration file to obtain
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.StockItemUnit.xml";

        #region Change list field definitions
        /// <summary>
        /// SData field that identifies the default value of a SData entity
        /// </summary>
        public static string CHANGE_DEFAULTVALUE = "defaultvalue";

        /// <summary>
        /// SData field that identifies the primary key of a SData entity
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// SData field that identifies the stock item primary key of a SData entity
        /// </summary>
        public static string CHANGE_STOCKITEMPRIMARYKEY = "StockItemPrimaryKey";

        /// <summary>
        /// SData field that identifies the unit primary key of the unit that's associated to a SData entity
        /// </summary>
        public static string CHANGE_UNITPRIMARYKEY = "UnitPrimaryKey";

        /// <summary>
        /// SData field that identifies the multiple of base unit of the unit that's associated to a SData entity
        /// </summary>
        public static string CHANGE_MULTIPLEOFBASEUNIT = "MultipleOfBaseUnit";

        /// <summary>
        /// SData field that identifies the name of a SData entity
        /// </summary>
        public static string CHANGE_NAME = "Name";

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor for the StockItemUnit object.
        /// </summary>
        public StockItemUnitDataWrapper() : base() { }
        #endregion


        /// <summary>
        /// Overridden property relating to the entity name for the deletion logs.
        /// </summary>
        public override string DeleteLogEntityName
        {
            // This key selects deletion log entries for stock item units.
            get { return DeleteLog.DELMSG_UNITOFMEASURE; }
        }

        /// <summary>
        /// Get the collection object for the StockItemUnits
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            get { return new StockItemUnits(); }
        }

        /// <summary>
        /// Overridden property relating to the field that defines the op lock for the entity
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get { return "OpLock"; }
        }

        /// <summary>
        /// Overridden property that gets the External Data Object XMl configuration filename
        /// </summary>
        protected override string ConfigurationFileName { get { return CONFIGURATIONFILENAME; } }

        /// <summary>
        /// Create is not supported for Stock Item Unit items. They are read only.
        /// </summary>
        /// <param name="detailsToCreate">The properties that require updating</param>
        /// <param name="foreignID">Optional parameter that allows the calling application
        /// to specify a unique identifier in the foreign application</param>
        /// <returns>A SimplerERPResult object </returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Update not supported as these objects are read only in Sage 200.
        /// </summary>
        /// <param name="detailsToUpdate">The properties that require updating</param>
        /// <returns>A SimplerERPResult object</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Delete not supported as these objects are read only in Sage 200.
        /// </summary>
        /// <param name="detailsToDelete">The properties that require updating</param>
        /// <returns>A SimplerERPResult object </returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Overidden mehtod accepts a StockItemUnit entity and provides additional SData elements for specifically relating to StockItemUnits.
        /// </summary>
        /// <param name="entity">
        /// StockItemUnit entity that will have SData elements created for.
        /// </param>
        /// <param name="lastIdentity">
        /// Last Delete Log Identity value
        /// </param>
        /// <returns>
        /// The SData elements created from the StockItemUnit entity.
        /// </returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            string thisMethod = "Sage.Web.Services.DataObjects.StockItemUnitDataWrapper.ProcessEntity";
            Logger.Debug(string.Format("{0}({1})", thisMethod, entity));

            // Validate the parameters is not null.
            if (entity == null)
                throw new System.ArgumentNullException("entity", "Cannot process a Null Product Group Entity");

            // Validate the entity is a stock item unit.
            if (entity.GetType() != typeof(StockItemUnit))
                throw new System.ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.Stock.Unit but got {0}", entity.GetType()));

            try
            {
                StockItemUnit stockItemUnit = entity as StockItemUnit;

                string opLock = ConversionHelper.ByteArrayToString(stockItemUnit.OpLock);
                ERPData data = new ERPData(opLock, ERPChangeTypeEnum.ChangeCreateUpdate);

                // The default flag is always false; it is never read from the unit.
                data.DataList.Add(CHANGE_DEFAULTVALUE, false);
                data.DataList.Add(CHANGE_MULTIPLEOFBASEUNIT, stockItemUnit.Unit.MultipleOfBaseUnit);
                data.DataList.Add(CHANGE_NAME, stockItemUnit.Unit.Name);
                // The primary key of the link record is sent as a string, while the unit and stock
                // item keys are sent as their raw values.
                data.DataList.Add(CHANGE_PRIMARYKEY, stockItemUnit.PrimaryKey.Value.ToString());
                // Unit and Item are dereferenced without a null check; a unit link without them
                // throws and is logged below.
                data.DataList.Add(CHANGE_UNITPRIMARYKEY, stockItemUnit.Unit.PrimaryKey.Value);
                data.DataList.Add(CHANGE_STOCKITEMPRIMARYKEY, stockItemUnit.Item.PrimaryKey.Value);


                // Other additional columns defined in the configuration class are added.
                ProcessAdditionalFields(stockItemUnit, data, this.EntityName);

                Logger.Debug(string.Format("{0} complete.", thisMethod));
                return data;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in {0}: {1}", thisMethod, ex.Message), ex);
                throw ex;
            }
        }
        /// <summary>
        /// Entity name used by the global Sage Data Wrapper.
        /// </summary>
        protected override string EntityName
        {
            get { return "StockItemUnit"; }
        }
    }
}
