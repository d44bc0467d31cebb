/*
 * Maps rows of the POPOrderReturn table, plus a status name from the DocumentStatus table, onto a
 * read-only View whose properties each unwrap one protected Field into a typed value. Each
 * MetaDataField attribute gives the source table and column, the database type, and, in
 * FieldPropertyName, the exact protected field that backs the property. That string and the field
 * name must stay identical. Nothing in the class assigns the fields; they are only read through
 * the getters. The FIELD_ constants give string names for the values, and they match the property
 * names in most cases but not all.
 */
using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Web.Services.DataViews;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Sage.Web.Services.DataViews.ObjectStoreViews.PurchaseOrdersView
	/// </summary>
	[PersistentObject(TableName = "POPOrderReturn")]
	public class PurchaseOrdersView : View
	{	
		//field name Constants
		public const string FIELD_DOCUMENTNUMBER = "DocumentNo";
		public const string FIELD_DOCUMENTDATE = "DocumentDate";
		/// <summary>
		/// The net, tax and gross constants hold the property names DocumentNetValue,
		/// DocumentTaxValue and DocumentGrossValue, not the TotalNetValue, TotalTaxValue and
		/// TotalGrossValue columns those properties read.
		/// </summary>
		public const string FIELD_DOCUMENTNETVALUE = "DocumentNetValue";
		public const string FIELD_DOCUMENTTAXVALUE = "DocumentTaxValue";
		public const string FIELD_DOCUMENTGROSSVALUE = "DocumentGrossValue";
		public const string FIELD_POPOrderReturnID = "POPOrderReturnID";
		/// <summary>
		/// FIELD_CustomerID holds the text "SupplierID", which matches the SupplierID property and
		/// column, so the constant's name and its value differ.
		/// </summary>
		public const string FIELD_CustomerID = "SupplierID";
		public const string FIELD_STATUS = "DocumentStatus";
		public const string FIELD_STATUSID = "DocumentStatusID";
		public const string FIELD_REQUESTEDDELIVERYDATE = "RequestedDeliveryDate";
		public const string FIELD_SUPPLIERDOCUMENTNUMBER = "SupplierDocumentNumber";
		/// <summary>
		/// "CreatedBy" is the property name; the column behind that property is DocumentCreatedBy.
		/// </summary>
		public const string FIELD_CREATEDBY = "CreatedBy";
		public const string FIELD_DOCUMENTTYPEID = "DocumentTypeID";

		//internal Fields objects
		protected Field _oDocumentNumber;
		/// <summary>
		/// Each field below is named in one MetaDataField attribute's FieldPropertyName, so
		/// renaming a field without changing that string breaks its link to the property.
		/// </summary>
		protected Field _oDocumentDate;
		protected Field _oDocumentNetValue;
		protected Field _oDocumentTaxValue;
		protected Field _oDocumentGrossValue;
		protected Field _oPOPOrderReturnID;
		protected Field _oSupplierID;
		protected Field _oDocumentStatus;
		protected Field _oDocumentStatusID;
		protected Field _oDocumentRequestedDeliveryDate;
		protected Field _oSupplierDocumentNumber;
		protected Field _oDocumentCreatedBy;
		protected Field _oDocumentTypeID;

		//Properties
		/// <summary>
		/// POPOrderReturnID
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "POPOrderReturnID", FieldPropertyName = "_oPOPOrderReturnID", DbType = DbType.Int64, IsIndexed = true, IsUnique = true)]
		public long POPOrderReturnID
		{
			get
			{
				// GetInt64 returns the value as a long, matching the Int64 DbType declared in the
				// attribute above.
				return _oPOPOrderReturnID.GetInt64();
			}
		}
		
		/// <summary>
		/// SupplierID
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "SupplierID", FieldPropertyName = "_oSupplierID", DbType = DbType.Int64, IsIndexed = true, IsUnique = true)]
		public long SupplierID
		{
			get
			{
				return _oSupplierID.GetInt64();
			}
		}
		
		/// <summary>
		/// DocumentTypeID
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "DocumentTypeID", FieldPropertyName = "_oDocumentTypeID", DbType = DbType.Int64, IsIndexed = true, IsUnique = true)]
		public long DocumentTypeID
		{
			get
			{
				return _oDocumentTypeID.GetInt64();
			}
		}
		
		/// <summary>
		/// DocumentDate
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "DocumentDate", FieldPropertyName = "_oDocumentDate", DbType = DbType.DateTime, IsIndexed = false, IsUnique = false)]
		public DateTime DocumentDate
		{
			get
			{
				// GetDateTime returns the value as a DateTime, matching the DateTime DbType in the
				// attribute.
				return _oDocumentDate.GetDateTime();
			}
		}
		
		/// <summary>
		/// DocumentNetValue
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "TotalNetValue", FieldPropertyName = "_oDocumentNetValue", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public decimal DocumentNetValue
		{
			get
			{
				// Reads the TotalNetValue column even though the property and its constant both
				// say DocumentNetValue; tax and gross follow the same pattern.
				return _oDocumentNetValue.GetDecimal();
			}
		}
		
		/// <summary>
		/// DocumentTaxValue
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "TotalTaxValue", FieldPropertyName = "_oDocumentTaxValue", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public decimal DocumentTaxValue
		{
			get
			{
				return _oDocumentTaxValue.GetDecimal();
			}
		}
		
		/// <summary>
		/// DocumentGrossValue
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "TotalGrossValue", FieldPropertyName = "_oDocumentGrossValue", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public decimal DocumentGrossValue
		{
			get
			{
				return _oDocumentGrossValue.GetDecimal();
			}
		}
		
		/// <summary>
		/// RequestedDeliveryDate
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "RequestedDeliveryDate", FieldPropertyName = "_oDocumentRequestedDeliveryDate", DbType = DbType.DateTime, IsIndexed = false, IsUnique = false)]
		public DateTime RequestedDeliveryDate
		{
			get
			{
				// The backing field is _oDocumentRequestedDeliveryDate, not a name matching the
				// property, so only the FieldPropertyName string ties the two together.
				return _oDocumentRequestedDeliveryDate.GetDateTime();
			}
		}
		
		/// <summary>
		/// SupplierDocumentNumber
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "SupplierDocumentNo", FieldPropertyName = "_oSupplierDocumentNumber", DbType = DbType.String, IsIndexed = false, IsUnique = false)]
		public string SupplierDocumentNumber
		{
			get
			{
				// Uses the Field's ToString rather than GetString, as DocumentNumber and CreatedBy
				// also do; DocumentStatus is the only string property here that calls GetString.
				return _oSupplierDocumentNumber.ToString();
			}
		}
		
		/// <summary>
		/// DocumentNumber
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "DocumentNo", FieldPropertyName = "_oDocumentNumber", DbType = DbType.String, IsIndexed = false, IsUnique = false)]
		public string DocumentNumber
		{
			get
			{
				// The column and FIELD_DOCUMENTNUMBER are both DocumentNo, while the property
				// itself is DocumentNumber.
				return _oDocumentNumber.ToString();
			}
		}
		
		/// <summary>
		/// CreatedBy
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "DocumentCreatedBy", FieldPropertyName = "_oDocumentCreatedBy", DbType = DbType.String, IsIndexed = false, IsUnique = false)]
		public string CreatedBy
		{
			get
			{
				return _oDocumentCreatedBy.ToString();
			}
		}
		
		/// <summary>
		/// DocumentStatusID
		/// </summary>
		[MetaDataField(TableName = "POPOrderReturn", ColumnName = "DocumentStatusID", FieldPropertyName = "_oDocumentStatusID", DbType = DbType.Int64, IsIndexed = false, IsUnique = false)]
		public long DocumentStatusID
		{
			get
			{
				// This is the numeric status key held on POPOrderReturn; the readable status name
				// is exposed separately by DocumentStatus.
				return _oDocumentStatusID.GetInt64();
			}
		}
		
		/// <summary>
		/// DocumentStatus
		/// </summary>
		[MetaDataField(TableName = "DocumentStatus", ColumnName = "Name", FieldPropertyName = "_oDocumentStatus", DbType = DbType.String, IsIndexed = false, IsUnique = false)]
		public string DocumentStatus
		{
			get
			{
				// Unlike every other property in this class, this reads from the DocumentStatus
				// table's Name column rather than POPOrderReturn, so its value depends on that
				// table being part of the query.
				return _oDocumentStatus.GetString();
			}
		}	
	}
}
