/*
 * Publishes price-book stock item prices as read-only change records; Create, Update and Delete
 * always throw. GetCreatedAndUpdated takes the base class's batch of real price rows and, once the
 * base reports AtEnd, calls ProcessMarkupStockItems to append zero-price records for stock items
 * in markup product groups that have no price entries, one per price band. Those records are never
 * loaded from storage, so IsDummyStockItemPrice is shared state between the two methods. It is set
 * before each ProcessEntity call and cleared by ProcessEntity, and it switches how the identity
 * and primary key are built.
 */
namespace Sage.Web.Services.DataObjects
{
    using System;
    using System.Collections.Generic;
    using Sage.ObjectStore;
    using Sage.Web.Services.Framework;
    using Sage.Accounting.Stock;
    using Sage.Accounting.Integration.CRM;
    using Sage.Accounting.PriceBook;
    using System.Web.Services;

    public class StockItemPrice : CyraliaDataWrapper
    {

        /// <summary>
        /// Embedded configuration resource name, returned through the ConfigurationFileName
        /// override.
        /// </summary>
        private static String CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.PriceList.xml";

        #region Changes 

        /// <summary>
        /// Primary key for the Price List
        /// </summary>
        public static String CHANGE_PRIMARYKEY = "PrimaryKey";
        
        /// <summary>
        /// CurrencyID for the Price List
        /// </summary>
        public static String CHANGE_CURRENCYID = "CurrencyID";
        
        /// <summary>
        /// PriceListID for the Price List
        /// </summary>
        public static String CHANGE_PRICELISTID = "PriceListID";
        
        /// <summary>
        /// ProductID for the Price List
        /// </summary>
        public static String CHANGE_PRODUCTID = "ProductID";
        
        /// <summary>
        /// UOMID for the Price List
        /// </summary>
        public static String CHANGE_UOMID = "UOMID";
        
        /// <summary>
        /// Price for the Price List
        /// </summary>
        public static String CHANGE_PRICE = "Price";

        #endregion

        public override String DeleteLogEntityName
        {
            get
            {
                return DeleteLog.DELMSG_STOCKITEMPRICE;
            }
        }
        /// <summary>
        /// Builds a fresh, unqueried StockItemPrices collection on every read, so callers never
        /// share query filters or results.
        /// </summary>
        override public PersistentObjectCollection EntityCollection
        {
            get
            {
                return new StockItemPrices();
            }
        }
        /// <summary>
        /// Name of the version column that the change feed compares against the last identity to
        /// find newer rows.
        /// </summary>
        public override String FIELD_OPLOCK
        {
            get
            {
                return "OpLock";
            }
        }

        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        /// <summary>
        /// True while ProcessEntity is handling a synthetic price made by ProcessMarkupStockItems.
        /// ProcessEntity sets it back to false after a successful call, but the reset is skipped
        /// when an exception escapes.
        /// </summary>
        protected bool IsDummyStockItemPrice
        {
            get;
            set;
        }

