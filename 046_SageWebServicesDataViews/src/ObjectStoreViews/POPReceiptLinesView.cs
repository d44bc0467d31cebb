/*
 * Maps purchase receipt and return lines onto a read-only object-store view. The PersistentObject
 * attribute ties the class to the POPReceiptReturnLine table. Each MetaDataField attribute names a
 * table, a column and, through FieldPropertyName, the protected Field that the property reads.
 * Most columns come from POPReceiptReturnLine, but Warehouse reads Warehouse.Name, and the item
 * code and description read POPOrderReturnLine, so the query that fills the view needs those
 * tables joined in. Every property has only a getter, which converts its Field with the matching
 * Get method.
 */
using System;
using Sage.Common.DataAccess;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    [PersistentObject(TableName = "POPReceiptReturnLine")]
    public class POPReceiptLinesView : View
    {
        /// <summary>
        /// These constants hold property names, not column names: for example, FIELD_STOCKITEMCODE
        /// is StockItemCode, while the column it maps to is ItemCode.
        /// </summary>
        public const string FIELD_POPRECEIPTRETUENLINEID = "POPReceiptReturnLineID";
        public const string FIELD_POPORDERRETURNLINEID = "POPOrderReturnLineID";
        public const string FIELD_STOCKITEMCODE = "StockItemCode";
        public const string FIELD_STOCKITEMDESCRIPTION = "StockItemDescription";
        public const string FIELD_RECEIPTRETURNDATE = "ReceiptReturnDate";
        public const string FIELD_RECEIPTRETURNQUANTITY = "ReceiptReturnQuantity";
        public const string FIELD_WAREHOUSE = "Warehouse";

        /// <summary>
        /// Each of these fields is referred to by name, as text, in a FieldPropertyName below;
        /// renaming one without changing that string breaks the link.
        /// </summary>
        protected ObjectStore.Field _oPOPReceiptReturnLineID;
        protected ObjectStore.Field _oPOPOrderReturnLineID;
        protected ObjectStore.Field _oStockItemCode;
        protected ObjectStore.Field _oStockItemDescription;
        protected ObjectStore.Field _oReceiptReturnDate;
        protected ObjectStore.Field _oReceiptReturnQuantity;
        protected ObjectStore.Field _oWarehouse;
        /// <summary>
        /// Character limit for StockItemDescription, held as an instance field rather than a
        /// constant.
        /// </summary>
        int MAX_DESCRIPTION_LENGTH = 100;
        #region Properties

        /// <summary>
        /// The only property marked indexed and unique, so it serves as the row key.
        /// </summary>
        [MetaDataField(
                        TableName = "POPReceiptReturnLine", 
                        ColumnName = "POPReceiptReturnLineID",
                        FieldPropertyName = "_oPOPReceiptReturnLineID",
                        IsIndexed = true,
                        IsUnique = true,
                        DbType = System.Data.DbType.Int64)]
        public long POPReceiptReturnLineID
        {
            get { return _oPOPReceiptReturnLineID.GetInt64(); }
        }

        /// <summary>
        /// Links the receipt line to its purchase order line; it is not marked indexed or unique.
        /// </summary>
        [MetaDataField(
                        TableName = "POPReceiptReturnLine",
                        ColumnName = "POPOrderReturnLineID",
                        FieldPropertyName = "_oPOPOrderReturnLineID",
                        IsIndexed = false,
                        IsUnique = false,
                        DbType = System.Data.DbType.Int64)]
        public long POPOrderReturnLineID
        {
            get { return _oPOPOrderReturnLineID.GetInt64(); }
        }

        [MetaDataField(
                       TableName = "POPReceiptReturnLine",
                       ColumnName = "ReceiptReturnDate",
                       FieldPropertyName = "_oReceiptReturnDate",
                       IsIndexed = false,
                       IsUnique = false,
                       DbType = System.Data.DbType.DateTime)]

        public DateTime ReceiptReturnDate
        {
            get { return _oReceiptReturnDate.GetDateTime(); }
        }

        [MetaDataField(
                       TableName = "POPReceiptReturnLine",
                       ColumnName = "ReceiptReturnQuantity",
                       FieldPropertyName = "_oReceiptReturnQuantity",
                       IsIndexed = false,
                       IsUnique = false,
                       DbType = System.Data.DbType.Decimal)]

        public decimal ReceiptReturnQuantity
        {
            get { return _oReceiptReturnQuantity.GetDecimal(); }
        }

       /// <summary>
       /// This column lives on the Warehouse table, not POPReceiptReturnLine, so it relies on a
       /// join that brings that table in.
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
        /// The item code is read from the purchase order line, not from the receipt line.
        /// </summary>
        [MetaDataField(
                        TableName = "POPOrderReturnLine", 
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
        /// Declared as an ANSI string with Precision Int32.MaxValue, so the column length sets no
        /// limit; the getter shortens the value instead.
        /// </summary>
        [MetaDataField(
                    TableName = "POPOrderReturnLine",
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
                // A longer value keeps its first 100 characters: a 130-character description
                // returns characters 0 to 99, and one of exactly 100 comes back unchanged.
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
