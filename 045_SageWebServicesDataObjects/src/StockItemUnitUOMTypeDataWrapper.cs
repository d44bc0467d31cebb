using System;
using Sage.ObjectStore;
using Sage.Accounting.Stock;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Read-only wrapper that sends the sell-quantity units of measure of a stock item as unit
    /// records.
    /// </summary>
    public class StockItemUnitUOMTypeDataWrapper : CyraliaDataWrapper
	{
		/// <summary>
		/// Returns the delete log entity name for the object. i.e. "Cyralia.StockItemUnitUOMType."
		/// </summary>
		public override string DeleteLogEntityName
		{
			get { return "Cyralia.StockItemUnitUOMType"; }
		}
		/// <summary>
		/// Returns a new instance of the appropriate Cyralia Collection.
		/// </summary>
		public override PersistentObjectCollection EntityCollection
		{
			get { return new StockItemUnitUOMTypes(); }
		}
		/// <summary>
		/// Gets the Field name to use for OpLock validation
		/// </summary>
		public override string FIELD_OPLOCK
		{
			get { return "OpLock"; }
		}
		/// <summary>
		/// Converts a StockItemUnitUOMType entity to ERPData. This method will throw an exception if passed any other
		/// entity type.
		/// </summary>
		/// <param name="entity"></param>
		/// <param name="lastIdentity"></param>
		/// <returns></returns>
		public override ERPData ProcessEntity(object entity, string lastIdentity)
		{
			Logger.GetLogger().Debug(string.Format("({0}, {1})", entity, lastIdentity));

			if (entity == null) { throw new ArgumentNullException("entity", "Cannot process a Null Entity"); }
			// An exact type match is required, so subclasses of StockItemUnitUOMType are refused
			// as well.
			if (entity.GetType() != typeof(Sage.Accounting.Stock.StockItemUnitUOMType))
			{
				throw new ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.Stock.StockItemUnitUOMType but got {0}", entity.GetType()));
			}

			Sage.Accounting.Stock.StockItemUnitUOMType uomType = null;
			string opLock = string.Empty;
			ERPData data = null;
			Sage.Accounting.Stock.StockItem stockItem = null;

			try
			{
				uomType = entity as Sage.Accounting.Stock.StockItemUnitUOMType;
				// The entity's OpLock, as a string, becomes the change token so the client can
				// spot later edits.
				opLock = Sage.Web.Services.Framework.ConversionHelper.ByteArrayToString(uomType.OpLock);
				data = new ERPData(opLock, ERPChangeTypeEnum.ChangeCreateUpdate);
				stockItem = uomType.StockItem;

				// Returns null, meaning no record, for any unit that is not a selling-quantity
				// type unless the product group lets multiple units be used for sale quantities.
				if (!(stockItem.ProductGroup.SellQuantsUseMultUnits) && uomType.UnitOfMeasureType != UnitTypeEnum.SellQuantities)
				{
					return null;
				}
                // Never flagged as the default unit; the default value is always false for these
                // records.
                data.DataList.Add(StockItemUnitDataWrapper.CHANGE_DEFAULTVALUE, false);
                data.DataList.Add(StockItemUnitDataWrapper.CHANGE_MULTIPLEOFBASEUNIT, uomType.Unit.MultipleOfBaseUnit);
				data.DataList.Add(StockItemUnitDataWrapper.CHANGE_NAME, uomType.Unit.Name);
				// The record key is the UOM type's own key, not the unit's key, so one unit shared
				// by many items gives a separate record for each item.
				data.DataList.Add(StockItemUnitDataWrapper.CHANGE_PRIMARYKEY, uomType.PrimaryKey.Value.ToString());
				data.DataList.Add(
					StockItemUnitDataWrapper.CHANGE_UNITPRIMARYKEY, uomType.Unit.PrimaryKey.Value);
				data.DataList.Add(StockItemUnitDataWrapper.CHANGE_STOCKITEMPRIMARYKEY, uomType.StockItem.PrimaryKey.Value);

				ProcessAdditionalFields(uomType, data, this.EntityName);
				Logger.GetLogger().Debug("Complete.");
				return data;
			}
			catch (Exception ex)
			{
				Logger.GetLogger().Error(ex.Message, ex);
				throw ex;
			}
		}
		protected override string EntityName 
		{
			get { return "StockItemUnitUOM"; }
		}
		/// <summary>
		/// Not supported. Takes data from Sage Extra for the Create method call. This is called by the Web Service via reflection. 
		/// </summary>
		/// <param name="detailsToCreate"></param>
		/// <param name="foreignID"></param>
		/// <returns></returns>
		public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
		{
			throw new Exception("Not implemented, this entity is read only.");
		}
		/// <summary>
		/// Not supported. Takes data from Sage Extra for the Update method call. This is called by the Web Service via reflection.
		/// </summary>
		/// <param name="detailsToUpdate"></param>
		/// <returns></returns>
		public override ERPTransactionResult Update(DataChange detailsToUpdate)
		{
			throw new Exception("Not implemented, this entity is read only.");
		}
		/// <summary>
		/// Not supported. Takes data from Sage Extra for the Delete method call. This is called by the Web Service via reflection.
		/// </summary>
		/// <param name="detailsToDelete"></param>
		/// <returns></returns>
		public override ERPTransactionResult Delete(DataChange detailsToDelete)
		{
			throw new Exception("Not implemented, this entity is read only.");
		}
	}
}