        /// <summary>
        /// Creates a new CyraliaDataObject
        /// </summary>
        /// <param name="detailsToCreate">The details of the CyraliaDataObject to create</param>
        /// <param name="foreignID">the identity of the current entry in the CRM system</param>
        public override ERPTransactionResult Create(DataChange detailsToCreate, String foreignID)
        {
            // The entity is read-only, so every write request fails with an exception instead of
            // returning a result.
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Updates an existing CyraliaDataObject
        /// </summary>
        /// <param name="detailsToUpdate">The details of the CyraliaDataObject to create</param>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Deletes an CyraliaDataObject
        /// </summary>
        /// <param name="detailsToDelete">The details of the CyraliaDataObject to delete</param>
        /// <returns></returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Process the entity and return the values for the processed entity.
        /// </summary>
        /// <param name="entity">The object to be processed.</param>
        /// <param name="lastIdentity">The identity of the last processed object.</param>
        /// <returns>Returns a dictionary of the processed data.</returns>
        override public ERPData ProcessEntity(object entity, String lastIdentity)
        {
            Logger.GetLogger().Debug(string.Format("({0}, {1})", entity, lastIdentity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }
            // The comparison is on the exact runtime type, so subclasses of StockItemPrice are
            // rejected as well.
            if (entity.GetType() != typeof(Sage.Accounting.PriceBook.StockItemPrice))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.Stock.StockItem but got {0}", entity.GetType()));
            }
            string identity = string.Empty;
            string uom = string.Empty;
            ERPData data = null;
            var stockItemPrice = default(Sage.Accounting.PriceBook.StockItemPrice);
            var stokItemUnit = default(Sage.Accounting.Stock.StockItemUnit);
            
            try
            {
                stockItemPrice = entity as Sage.Accounting.PriceBook.StockItemPrice;

                // A stored price uses its own OpLock as the change token. A synthetic price has no
                // stored version, so it takes the lastIdentity passed in, which
                // ProcessMarkupStockItems sets to the stock item's OpLock string.
                if (!this.IsDummyStockItemPrice)
                {
                    identity = ConversionHelper.ByteArrayToString(stockItemPrice.OpLock);
                }
                else
                {
                    identity = lastIdentity;
                }
                
                data = new ERPData(identity, ERPChangeTypeEnum.ChangeCreateUpdate);

                // The unit of measure is the primary key of the first unit in the item's unit
                // collection. It stays empty when the item or its units are null.
                if (stockItemPrice != null && stockItemPrice.Item != null && stockItemPrice.Item.Units != null)
                {
                    stokItemUnit = stockItemPrice.Item.Units.First;
                    uom = stokItemUnit.Unit.PrimaryKey.Value.ToString();
                }

                
                if (!this.IsDummyStockItemPrice)
                {
                    data.DataList.Add(CHANGE_PRIMARYKEY, stockItemPrice.PrimaryKey.Value.ToString());
                }
                else
                {
                    // A synthetic price has no primary key of its own, so an item-band pair stands
                    // in for it: item 42 in price band 3 gives "42-3".
                    data.DataList.Add(CHANGE_PRIMARYKEY, string.Format("{0}-{1}", stockItemPrice.Item.Item.ToString(), stockItemPrice.PriceBand.PriceBand.ToString()));
                }
                // Sends the currency's ISO code only when the price has a currency with a valid
                // key, and otherwise an empty string.
                data.DataList.Add(CHANGE_CURRENCYID, stockItemPrice.Currency.IsValidPrimaryKey() ? stockItemPrice.Currency.CurrencyISOCode.Code.ToString() : string.Empty);
                data.DataList.Add(CHANGE_PRICELISTID, stockItemPrice.PriceBandDbKey != null ? stockItemPrice.PriceBandDbKey.ToString() : string.Empty);
                data.DataList.Add(CHANGE_PRODUCTID, stockItemPrice.ItemDbKey != null ? stockItemPrice.ItemDbKey.ToString() : string.Empty);
                data.DataList.Add(CHANGE_UOMID, uom);
                // The price goes in as the raw value, while the other fields are converted to
                // strings first.
                data.DataList.Add(CHANGE_PRICE, stockItemPrice.Price);
                
                base.ProcessAdditionalFields(stockItemPrice, data, EntityName);
                // Clearing the flag here makes the next stored price take the normal OpLock path
                // again.
                this.IsDummyStockItemPrice = false;

                Logger.GetLogger().Debug("Complete.");
                return data;
            }
            catch (Exception exception)
            {
                Logger.GetLogger().Error(exception.Message, exception);
                throw exception;
            }
        }

        /// <summary>
        /// A string representation of the entity name.
        /// </summary>
        protected override String EntityName
        {
            get
            {
                return "StockItemPrice";
            }
        }

        /// <summary>
        /// Gets all the created and updated Cyralia Record;
        /// </summary>
        /// <returns>A Collection of ERPData containing all the created and updated records</returns>
        protected override ERPDataList GetCreatedAndUpdated(CyraliaApplication application, string lastIdentity)
        {
            // Stays at the caller's watermark when the base returns nothing. Otherwise it takes
            // the token of the last returned record, which is the highest OpLock because the batch
            // is ordered.
            String newIdentity = lastIdentity;

            ERPDataList updates = base.GetCreatedAndUpdated(application, lastIdentity);

            if (updates.DataList.Count > 0)
            {
                newIdentity = updates.DataList[(updates.DataList.Count - 1)].Token;
            }

            // Synthetic markup records are added only after the real price rows are exhausted, so
            // they come after the final batch rather than being mixed into earlier pages.
            if (updates.AtEnd)
            {
                ProcessMarkupStockItems(ref updates, lastIdentity, newIdentity);
            }

            return updates;
        }

        /// <summary>
        /// Queries the (Cyralia) persistance layer for created and updated Stock Items which use markup
        /// and have no associated price list entry.
        /// </summary>
        protected void ProcessMarkupStockItems(ref ERPDataList changes, string lastIdentity, string newIdentity)
        {
            var wantedWarningType = default(System.Type);
            ProductGroups productGroups = new ProductGroups();
            // Only product groups flagged to use markup matter. If there are none, the list is
            // returned unchanged.
            productGroups.Query.Filters.Add(new Filter("DoItemsUseMarkup", true));
            productGroups.Find();
            if (productGroups.Count == 0)
            {
                return;
            }
            // Every price band is loaded once and reused for every qualifying stock item.
            Sage.Accounting.PriceBook.PriceBands priceBands = new Sage.Accounting.PriceBook.PriceBands();
            priceBands.Find();

            StockItems stockItems = new StockItems();
            foreach (Sage.Accounting.Stock.ProductGroup productGroup in productGroups)
            {
                long productGroupIndex = productGroup.ProductGroup;
                // Filters from the previous product group are cleared so that conditions do not
                // build up across loop iterations.
                stockItems.Query.Filters.Clear();
                stockItems.Find();
                
                stockItems.Query.Filters.Add(new Filter("ProductGroupDbKey", productGroupIndex));
                // Uses the same greater-than-OpLock watermark as the price query, so only stock
                // items changed since lastIdentity are considered.
                stockItems.Query.Filters.Add(new Filter("OpLock", Sage.Common.Data.FilterOperator.GreaterThan, ConversionHelper.StringToByteArray(lastIdentity)));
                stockItems.Find();
                foreach (Sage.Accounting.Stock.StockItem sItem in stockItems)
                {
                    wantedWarningType = typeof(Sage.Accounting.Exceptions.CannotChangeStockItemPriceException);
                    // Registers CannotChangeStockItemPriceException as an allowable warning on the
                    // item before its price collection is read. It is removed again in the branch
                    // where the item has no prices.
                    Sage.Accounting.Application.AllowableWarnings.Add(sItem, wantedWarningType);
                    // Only items with no price-book entries at all get synthetic prices. Items
                    // with even one price are skipped entirely.
                    if (sItem.StockItemPrices.Count <= 0)
                    {
                        Sage.Accounting.Application.AllowableWarnings.Delete(sItem, wantedWarningType);
                        var opLockAsString = ConversionHelper.ByteArrayToString(sItem.OpLock);
                        // Adds one record per band, so 2 qualifying items and 3 price bands append
                        // 6 records.
                        foreach (Sage.Accounting.PriceBook.PriceBand priceBand in priceBands)
                        {
                            // The price object is built in memory only, and this method never
                            // saves it.
                            Sage.Accounting.PriceBook.StockItemPrice stockItemPrice = new Sage.Accounting.PriceBook.StockItemPrice();
                            // Set again on every band because the ProcessEntity call below clears
                            // the flag each time.
                            this.IsDummyStockItemPrice = true;
                            
                            // set the new price list for the stock item Price.
                            stockItemPrice.Item = sItem;
                            stockItemPrice.PriceBand = priceBand;

                            wantedWarningType = typeof(Sage.Accounting.Exceptions.PriceStructureStockItemFreeOfChargeException);
                            // Allows the free-of-charge warning while the price is set to zero,
                            // then withdraws it.
                            Sage.Accounting.Application.AllowableWarnings.Add(stockItemPrice, wantedWarningType);
                            stockItemPrice.Price = 0;
                        
                            Sage.Accounting.Application.AllowableWarnings.Delete(stockItemPrice, wantedWarningType);
                            // Gives each synthetic record the stock item's version as its token,
                            // so every band's record for one item carries the same token.
                            string lastIdentifier = ConversionHelper.ByteArrayToString(sItem.OpLock);
                            ERPData newData = this.ProcessEntity(stockItemPrice, lastIdentifier);
                            changes.DataList.Add(newData);
                            stockItemPrice = null;
                        }
                    }
                }
            }
        }
    }
}
