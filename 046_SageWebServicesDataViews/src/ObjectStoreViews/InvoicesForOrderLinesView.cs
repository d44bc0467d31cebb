using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Invoice and credit note lines raised against sales order lines, with the document's date and type.
	/// </summary>
	[PersistentObject(TableName = "SOPInvoiceCreditLine")]
	public class InvoicesForOrderLinesView : View
	{
		protected Field _oSOPOrderReturnLineID;
		protected Field _oSOPInvoiceCreditLineID;
		protected Field _oSOPInvoiceCreditType;
		protected Field _oInvoiceCreditQuantity;
		protected Field _oOutstandingQuantity;
		protected Field _oInvoiceCreditDate;
		protected Field _oItemPrice;
		protected Field _oLineDiscountPercent;
		protected Field _oLineTotalValue;
		protected Field _oLineTaxValue;

		[MetaDataField(TableName = "SOPInvoiceCreditLine", FieldPropertyName = "_oSOPOrderReturnLineID", DbType = DbType.Int64)]
		public long SOPOrderReturnLineID
		{
			get { return _oSOPOrderReturnLineID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", FieldPropertyName = "_oSOPInvoiceCreditLineID", DbType = DbType.Int64)]
		public long SOPInvoiceCreditLineID
		{
			get { return _oSOPInvoiceCreditLineID.GetInt64(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditType", ColumnName = "Name", FieldPropertyName = "_oSOPInvoiceCreditType", DbType = DbType.String)]
		public string SOPInvoiceCreditType
		{
			get { return _oSOPInvoiceCreditType.GetString(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", FieldPropertyName = "_oInvoiceCreditQuantity", DbType = DbType.Decimal)]
		public decimal InvoiceCreditQuantity
		{
			get { return _oInvoiceCreditQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", FieldPropertyName = "_oOutstandingQuantity", DbType = DbType.Decimal)]
		public decimal OutstandingQuantity
		{
			get { return _oOutstandingQuantity.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCredit", ColumnName = "DocumentDate", FieldPropertyName = "_oInvoiceCreditDate", DbType = DbType.DateTime)]
		public DateTime InvoiceCreditDate
		{
			get { return _oInvoiceCreditDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", ColumnName = "UnitSellingPrice", FieldPropertyName = "_oItemPrice", DbType = DbType.Decimal)]
		public decimal ItemPrice
		{
			get { return _oItemPrice.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", ColumnName = "UnitDiscountPercent", FieldPropertyName = "_oLineDiscountPercent", DbType = DbType.Decimal)]
		public decimal LineDiscountPercent
		{
			get { return _oLineDiscountPercent.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", FieldPropertyName = "_oLineTotalValue", DbType = DbType.Decimal)]
		public decimal LineTotalValue
		{
			get { return _oLineTotalValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "SOPInvoiceCreditLine", FieldPropertyName = "_oLineTaxValue", DbType = DbType.Decimal)]
		public decimal LineTaxValue
		{
			get { return _oLineTaxValue.GetDecimal(); }
		}
	}
}
