using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Memo rows of posted supplier transactions, read from PLTranMemo with the transaction's supplier account.
	/// </summary>
	[PersistentObject(TableName = "PLTranMemo")]
	public class SupplierTranMemosView : TraderMemosView
	{
		protected Field _oPLPostedSupplierTranID;
		protected Field _oPLSupplierAccountID;

		[MetaDataField(TableName = "PLTranMemo", FieldPropertyName = "_oPLPostedSupplierTranID", DbType = DbType.Int64)]
		public long PLPostedSupplierTranID
		{
			get { return _oPLPostedSupplierTranID.GetInt64(); }
		}

		[MetaDataField(TableName = "PLPostedSupplierTran", FieldPropertyName = "_oPLSupplierAccountID", DbType = DbType.Int64)]
		public long PLSupplierAccountID
		{
			get { return _oPLSupplierAccountID.GetInt64(); }
		}

		[MetaDataField(TableName = "PLTranMemo", FieldPropertyName = "_oMemoText", DbType = DbType.String)]
		public override string MemoText
		{
			get { return _oMemoText.GetString(); }
		}

		[MetaDataField(TableName = "PLTranMemo", FieldPropertyName = "_oMemoCreatedBy", DbType = DbType.String)]
		public override string MemoCreatedBy
		{
			get { return _oMemoCreatedBy.GetString(); }
		}

		[MetaDataField(TableName = "PLTranMemo", ColumnName = "TimeAndDateMemoCreated", FieldPropertyName = "_oMemoCreatedDateTime", DbType = DbType.DateTime)]
		public override DateTime MemoCreatedDateTime
		{
			get { return _oMemoCreatedDateTime.GetDateTime(); }
		}

		[MetaDataField(TableName = "PLTranMemo", ColumnName = "Active", FieldPropertyName = "_oMemoIsActive", DbType = DbType.Boolean)]
		public override bool MemoIsActive
		{
			get { return _oMemoIsActive.GetBoolean(); }
		}
	}
}
