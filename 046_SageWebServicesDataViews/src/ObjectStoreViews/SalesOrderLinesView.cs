using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Sales order lines with their item, tax rate, line type, stock item type, order and customer.
	/// </summary>
	[PersistentObject(TableName = "SOPOrderReturnLine")]
	public class SalesOrderLinesView : View
	{
		protected Field _oPrintSequenceNumber;
		protected Field _oItemCode;
		protected Field _oItemDescription;
		protected Field _oLineQuantity;
		protected Field _oUnitSellingPrice;
		protected Field _oUnitDiscountPercent;
		protected Field _oLineTaxValue;
		protected Field _oTaxCode;
		protected Field _oAllocatedQuantity;
		protected Field _oDespatchReceiptQuantity;
		protected Field _oLineTotalValue;
		protected Field _oPOPOrder;
		protected Field _oComplete;
		protected Field _oLineType;
		protected Field _oStockItemType;
		protected Field _oLineTypeID;
		protected Field _oStockItemTypeID;
		protected Field _oSOPOrderReturnID;
		protected Field _oSOPOrderReturnLineID;
		protected Field _oCustomerID;
		protected Field _oItemID;
		protected Field _oCustomerDocumentNo;
		protected Field _oDocumentNo;
		protected Field _oPostCode;
		protected Field _oCustomerAccountName;

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oPrintSequenceNumber", DbType = DbType.Int32)]
		public int PrintSequenceNumber
		{
			get { return _oPrintSequenceNumber.GetInt32(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oItemCode", DbType = DbType.String)]
		public string ItemCode
		{
			get { return _oItemCode.GetString(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oItemDescription", DbType = DbType.String)]
		public string ItemDescription
		{
			get { return _oItemDescription.GetString(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oLineQuantity", DbType = DbType.Decimal)]
		public decimal LineQuantity
		{
			get { return _oLineQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oUnitSellingPrice", DbType = DbType.Decimal)]
		public decimal UnitSellingPrice
		{
			get { return _oUnitSellingPrice.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oUnitDiscountPercent", DbType = DbType.Decimal)]
		public decimal UnitDiscountPercent
		{
			get { return _oUnitDiscountPercent.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oLineTaxValue", DbType = DbType.Decimal)]
		public decimal LineTaxValue
		{
			get { return _oLineTaxValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "SYSTaxRate", ColumnName = "Code", FieldPropertyName = "_oTaxCode", DbType = DbType.Int32)]
		public int TaxCode
		{
			get { return _oTaxCode.GetInt32(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oAllocatedQuantity", DbType = DbType.Decimal)]
		public decimal AllocatedQuantity
		{
			get { return _oAllocatedQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oDespatchReceiptQuantity", DbType = DbType.Decimal)]
		public decimal DespatchReceiptQuantity
		{
			get { return _oDespatchReceiptQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oLineTotalValue", DbType = DbType.Decimal)]
		public decimal LineTotalValue
		{
			get { return _oLineTotalValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oPOPOrder", DbType = DbType.String)]
		public string POPOrder
		{
			get { return _oPOPOrder.GetString(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", ColumnName = "LineIsComplete", FieldPropertyName = "_oComplete", DbType = DbType.Boolean)]
		public bool Complete
		{
			get { return _oComplete.GetBoolean(); }
		}

		[MetaDataField(TableName = "OrderReturnLineType", ColumnName = "Name", FieldPropertyName = "_oLineType", DbType = DbType.String)]
		public string LineType
		{
			get { return _oLineType.GetString(); }
		}

		[MetaDataField(TableName = "StockItemType", ColumnName = "Name", FieldPropertyName = "_oStockItemType", DbType = DbType.String)]
		public string StockItemType
		{
			get { return _oStockItemType.GetString(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oLineTypeID", DbType = DbType.Int64)]
		public long LineTypeID
		{
			get { return _oLineTypeID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oStockItemTypeID", DbType = DbType.Int64)]
		public long StockItemTypeID
		{
			get { return _oStockItemTypeID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oSOPOrderReturnID", DbType = DbType.Int64)]
		public long SOPOrderReturnID
		{
			get { return _oSOPOrderReturnID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPOrderReturnLine", FieldPropertyName = "_oSOPOrderReturnLineID", DbType = DbType.Int64)]
		public long SOPOrderReturnLineID
		{
			get { return _oSOPOrderReturnLineID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPOrderReturn", FieldPropertyName = "_oCustomerID", DbType = DbType.Int64)]
		public long CustomerID
		{
			get { return _oCustomerID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPStandardItemLink", FieldPropertyName = "_oItemID", DbType = DbType.Int64)]
		public long ItemID
		{
			get { return _oItemID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPOrderReturn", FieldPropertyName = "_oCustomerDocumentNo", DbType = DbType.String)]
		public string CustomerDocumentNo
		{
			get { return _oCustomerDocumentNo.GetString(); }
		}

		[MetaDataField(TableName = "SOPOrderReturn", FieldPropertyName = "_oDocumentNo", DbType = DbType.String)]
		public string DocumentNo
		{
			get { return _oDocumentNo.GetString(); }
		}

		[MetaDataField(TableName = "SLCustomerLocation", FieldPropertyName = "_oPostCode", DbType = DbType.String)]
		public string PostCode
		{
			get { return _oPostCode.GetString(); }
		}

		[MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCustomerAccountName", DbType = DbType.String)]
		public string CustomerAccountName
		{
			get { return _oCustomerAccountName.GetString(); }
		}
	}
}
