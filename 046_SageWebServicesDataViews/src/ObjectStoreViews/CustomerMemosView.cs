using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Customer account memo rows read from SLAccountMemo, joined to their customer account.
	/// </summary>
	[PersistentObject(TableName = "SLAccountMemo")]
	public class CustomerMemosView : TraderMemosView
	{
		protected Field _oSLCustomerAccountID;

		[MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oSLCustomerAccountID", DbType = DbType.Int64)]
		public long SLCustomerAccountID
		{
			get { return _oSLCustomerAccountID.GetInt64(); }
		}

		[MetaDataField(TableName = "SLAccountMemo", FieldPropertyName = "_oMemoText", DbType = DbType.String)]
		public override string MemoText
		{
			get { return _oMemoText.GetString(); }
		}

		[MetaDataField(TableName = "SLAccountMemo", FieldPropertyName = "_oMemoCreatedBy", DbType = DbType.String)]
		public override string MemoCreatedBy
		{
			get { return _oMemoCreatedBy.GetString(); }
		}

		[MetaDataField(TableName = "SLAccountMemo", ColumnName = "TimeAndDateMemoCreated", FieldPropertyName = "_oMemoCreatedDateTime", DbType = DbType.DateTime)]
		public override DateTime MemoCreatedDateTime
		{
			get { return _oMemoCreatedDateTime.GetDateTime(); }
		}

		[MetaDataField(TableName = "SLAccountMemo", ColumnName = "Active", FieldPropertyName = "_oMemoIsActive", DbType = DbType.Boolean)]
		public override bool MemoIsActive
		{
			get { return _oMemoIsActive.GetBoolean(); }
		}
	}
}
