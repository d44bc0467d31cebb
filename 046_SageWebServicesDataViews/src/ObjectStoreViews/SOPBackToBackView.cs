/*
 * Describes a read-only row for the object store whose root table is POPOrderReturnLine. Its
 * properties draw on five tables: SOPOrderReturn, POPOrderReturn, POPOrderReturnLine,
 * PLSupplierAccount and RequestedDeliveryDate. Each public property is bound by a MetaDataField
 * attribute to a table, a column and one protected Field, and its getter only converts that
 * Field's stored value to the CLR type. The FIELD_ constants repeat the property names, not the
 * column names.
 */
using Sage.Common.DataAccess;										// For 'View'.
using Sage.ObjectStore;												// For 'Field'.
using Sage.ObjectStore.Builder;										// For 'MetaDataFieldAttribute',
																	// 'PersistentObjectAttribute'.
using System;														// For 'DateTime'.
using System.Data;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    /// <summary>
    /// TableName here is the root table of the view; the other four tables named in the property
    /// attributes are read alongside it.
    /// </summary>
    [PersistentObject(
        TableName = "POPOrderReturnLine"
    )]
    public class SOPBackToBackView : View
    {
        /// <summary>
        /// Each value equals the matching property name rather than the database column; for
        /// example, FIELD_SOPDOCUMENTNO is SOPDocumentNo while the column is DocumentNo, so
        /// renaming a property means changing its constant to keep them equal.
        /// </summary>
        public const string FIELD_SOPORDERRETURNID = "SOPOrderReturnID";
        public const string FIELD_SOPDOCUMENTNO = "SOPDocumentNo";
        public const string FIELD_SOPDOCUMENTDATE = "SOPDocumentDate";
        public const string FIELD_POPDOCUMENTNO = "POPDocumentNo";
        public const string FIELD_STOCKITEMCODE = "StockItemCode";
        public const string FIELD_LINEQUANTITY = "LineQuantity";
        public const string FIELD_SUPPLIERACCOUNTNAME = "SupplierAccountName";
        public const string FIELD_REQUESTEDDELQTY = "RequestedDelQty";
        public const string FIELD_REQUESTEDDELDATE = "RequestedDelDate";

		/// <summary>
		/// Each Field is referred to only through the FieldPropertyName string in one attribute
		/// below, so a rename here has to be repeated in that string.
		/// </summary>
		protected Field _oSOPOrderReturnID;

        protected Field _oSOPDocumentNo;

        protected Field _oSOPDocumentDate;

        protected Field _oPOPDocumentNo;

        protected Field _oStockItemCode;

        protected Field _oLineQuantity;

        protected Field _oSupplierAccountName;

        protected Field _oRequestedDelQty;

        protected Field _oRequestedDelDate;

		/// <summary>
		/// The only property flagged indexed and unique, and it comes from the SOPOrderReturn
		/// header rather than the POPOrderReturnLine root table.
		/// </summary>
		[MetaDataField(TableName = "SOPOrderReturn", ColumnName = "SOPOrderReturnID", FieldPropertyName = "_oSOPOrderReturnID",
            IsIndexed = true, IsUnique = true, DbType = DbType.Int64)]
		public long SOPOrderReturnID
		{
			get
			{
                return _oSOPOrderReturnID.GetInt64();
			}
		}

        /// <summary>
        /// SOPDocumentNo and POPDocumentNo both read a column called DocumentNo; the TableName,
        /// SOPOrderReturn here and POPOrderReturn further down, is what tells them apart.
        /// </summary>
        [MetaDataField(TableName = "SOPOrderReturn", ColumnName = "DocumentNo", FieldPropertyName = "_oSOPDocumentNo",
            IsIndexed = false, IsUnique = false, DbType = DbType.String)]
        public string SOPDocumentNo
        {
            get
            {
                return _oSOPDocumentNo.GetString();
            }
        }

        [MetaDataField(TableName = "SOPOrderReturn", ColumnName = "DocumentDate", FieldPropertyName = "_oSOPDocumentDate",
            IsIndexed = false, IsUnique = false, DbType = DbType.DateTime)]
        public DateTime SOPDocumentDate
        {
            get
            {
                return _oSOPDocumentDate.GetDateTime();
            }
        }

        [MetaDataField(TableName = "POPOrderReturn", ColumnName = "DocumentNo", FieldPropertyName = "_oPOPDocumentNo",
            IsIndexed = false, IsUnique = false, DbType = DbType.String)]
        public string POPDocumentNo
        {
            get
            {
                return _oPOPDocumentNo.GetString();
            }
        }

        [MetaDataField(TableName = "POPOrderReturnLine", ColumnName = "ItemCode", FieldPropertyName = "_oStockItemCode",
            IsIndexed = false, IsUnique = false, DbType = DbType.String)]
        public string StockItemCode
        {
            get
            {
                return _oStockItemCode.GetString();
            }
        }

        [MetaDataField(TableName = "POPOrderReturnLine", ColumnName = "LineQuantity", FieldPropertyName = "_oLineQuantity",
            IsIndexed = false, IsUnique = false, DbType = DbType.Decimal)]
        public decimal LineQuantity
        {
            get
            {
                return _oLineQuantity.GetDecimal();
            }
        }

        [MetaDataField(TableName = "PLSupplierAccount", ColumnName = "SupplierAccountName", FieldPropertyName = "_oSupplierAccountName",
            IsIndexed = false, IsUnique = false, DbType = DbType.String)]
        public string SupplierAccountName
        {
            get
            {
                return _oSupplierAccountName.GetString();
            }
        }

        /// <summary>
        /// Quantity and DeliveryDate come from RequestedDeliveryDate and are exposed as
        /// RequestedDelQty and RequestedDelDate, kept separate from LineQuantity of
        /// POPOrderReturnLine.
        /// </summary>
        [MetaDataField(TableName = "RequestedDeliveryDate", ColumnName = "Quantity", FieldPropertyName = "_oRequestedDelQty",
            IsIndexed = false, IsUnique = false, DbType = DbType.Decimal)]
        public decimal RequestedDelQty
        {
            get
            {
                return _oRequestedDelQty.GetDecimal();
            }
        }

        [MetaDataField(TableName = "RequestedDeliveryDate", ColumnName = "DeliveryDate", FieldPropertyName = "_oRequestedDelDate",
            IsIndexed = false, IsUnique = false, DbType = DbType.DateTime)]
        public DateTime RequestedDelDate
        {
            get
            {
                return _oRequestedDelDate.GetDateTime();
            }
        }

    }   
}
