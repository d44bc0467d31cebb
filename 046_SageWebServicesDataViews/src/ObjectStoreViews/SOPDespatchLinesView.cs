/*
 * Maps sales despatch lines onto a read-only object-store view. The PersistentObject attribute
 * ties it to SOPDespatchReceiptLine. Each MetaDataField attribute names the table and column
 * behind a property, and gives the protected Field that the getter reads as text in
 * FieldPropertyName. Warehouse comes from Warehouse.Name, and the item code and description come
 * from SOPOrderReturnLine. SOPDespatchLinesDataView supplies joins for both, and its field list
 * uses the property names defined here.
 */
using System;
using Sage.Common.DataAccess;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    [PersistentObject(TableName = "SOPDespatchReceiptLine")]
    public class SOPDespatchLinesView : View
    {
        /// <summary>
        /// Property names, not column names: FIELD_STOCKITEMDESCRIPTION is StockItemDescription,
        /// although the column is ItemDescription.
        /// </summary>
        public const string FIELD_SOPDESPATCHRECEIPTLINEID = "SOPDespatchReceiptLineID";
        public const string FIELD_SOPORDERRETURNLINEID = "SOPOrderReturnLineID";
        public const string FIELD_STOCKITEMCODE = "StockItemCode";
        public const string FIELD_STOCKITEMDESCRIPTION = "StockItemDescription";
        public const string FIELD_DESPATCHRECEIPTDATE = "DespatchReceiptDate";
        public const string FIELD_DESPATCHRECEIPTQUANTITY = "DespatchReceiptQuantity";
        public const string FIELD_WAREHOUSE = "Warehouse";

        /// <summary>
        /// Each field must keep the exact name given in a FieldPropertyName string below, because
        /// the attribute refers to it only by that text.
        /// </summary>
        protected ObjectStore.Field _oSOPDespatchReceiptLineID;
        protected ObjectStore.Field _oSOPOrderReturnLineID;
        protected ObjectStore.Field _oStockItemCode;
        protected ObjectStore.Field _oStockItemDescription;
        protected ObjectStore.Field _oDespatchReceiptDate;
        protected ObjectStore.Field _oDespatchReceiptQuantity;
        protected ObjectStore.Field _oWarehouse;
        /// <summary>
        /// Upper bound, in characters, that StockItemDescription applies to what it returns.
        /// </summary>
        int MAX_DESCRIPTION_LENGTH = 100;
        #region Properties

        /// <summary>
        /// Indexed and unique, so this is the key of each despatch row.
        /// </summary>
        [MetaDataField(
                        TableName = "SOPDespatchReceiptLine", 
                        ColumnName = "SOPDespatchReceiptLineID",
                        FieldPropertyName = "_oSOPDespatchReceiptLineID",
                        IsIndexed = true,
                        IsUnique = true,
                        DbType = System.Data.DbType.Int64)]
        public long SOPDespatchReceiptLineID
        {
            get { return _oSOPDespatchReceiptLineID.GetInt64(); }
        }

        /// <summary>
        /// The sales order line that the despatch belongs to; SOPDespatchLinesDataView filters on
        /// this column.
        /// </summary>
        [MetaDataField(
                        TableName = "SOPDespatchReceiptLine",
                        ColumnName = "SOPOrderReturnLineID",
                        FieldPropertyName = "_oSOPOrderReturnLineID",
                        IsIndexed = false,
                        IsUnique = false,
                        DbType = System.Data.DbType.Int64)]
        public long SOPOrderReturnLineID
        {
            get { return _oSOPOrderReturnLineID.GetInt64(); }
        }

        [MetaDataField(
                       TableName = "SOPDespatchReceiptLine",
                       ColumnName = "DespatchReceiptDate",
                       FieldPropertyName = "_oDespatchReceiptDate",
                       IsIndexed = false,
                       IsUnique = false,
                       DbType = System.Data.DbType.DateTime)]

        public DateTime DespatchReceiptDate
        {
            get { return _oDespatchReceiptDate.GetDateTime(); }
        }

        [MetaDataField(
                       TableName = "SOPDespatchReceiptLine",
                       ColumnName = "DespatchReceiptQuantity",
                       FieldPropertyName = "_oDespatchReceiptQuantity",
                       IsIndexed = false,
                       IsUnique = false,
                       DbType = System.Data.DbType.Decimal)]

        public decimal DespatchReceiptQuantity
        {
            get { return _oDespatchReceiptQuantity.GetDecimal(); }
        }

        /// <summary>
        /// Read from Warehouse.Name, which SOPDespatchLinesDataView reaches through
        /// SOPStandardItemLink and WarehouseItem.
        /// </summary>
        [MetaDataField(
                       TableName = "Warehouse",
                       ColumnName = "Name",
                       FieldPropertyName = "_oWarehouse",
                       IsIndexed = false,
                       IsUnique = false,
                       DbType = System.Data.DbType.String)]
        public String Warehouse
        {
            get { return _oWarehouse.GetString(); }
        }

        /// <summary>
        /// The code comes from the sales order line joined in by SOPDespatchLinesDataView, not from
        /// the despatch line.
        /// </summary>
        [MetaDataField(
                        TableName = "SOPOrderReturnLine", 
                        ColumnName = "ItemCode",
                        FieldPropertyName = "_oStockItemCode", 
                        IsIndexed = false, 
                        IsUnique = false, 
                        DbType = System.Data.DbType.String)]
        public string StockItemCode
        {
            get { return _oStockItemCode.GetString(); }
        }

        /// <summary>
        /// The ANSI column is declared with Precision Int32.MaxValue, so any length may be read;
        /// the getter below does the cutting.
        /// </summary>
        [MetaDataField(
                    TableName = "SOPOrderReturnLine",
                    ColumnName = "ItemDescription",
                    FieldPropertyName = "_oStockItemDescription",
                    IsIndexed = false,
                    IsUnique = false,
                    DbType = System.Data.DbType.AnsiString,
                    Precision = Int32.MaxValue)]
        public string StockItemDescription
        {
            get
            {
                string description = _oStockItemDescription.GetString();
                // Only values longer than 100 characters are cut: a 250-character description
                // returns its first 100, and a 100-character one is returned unchanged.
                if (description.Length > MAX_DESCRIPTION_LENGTH)
                {
                    description = description.Substring(0, MAX_DESCRIPTION_LENGTH);
                }
                return description;
            }
        }
        #endregion

    }

}
