/*
 * Exposes stock items as a read-only entity for change synchronisation, and offers lookups by
 * code, by primary key and of the whole list. ProcessEntity turns a stock item into an ERPData
 * record and works out an Active flag from several item settings. It skips kit master, activity
 * and service agreement items by returning null. GetStockItemData looks an item up by code and
 * runs it through ProcessEntity. Exists builds on GetStockItemData and turns a missing item into
 * false. Create, Update and Delete always throw.
 */
using System;
using Sage.Web.Services.Framework;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.Accounting.PriceBook;
using System.Collections.Generic;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.Stock;
using Sage.Accounting.Integration.CRM;
using Sage.Web.Services.DataObjects;
using Unity;

namespace Sage.Web.Services.DataObjects
{
    public class StockItem : CyraliaDataWrapper
    {
        #region CONSTANTS

        /// <summary>
        /// Name of the XML configuration resource, returned through ConfigurationFileName.
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.StockItem.xml";

        // Mandatory field names
        public static String CHANGE_PRIMARYKEY = "PrimaryKey";
        /// <summary>
        /// Keys under which ProcessEntity stores each value in the record's data list.
        /// </summary>
        public static String CHANGE_CODE = "Code";
        public static String CHANGE_NAME = "Name";
        public static String CHANGE_ACTIVE = "Active";
        public static String CHANGE_PRODUCTGROUPID = "ProductGroupID";
        public static String CHANGE_ISSERIALNUMBER = "IsSerialNumbered";
        public static String CHANGE_SINGLEBATCH = "SaleFromSingleBatch";
        public static String CHANGE_SELLQTYUSEMULTI = "SellQtyUseMultiUnits";
        public static String CHANGE_SELLPRICEUSEMULTI = "SellPriceUseMultiUnits";
        public static String CHANGE_STOCKUNITOFMEASURE = "StockUnitOfMeasure";

        #endregion //CONSTANTS

        #region ABSTRACT METHODS

        #region ... Accessors ...

        public override string DeleteLogEntityName
        {
            // Name used to match stock item entries in the delete log.
            get { return Sage.Accounting.Integration.CRM.DeleteLog.DELMSG_STOCKITEM; }
        }
        public override PersistentObjectCollection EntityCollection
        {
            get { return new StockItems(); }
        }

