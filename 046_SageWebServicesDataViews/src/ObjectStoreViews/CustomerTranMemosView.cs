using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Memo rows of posted customer transactions, read from SLTranMemo with the transaction's customer account.
	/// </summary>
	[PersistentObject(TableName = "SLTranMemo")]
	public class CustomerTranMemosView : TraderMemosView
	{
		protected Field _oSLPostedCustomerTranID;
		protected Field _oSLCustomerAccountID;

		[MetaDataField(TableName = "SLTranMemo", FieldPropertyName = "_oSLPostedCustomerTranID", DbType = DbType.Int64)]
		public long SLPostedCustomerTranID
		{
			get { return _oSLPostedCustomerTranID.GetInt64(); }
		}

		[MetaDataField(TableName = "SLPostedCustomerTran", FieldPropertyName = "_oSLCustomerAccountID", DbType = DbType.Int64)]
		public long SLCustomerAccountID
		{
			get { return _oSLCustomerAccountID.GetInt64(); }
		}

		[MetaDataField(TableName = "SLTranMemo", FieldPropertyName = "_oMemoText", DbType = DbType.String)]
		public override string MemoText
		{
			get { return _oMemoText.GetString(); }
		}

		[MetaDataField(TableName = "SLTranMemo", FieldPropertyName = "_oMemoCreatedBy", DbType = DbType.String)]
		public override string MemoCreatedBy
		{
			get { return _oMemoCreatedBy.GetString(); }
		}

		[MetaDataField(TableName = "SLTranMemo", ColumnName = "TimeAndDateMemoCreated", FieldPropertyName = "_oMemoCreatedDateTime", DbType = DbType.DateTime)]
		public override DateTime MemoCreatedDateTime
		{
			get { return _oMemoCreatedDateTime.GetDateTime(); }
		}

		[MetaDataField(TableName = "SLTranMemo", ColumnName = "Active", FieldPropertyName = "_oMemoIsActive", DbType = DbType.Boolean)]
		public override bool MemoIsActive
		{
			get { return _oMemoIsActive.GetBoolean(); }
		}
	}
}
