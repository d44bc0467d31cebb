using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Stock items with their product group and the warehouses that hold them.
	/// </summary>
	[PersistentObject(TableName = "StockItem")]
	public class StockItemOSView : View
	{
		protected Field _oCode;
		protected Field _oDescription;
		protected Field _oItemID;
		protected Field _oProductGroupName;
		protected Field _oWarehouseName;

		[MetaDataField(TableName = "StockItem", FieldPropertyName = "_oCode", DbType = DbType.String)]
		public string Code
		{
			get { return _oCode.GetString(); }
		}

		[MetaDataField(TableName = "StockItem", FieldPropertyName = "_oDescription", DbType = DbType.String)]
		public string Description
		{
			get { return _oDescription.GetString(); }
		}

		[MetaDataField(TableName = "StockItem", FieldPropertyName = "_oItemID", DbType = DbType.Int64)]
		public long ItemID
		{
			get { return _oItemID.GetInt64(); }
		}

		[MetaDataField(TableName = "ProductGroup", ColumnName = "Description", FieldPropertyName = "_oProductGroupName", DbType = DbType.String)]
		public string ProductGroupName
		{
			get { return _oProductGroupName.GetString(); }
		}

		[MetaDataField(TableName = "Warehouse", ColumnName = "Name", FieldPropertyName = "_oWarehouseName", DbType = DbType.String)]
		public string WarehouseName
		{
			get { return _oWarehouseName.GetString(); }
		}
	}
}