        public override string FIELD_OPLOCK
        {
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

        /// <summary>
        /// Not supported, this entity is read only.
        /// </summary>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Write operations always throw; this entity only flows outward.
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Not supported, this entity is read only.
        /// </summary>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Not supported, this entity is read only.
        /// </summary>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Returns true if the stock item exists, otherwise false.
        /// </summary>
        /// <param name="detailsToCheck">The stock item code</param>
        public override bool Exists(string detailsToCheck)
        {
            // Null and empty codes are both rejected with ArgumentNullException.
            if (detailsToCheck == null || detailsToCheck == string.Empty)
            {
                throw new ArgumentNullException("detailsToCheck");
            }

            ERPData erpData = null;

            try
            {
                // A missing item reaches this point as a StockItemIsNull wrapped by the catch in
                // GetStockItemData. The inner exception check below is what normally turns it into
                // false; the direct catch handles one that arrives unwrapped.
                erpData = GetStockItemData(detailsToCheck);
            }
            catch (Sage.Accounting.Exceptions.StockItemIsNull)
            {
                return false;
            }
            catch (Exception ex)
            {
                if (ex.InnerException is Sage.Accounting.Exceptions.StockItemIsNull) { return false; }
                // Any other failure propagates unchanged.
                throw;
            }

            // ProcessEntity returns null for kit master, activity and service agreement items, so
            // Exists reports false for those even when the code is found.
            if (erpData == null)
            {
                return false;
            }

            return true;
        }

        public ERPData GetStockItemData(string code)
        {
            string methodName = "Sage.Web.Services.DataObjects.Customers.GetStockItemData";
            Logger.Debug(String.Format("{0}({1})", methodName, code));

            // A null or empty code throws ArgumentOutOfRangeException here, outside the try, so
            // that exception is not wrapped.
            if (String.IsNullOrEmpty(code))
            {
                throw new ArgumentOutOfRangeException("code");
            }

            try
            {
                StockItems stockItems = new StockItems();
                // The indexer looks the item up by its code.
                Sage.Accounting.Stock.StockItem stockItem = stockItems[code];
                
              // A null item, or one with an empty code, is treated as not found. The exception
              // thrown here is wrapped by the catch below.
              if (stockItem == null || stockItem.Code == string.Empty) { throw new Sage.Accounting.Exceptions.StockItemIsNull(); }

                // Null is passed as the last identity. The result can itself be null for the
                // skipped item types.
                ERPData data = ProcessEntity(stockItem, null);
                Logger.Debug(String.Format("{0} complete.", methodName));

                return data;
            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                throw new Exception(error, ex);
            }
        }

        public Sage.Accounting.Stock.StockItem GetStockItem(int primaryKey)
        {
            string methodName = "Sage.Web.Services.DataObjects.Customers.GetStockItem";
            Logger.Debug(String.Format("{0}({1})", methodName, primaryKey));

            // Negative keys are rejected; zero is passed through to the lookup.
            if (primaryKey < 0)
            {
                throw new ArgumentOutOfRangeException("primaryKey");
            }

            Sage.Accounting.Stock.StockItem stockItem = null;

            try
            {
                DbKey key = new DbKey(primaryKey);
                StockItems stockItems = new StockItems();
                stockItem = stockItems[key];

                // This uses the same not-found rule as GetStockItemData: a null item or an empty
                // code throws.
                if (stockItem == null || stockItem.Code == string.Empty) { throw new Sage.Accounting.Exceptions.StockItemIsNull(); }

                Logger.Debug(String.Format("{0} complete.", methodName));

                return stockItem;
            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                throw new Exception(error, ex);
            }
        }

        public Sage.Accounting.Stock.StockItem[] GetStockItems()
        {
            string methodName = "Sage.Web.Services.DataObjects.Customers.GetStockItems";
            Logger.Debug(String.Format("{0}()", methodName));

            List<Sage.Accounting.Stock.StockItem> stockItems = new List<Sage.Accounting.Stock.StockItem>();

            try
            {
                 StockItems items = new StockItems();
                 // Sorting by Name before Find puts the returned array in name order.
                 items.Query.Sorts.Add(new Sort("Name"));
                 items.Find();

                foreach (Sage.Accounting.Stock.StockItem stockItem in items)
                {
                    stockItems.Add(stockItem);
                }

                // The collection is copied into an array; an empty result gives an empty array.
                return stockItems.ToArray();

            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                throw new Exception(error, ex);
            }
        }

        /// <summary>
        /// Process a stock item entity into its change data
        /// </summary>
        /// <param name="entity">The entity to process</param>
        /// <returns>The ERPData containing the data</returns>
        public override ERPData ProcessEntity(object entity, String lastIdentity)
        {
            Sage.Web.Services.Framework.Logger.Debug(String.Format("Sage.Web.Services.DataObjects.StockItem.ProcessEntity({0})", entity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }

            // The check compares exact types, so a derived stock item type is rejected.
            if (entity.GetType() != typeof(Sage.Accounting.Stock.StockItem))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.Stock.StockItem but got {0}", entity.GetType()));
            }

            try
            {
                // Active starts as true, and each check below can only clear it.
                bool isActive = true; // default value set to true

                Sage.Accounting.Stock.StockItem stockItem = entity as Sage.Accounting.Stock.StockItem;

                // The OpLock bytes, converted to a string, become the record's change token.
                String strChangeOpLock = ConversionHelper.ByteArrayToString(stockItem.OpLock);
                ERPData dataList = null;

                //skip kit master, activity and service agreement items
                if (stockItem.ItemType != StockItemTypeEnum.Kit_Master && stockItem.ItemType != StockItemTypeEnum.Activity && stockItem.ItemType != StockItemTypeEnum.Service_Agreement)
                {
                    // Only items outside the three skipped types get a record. For the skipped
                    // types dataList stays null, and null is returned.
                    dataList = new ERPData(strChangeOpLock, ERPChangeTypeEnum.ChangeCreateUpdate);
                    //to stop sending Inactive product to Ewar360
                    if (stockItem.InactiveDate.Year != 1) { isActive = false; }
                    //to stop sending of products that don't allow sales orders
                    if (!stockItem.AllowSalesOrder) { isActive = false; }
                    // An InactiveDate whose year is not 1 counts as set, because DateTime.MinValue
                    // falls in year 1. For example, an item with no inactive date that allows
                    // sales orders is still sent as inactive if it has this BOM setting or is sold
                    // from a single batch.
                    if (stockItem.BOMItemType == BOMItemTypeEnum.ItemCannotbeUsedAsABillofMaterialItem) { isActive = false; }
                    // SaleFromSingleBatch clears Active and is also sent on its own under the
                    // SaleFromSingleBatch key.
                    if (stockItem.SaleFromSingleBatch) { isActive = false; }
                    // add Create or Update specific data items
                    dataList.DataList.Add(CHANGE_PRIMARYKEY, stockItem.PrimaryKey.Value.ToString());
                    // Active is stored as a bool, not as a string.
                    dataList.DataList.Add(CHANGE_ACTIVE, isActive);
                    dataList.DataList.Add(CHANGE_NAME, String.IsNullOrEmpty(stockItem.Name) ? String.Empty : stockItem.Name);
                    dataList.DataList.Add(CHANGE_CODE, String.IsNullOrEmpty(stockItem.Code) ? String.Empty : stockItem.Code);
                    // The unit of measure is sent as the primary key of the item's unit.
                    dataList.DataList.Add(CHANGE_STOCKUNITOFMEASURE, stockItem.StockUnitOfMeasure.Unit.PrimaryKey.Value.ToString());
                    // A product group key with a null value is sent as an empty string.
                    dataList.DataList.Add(CHANGE_PRODUCTGROUPID, stockItem.ProductGroup.PrimaryKey.Value == null ? String.Empty : stockItem.ProductGroup.PrimaryKey.Value.ToString());
                    // True only when the traceable type is Serial.
                    dataList.DataList.Add(CHANGE_ISSERIALNUMBER, (stockItem.TraceableType == Sage.Accounting.Stock.TraceableTypeEnum.Serial));
                    dataList.DataList.Add(CHANGE_SINGLEBATCH, stockItem.SaleFromSingleBatch);
                    Sage.Accounting.Stock.ProductGroup pg = stockItem.ProductGroup;
                    // The two multi-unit flags come from the product group, not from the item
                    // itself.
                    dataList.DataList.Add(CHANGE_SELLQTYUSEMULTI, pg.SellQuantsUseMultUnits);
                    dataList.DataList.Add(CHANGE_SELLPRICEUSEMULTI, pg.SellPricesUseMultUnits);
                    // The base wrapper appends further fields for this entity name to the record.
                    base.ProcessAdditionalFields(stockItem, dataList, EntityName);
                }

                Logger.Debug("Sage.Web.Services.DataObjects.StockItem.ProcessEntity complete.");

                return dataList;
            }
            catch (Exception ex)
            {
                Sage.Web.Services.Framework.Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.StockItem.ProcessEntity: {0}", ex.Message), ex);
                // Errors are logged together with the exception and then rethrown.
                throw ex;
            }
        }

        #endregion

        #region ... Enums ...

        protected override string EntityName
        {
            // Entity name passed to ProcessAdditionalFields.
            get { return "StockItem"; }
        }

        #endregion
        
        #endregion
    }
}
