using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Purchase order lines with their item, tax rate, line type, stock item type and order.
	/// </summary>
	[PersistentObject(TableName = "POPOrderReturnLine")]
	public class PurchaseOrderLinesView : View
	{
		protected Field _oDocumentNo;
		protected Field _oPrintSequenceNumber;
		protected Field _oItemCode;
		protected Field _oItemDescription;
		protected Field _oLineQuantity;
		protected Field _oUnitBuyingPrice;
		protected Field _oUnitDiscountPercent;
		protected Field _oLineTaxValue;
		protected Field _oTaxRate;
		protected Field _oReceiptReturnQuantity;
		protected Field _oLineTotalValue;
		protected Field _oLineType;
		protected Field _oLineTypeID;
		protected Field _oStockItemType;
		protected Field _oStockItemTypeID;
		protected Field _oPOPOrderReturnID;
		protected Field _oPOPOrderReturnLineID;
		protected Field _oItemID;
		protected Field _oSupplierID;

		[MetaDataField(TableName = "POPOrderReturn", FieldPropertyName = "_oDocumentNo", DbType = DbType.String)]
		public string DocumentNo
		{
			get { return _oDocumentNo.GetString(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oPrintSequenceNumber", DbType = DbType.Int32)]
		public int PrintSequenceNumber
		{
			get { return _oPrintSequenceNumber.GetInt32(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oItemCode", DbType = DbType.String)]
		public string ItemCode
		{
			get { return _oItemCode.GetString(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oItemDescription", DbType = DbType.String)]
		public string ItemDescription
		{
			get { return _oItemDescription.GetString(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oLineQuantity", DbType = DbType.Decimal)]
		public decimal LineQuantity
		{
			get { return _oLineQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oUnitBuyingPrice", DbType = DbType.Decimal)]
		public decimal UnitBuyingPrice
		{
			get { return _oUnitBuyingPrice.GetDecimal(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oUnitDiscountPercent", DbType = DbType.Decimal)]
		public decimal UnitDiscountPercent
		{
			get { return _oUnitDiscountPercent.GetDecimal(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oLineTaxValue", DbType = DbType.Decimal)]
		public decimal LineTaxValue
		{
			get { return _oLineTaxValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "SYSTaxRate", FieldPropertyName = "_oTaxRate", DbType = DbType.Decimal)]
		public decimal TaxRate
		{
			get { return _oTaxRate.GetDecimal(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oReceiptReturnQuantity", DbType = DbType.Decimal)]
		public decimal ReceiptReturnQuantity
		{
			get { return _oReceiptReturnQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oLineTotalValue", DbType = DbType.Decimal)]
		public decimal LineTotalValue
		{
			get { return _oLineTotalValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "OrderReturnLineType", ColumnName = "Name", FieldPropertyName = "_oLineType", DbType = DbType.String)]
		public string LineType
		{
			get { return _oLineType.GetString(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oLineTypeID", DbType = DbType.Int64)]
		public long LineTypeID
		{
			get { return _oLineTypeID.GetInt64(); }
		}

		[MetaDataField(TableName = "StockItemType", ColumnName = "Name", FieldPropertyName = "_oStockItemType", DbType = DbType.String)]
		public string StockItemType
		{
			get { return _oStockItemType.GetString(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oStockItemTypeID", DbType = DbType.Int64)]
		public long StockItemTypeID
		{
			get { return _oStockItemTypeID.GetInt64(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oPOPOrderReturnID", DbType = DbType.Int64)]
		public long POPOrderReturnID
		{
			get { return _oPOPOrderReturnID.GetInt64(); }
		}

		[MetaDataField(TableName = "POPOrderReturnLine", FieldPropertyName = "_oPOPOrderReturnLineID", DbType = DbType.Int64)]
		public long POPOrderReturnLineID
		{
			get { return _oPOPOrderReturnLineID.GetInt64(); }
		}

		[MetaDataField(TableName = "POPStandardItemLink", FieldPropertyName = "_oItemID", DbType = DbType.Int64)]
		public long ItemID
		{
			get { return _oItemID.GetInt64(); }
		}

		[MetaDataField(TableName = "POPOrderReturn", FieldPropertyName = "_oSupplierID", DbType = DbType.Int64)]
		public long SupplierID
		{
			get { return _oSupplierID.GetInt64(); }
		}
	}
}
