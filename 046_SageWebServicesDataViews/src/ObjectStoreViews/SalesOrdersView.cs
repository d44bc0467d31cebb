/*
 * Maps sales order and return documents from SOPOrderReturn. Status names come from DocumentStatus
 * and type names from SOPOrderReturnType. Each public property reads from the protected Field
 * named in its attribute. Numbers and dates use typed getters, while several text properties call
 * ToString on the Field instead of GetString. Several FIELD_ constants differ from the column
 * names the attributes use.
 */
using System;
using System.Text;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	[PersistentObject(TableName = TABLENAME)]
	public class SalesOrdersView : Sage.Common.DataAccess.View
	{
		#region Private Fields
		protected const string TABLENAME = "SOPOrderReturn";
		/// <summary>
		/// Not every constant is a column name: for example FIELD_DOCUMENTNETVALUE is
		/// "DocumentNetValue" while the attribute maps column TotalNetValue, and
		/// FIELD_DATEREQUESTED is "DateRequested" while the column is RequestedDeliveryDate.
		/// </summary>
		public const string FIELD_DOCUMENTNUMBER = "DocumentNo";
		public const string FIELD_DOCUMENTDATE = "DocumentDate";
		public const string FIELD_DOCUMENTNETVALUE = "DocumentNetValue";
		public const string FIELD_DOCUMENTTAXVALUE = "DocumentTaxValue";
		public const string FIELD_DOCUMENTGROSSVALUE = "DocumentGrossValue";
		public const string FIELD_DOCUMENTGROSSINCSETTDISCVALUE = "DocumentGrossIncSettDiscValue";
		public const string FIELD_SOPOrderReturnID = "SOPOrderReturnID";
		public const string FIELD_CustomerID = "CustomerID";
		public const string FIELD_STATUS = "Status";
		public const string FIELD_DATEREQUESTED = "DateRequested";
		public const string FIELD_DATEPROMISED = "DatePromised";
		public const string FIELD_CUSTOMERORDERNUMBER = "CustomerOrderNo";
		public const string FIELD_CREATEDBY = "CreatedBy";
		public const string FIELD_SOPOrderReturnTypeID = "SOPOrderReturnTypeID";
		public const string FIELD_DOCUMENTTYPE = "DocumentType";


		/// <summary>
		/// Each field is referenced by name from a FieldPropertyName string, so a rename must be
		/// matched there.
		/// </summary>
		protected Field _oDocumentNumber;
		protected Field _oDocumentDate;
		protected Field _oDocumentNetValue;
		protected Field _oDocumentTaxValue;
		protected Field _oDocumentGrossValue;
		protected Field _oDocumentGrossIncSettDiscValue;
		protected Field _oSOPOrderReturnID;
		protected Field _oCustomerID;
		protected Field _oDocumentStatus;
		protected Field _oDocumentDateRequested;
		protected Field _oDocumentDatePromised;
		protected Field _oDocumentCustomerOrderNumber;
		protected Field _oDocumentCreatedBy;
		protected Field _oSOPOrderReturnTypeID;
		protected Field _oDocumentTypeName;
		#endregion

		[MetaDataField(TableName = TABLENAME, ColumnName = FIELD_SOPOrderReturnID, FieldPropertyName = "_oSOPOrderReturnID", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.Int64)]
		public Int64 SOPOrderReturnID
		{
			get { return _oSOPOrderReturnID.GetInt64(); }
		}
		[MetaDataField(TableName = TABLENAME, ColumnName = FIELD_CustomerID, FieldPropertyName = "_oCustomerID", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.Int64)]
		public Int64 CustomerID
		{
			get { return _oCustomerID.GetInt64(); }
		}
        /// <summary>
        /// The property is DocumentTypeID and reads column DocumentTypeID through the field named
        /// _oSOPOrderReturnTypeID.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, ColumnName = "DocumentTypeID", FieldPropertyName = "_oSOPOrderReturnTypeID", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.Int64)]
		public Int64 DocumentTypeID
		{
			get { return _oSOPOrderReturnTypeID.GetInt64(); }
		}
		[MetaDataField(TableName = TABLENAME, ColumnName = FIELD_DOCUMENTNUMBER, FieldPropertyName = "_oDocumentNumber", IsIndexed = true, IsUnique = false, DbType = System.Data.DbType.String)]
		public string DocumentNo
		{
			get { return _oDocumentNumber.GetString(); }
		}
		[MetaDataField(TableName = TABLENAME, ColumnName = FIELD_DOCUMENTDATE, FieldPropertyName = "_oDocumentDate", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
		public DateTime DocumentDate
		{
			// GetDateTime returns a non-nullable DateTime.
			get { return _oDocumentDate.GetDateTime(); }
		}
        /// <summary>
        /// Named DocumentNetValue but mapped to column TotalNetValue; the tax, gross and
        /// gross-including-settlement values below follow the same Total... pattern.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, ColumnName = "TotalNetValue", FieldPropertyName = "_oDocumentNetValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
		public decimal DocumentNetValue
		{
			get { return _oDocumentNetValue.GetDecimal(); }
		}
        [MetaDataField(TableName = TABLENAME, ColumnName = "TotalTaxValue", FieldPropertyName = "_oDocumentTaxValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
		public decimal DocumentTaxValue
		{
			get { return _oDocumentTaxValue.GetDecimal(); }
		}
        [MetaDataField(TableName = TABLENAME, ColumnName = "TotalGrossValue", FieldPropertyName = "_oDocumentGrossValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
		public decimal DocumentGrossValue
		{
			get { return _oDocumentGrossValue.GetDecimal(); }
		}
        [MetaDataField(TableName = TABLENAME, ColumnName = "TotalGrossValueIncSett", FieldPropertyName = "_oDocumentGrossIncSettDiscValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
		public decimal DocumentGrossIncSettValue
		{
			get { return _oDocumentGrossIncSettDiscValue.GetDecimal(); }
		}
        /// <summary>
        /// Declared as DbType.Date but exposed as a string built by Field.ToString, so the text
        /// format is whatever that method gives.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, ColumnName = "RequestedDeliveryDate", FieldPropertyName = "_oDocumentDateRequested", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Date)]
		public string RequestedDeliveryDate
		{
			get { return _oDocumentDateRequested.ToString(); }
		}
        /// <summary>
        /// The property is named RequiredDeliveryDate but reads column PromisedDeliveryDate through
        /// _oDocumentDatePromised.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, ColumnName = "PromisedDeliveryDate", FieldPropertyName = "_oDocumentDatePromised", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Date)]
		public string RequiredDeliveryDate
		{
			get { return _oDocumentDatePromised.ToString(); }
		}
        /// <summary>
        /// Reads column CustomerDocumentNo through Field.ToString rather than GetString, as
        /// CreatedBy does below.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, ColumnName = "CustomerDocumentNo", FieldPropertyName = "_oDocumentCustomerOrderNumber", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
		public string CustomerDocumentNumber
		{
			get { return _oDocumentCustomerOrderNumber.ToString(); }
		}
        [MetaDataField(TableName = TABLENAME, ColumnName = "DocumentCreatedBy", FieldPropertyName = "_oDocumentCreatedBy", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
		public string CreatedBy
		{
			get { return _oDocumentCreatedBy.ToString(); }
		}
		/// <summary>
		/// Declared against the Name column of the DocumentStatus table rather than the order
		/// table.
		/// </summary>
		[MetaDataField(TableName = "DocumentStatus", ColumnName = "Name", FieldPropertyName = "_oDocumentStatus", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
		public string DocumentStatus
		{
			get { return _oDocumentStatus.GetString(); }
		}
		/// <summary>
		/// Declared against SOPOrderReturnTypeName in the SOPOrderReturnType table.
		/// </summary>
		[MetaDataField(TableName = "SOPOrderReturnType", ColumnName = "SOPOrderReturnTypeName", FieldPropertyName = "_oDocumentTypeName", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
		public string DocumentType

		{
			get { return _oDocumentTypeName.GetString(); }
		}
    }
}
