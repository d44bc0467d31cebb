using Sage.Common.Data;									// For 'DbKey'.
using Sage.ObjectStore;									// For 'ERPObject', 'Field'.
using Sage.ObjectStore.Builder;							// For 'PersistentObjectAttribute', 'MetaDataFieldAttribute'.
using System;											// For 'DateTime'.
using System.Data;										// For 'DbType'.

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Supplier memo rows read from PLAccountMemo; each memo property maps a column on that table
	/// to a field declared in TraderMemosView.
	/// </summary>
	[PersistentObject(TableName = "PLAccountMemo")]
	public class SupplierMemosView : TraderMemosView
	{
		#region Constants
		/// <summary>
		/// A database field identifier for accessing the pl supplier account 
		/// ID.
		/// </summary>
		public const string FIELD_PLSUPPLIERACCOUNTID = "PLSupplierAccountID";
		#endregion

		#region Fields
		/// <summary>
		/// Describes pl supplier account ID.
		/// </summary>
		protected Field _oPLSupplierAccountID;
		#endregion

		#region Types
		/// <summary>
		/// A typed meta-data-field class to describe the 'PLSupplierAccountID'
		/// field within a PLAccountMemo instance.
		/// </summary>
		/// <remarks>
		/// ERPObject - the identifier for the relevant foreign account.
		/// </remarks>
		[MetaDataField(
			TableName	= "PLSupplierAccount",
			FieldPropertyName	= "_oPLSupplierAccountID",
			IsIndexed	= true,
			IsUnique	= true,
			DbType		= DbType.Int64)]
		//---------------------------------------------------------------------
		public Sage.Common.Data.DbKey PLSupplierAccountID
		//---------------------------------------------------------------------
		{
			// The account ID is returned as a DbKey, not as a number like the other ID properties
			// in these views.
			get
			{
				return _oPLSupplierAccountID.GetDbKey();
			}
		}
		#endregion

		#region Properties
		/// <summary>
		/// A typed meta-data-field class to describe the 'MemoText' field within
		/// a PLAccountMemo instance.
		/// </summary>
		/// <remarks>
		/// ERPString - text associated with the logged memo.
		/// </remarks>
		[MetaDataField(	
			TableName	= "PLAccountMemo",
			FieldPropertyName	= "_oMemoText",
			IsIndexed	= false,
			IsUnique	= false,
			DbType		= DbType.String,
			Precision	= 1000,
            ColumnName = "MemoText")]
		//---------------------------------------------------------------------
		public override string MemoText
		//---------------------------------------------------------------------
		{
			get
			{
				return _oMemoText.GetString();
			}
		}

		/// <summary>
		/// A typed meta-data-field class to describe the 'MemoCreatedBy' field
		/// within a PLAccountMemo instance.
		/// </summary>
		/// <remarks>
		/// ERPString - the name of the relevant trader contact.
		/// </remarks>
		[MetaDataField(
			TableName	= "PLAccountMemo",
			FieldPropertyName	= "_oMemoCreatedBy",
			IsIndexed	= false,
			IsUnique	= false,
			DbType		= DbType.String,
            ColumnName = "MemoCreatedBy")]
		//---------------------------------------------------------------------
		public override string MemoCreatedBy
		//---------------------------------------------------------------------
		{
			get
			{
				return _oMemoCreatedBy.GetString();
			}
		}

		/// <summary>
		/// A typed meta-data-field class to describe the 'MemoCreatedDateTime'
		/// field within a PLAccountMemo instance.
		/// </summary>
		/// <remarks>
		/// ERPDateTime - date/time memo was logged.
		/// </remarks>
		[MetaDataField(
			TableName	= "PLAccountMemo",
			FieldPropertyName	= "_oMemoCreatedDateTime",
			IsIndexed	= false,
			IsUnique	= false,
			DbType		= DbType.DateTime,
            ColumnName = "TimeAndDateMemoCreated")]
		//---------------------------------------------------------------------
		public override DateTime MemoCreatedDateTime
		//---------------------------------------------------------------------
		{
			get
			{
				return _oMemoCreatedDateTime.GetDateTime();
			}
		}

		/// <summary>
		/// A typed meta-data-field class to describe the 'MemoIsActive' field
		/// within a PLAccountMemo instance.
		/// </summary>
		/// <remarks>
		/// ERPBoolean - whether this memo should, or should not, appear in 
		/// traders documentation.
		/// </remarks>
		[MetaDataField(
			TableName	= "PLAccountMemo",
			FieldPropertyName	= "_oMemoIsActive",
			IsIndexed	= false,
			IsUnique	= false,
			DbType		= DbType.Boolean,
            ColumnName = "Active")]
		//---------------------------------------------------------------------
		public override bool MemoIsActive
		//---------------------------------------------------------------------
		{
			get
			{
				return _oMemoIsActive.GetBoolean();
			}
		}
		#endregion
	}
}
