/*
 * Maps customer account rows from the SLCustomerAccount table for the object store. Each public
 * property reads from the protected Field named in its MetaDataField attribute, using a typed
 * getter. Name and Symbol are declared against the SYSCurrency table rather than the account
 * table. The FIELD_ constants give the property names.
 */
using System;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Common.Data;
using Sage.Web.Services.DataViews;
using System.ComponentModel;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    [PersistentObject(TableName = TABLENAME)]
    public class CustomerView : Sage.Common.DataAccess.View
    {
        #region Private Fields
        protected const string TABLENAME = "SLCustomerAccount";
        public const string FIELD_CUSTOMERACCOUNTNUMBER = "CustomerAccountNumber";
        /// <summary>
        /// The property with this name is mapped to the SYSCurrencyID column (see its ColumnName),
        /// not a column of this name.
        /// </summary>
        public const string FIELD_SYSCURRENCYDBKEY = "SYSCurrencyDbKey";
        public const string FIELD_NAME = "Name";
        public const string FIELD_SYMBOL = "Symbol";

        /// <summary>
        /// The attributes name these fields by string in FieldPropertyName, so renaming a field
        /// means changing that string too.
        /// </summary>
        protected Field _oCustomerAccountNumber;
        protected Field _oSYSCurrencyDbKey;
        protected Field _oSysCurrencyName;
        protected Field _oSysCurrencySymbol;

        #endregion

        /// <summary>
        /// Declared indexed and unique on the account table.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, FieldPropertyName = "_oCustomerAccountNumber", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.String)]
        public String CustomerAccountNumber
        {
            get { return _oCustomerAccountNumber.GetString(); }
        }

        /// <summary>
        /// Stored as Int64 in SYSCurrencyID but exposed through GetDbKey as a DbKey.
        /// </summary>
        [MetaDataField(TableName = TABLENAME, FieldPropertyName = "_oSYSCurrencyDbKey", DbType = System.Data.DbType.Int64, ColumnName = "SYSCurrencyID")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DbKey SYSCurrencyDbKey
        {
            get { return _oSYSCurrencyDbKey.GetDbKey(); }
        }

        /// <summary>
        /// Read from the SYSCurrency table, not SLCustomerAccount.
        /// </summary>
        [MetaDataField(TableName = "SYSCurrency", FieldPropertyName = "_oSysCurrencyName", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string Name
        {
            get { return _oSysCurrencyName.GetString(); }
        }

        [MetaDataField(TableName = "SYSCurrency", FieldPropertyName = "_oSysCurrencySymbol", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string Symbol
        {
            get { return _oSysCurrencySymbol.GetString(); }
        }
    }
}
