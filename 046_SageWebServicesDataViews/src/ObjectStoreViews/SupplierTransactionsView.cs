using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Common.Expressions;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Posted supplier transactions with their transaction type and source module names.
	/// </summary>
	[PersistentObject(TableName = "PLPostedSupplierTran")]
	public class SupplierTransactionsView : View
	{
		protected Field _oPLPostedSupplierTranID;
		protected Field _oPLSupplierAccountID;
		protected Field _oSYSTraderTranType;
		protected Field _oTransactionDate;
		protected Field _oTransactionReference;
		protected Field _oGoodsValueInAccountCurrency;
		protected Field _oTaxValue;
		protected Field _oDiscountValue;
		protected Field _oDiscountPercent;
		protected Field _oDaysDiscountValid;
		protected Field _oAllocatedValue;
		protected Field _oDueDate;
		protected Field _oPostedDate;
		protected Field _oSource;
		protected Field _oUniqueReference;
		protected Field _oHasOutstandingValue;

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oPLPostedSupplierTranID", DbType = DbType.Int64)]
		public long PLPostedSupplierTranID
		{
			get { return _oPLPostedSupplierTranID.GetInt64(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oPLSupplierAccountID", DbType = DbType.Int64)]
		public long PLSupplierAccountID
		{
			get { return _oPLSupplierAccountID.GetInt64(); }
		}

		[MetaDataField(TableName = "SYSTraderTranType", ColumnName = "Name", FieldPropertyName = "_oSYSTraderTranType", DbType = DbType.String)]
		public string SYSTraderTranType
		{
			get { return _oSYSTraderTranType.GetString(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oTransactionDate", DbType = DbType.DateTime)]
		public DateTime TransactionDate
		{
			get { return _oTransactionDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oTransactionReference", DbType = DbType.String)]
		public string TransactionReference
		{
			get { return _oTransactionReference.GetString(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oGoodsValueInAccountCurrency", DbType = DbType.Decimal)]
		public decimal GoodsValueInAccountCurrency
		{
			get { return _oGoodsValueInAccountCurrency.GetDecimal(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oTaxValue", DbType = DbType.Decimal)]
		public decimal TaxValue
		{
			get { return _oTaxValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oDiscountValue", DbType = DbType.Decimal)]
		public decimal DiscountValue
		{
			get { return _oDiscountValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", ColumnName = "DiscountPercentage", FieldPropertyName = "_oDiscountPercent", DbType = DbType.Decimal)]
		public decimal DiscountPercent
		{
			get { return _oDiscountPercent.GetDecimal(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oDaysDiscountValid", DbType = DbType.String)]
		public string DaysDiscountValid
		{
			get { return _oDaysDiscountValid.GetString(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oAllocatedValue", DbType = DbType.Decimal)]
		public decimal AllocatedValue
		{
			get { return _oAllocatedValue.GetDecimal(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oDueDate", DbType = DbType.DateTime)]
		public DateTime DueDate
		{
			get { return _oDueDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oPostedDate", DbType = DbType.DateTime)]
		public DateTime PostedDate
		{
			get { return _oPostedDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "SYSModule", ColumnName = "Name", FieldPropertyName = "_oSource", DbType = DbType.String)]
		public string Source
		{
			get { return _oSource.GetString(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", ColumnName = "UniqueReferenceNumber", FieldPropertyName = "_oUniqueReference", DbType = DbType.String)]
		public string UniqueReference
		{
			get { return _oUniqueReference.GetString(); }
		}

		/// <summary>
		/// Outstanding value, computed in the query as GoodsValueInAccountCurrency minus AllocatedValue.
		/// </summary>
		[MetaDataField(Name = "HasOutstandingValue", FieldPropertyName = "_oHasOutstandingValue", DbType = DbType.Decimal, IsExpression = true, IsTransient = true)]
		[Expression(ExpressionName = "Debit - Credit", ExpressionID = "A")]
		[BinaryExpression(ID = "A", LeftParameterID = "B", RightParameterID = "C", Operator = BinaryExpressionOperator.Subtract)]
		[FieldExpression(ID = "B", FieldName = "GoodsValueInAccountCurrency")]
		[FieldExpression(ID = "C", FieldName = "AllocatedValue")]
		public decimal HasOutstandingValue
		{
			get { return _oHasOutstandingValue.GetDecimal(); }
		}
	}
}
