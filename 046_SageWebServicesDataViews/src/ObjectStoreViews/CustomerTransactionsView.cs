/*
 * Maps each row of the SLPostedCustomerTran table to read-only properties, one per protected
 * Field. The MetaDataField attributes tell the object store which table and column fills each
 * Field, and they name that Field as a string. SYSTraderTranType and Source come from joined
 * tables, through left outer joins that CustomerTransactionsDataView sets up in its constructor.
 * HasOutstandingValue is not a stored column: it is an expression computed in the query.
 * CustomerTransactionsDataView lists these property names in its _fields array, and its
 * ApplyFilters turns a Y or N filter on HasOutstandingValue into a test against zero.
 */
using System;
using System.Text;
using System.Data;
using Sage.ObjectStore.Builder;
using Sage.ObjectStore;
using Sage.Common.DataAccess;
using Sage.Common.Data;
using Sage.Common.Expressions;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    /// <summary>
    /// This class is used to provide access to the sl posted customer tran layer for ERP.NET clients
    /// </summary>
    [PersistentObject(TableName = "SLPostedCustomerTran")]
    public class CustomerTransactionsView : Sage.Common.DataAccess.View
    {
        /// <summary>
        /// Constant containing field constants
        /// </summary>
        public const string FIELD_SLPOSTEDCUSTOMERTRAN = "SLPostedCustomerTranID";
        /// <summary>
        /// These constants hold property names, which do not always match the database column.
        /// DiscountPercent reads the DiscountPercentage column, and UniqueReference reads
        /// UniqueReferenceNumber.
        /// </summary>
        public const string FIELD_SLCUSTOMERACCOUNTID = "SLCustomerAccountID";
        public const string FIELD_SYSTRADERTRANTYPE = "SYSTraderTranType";
        public const string FIELD_TRANSACTIONDATE = "TransactionDate";
        public const string FIELD_TRANSACTIONREFERENCE = "TransactionReference";
        public const string FIELD_GOODSVALUEINACCOUNTCURRENCY = "GoodsValueInAccountCurrency";
        public const string FIELD_TAXVALUE = "TaxValue";
        public const string FIELD_DISCOUNT = "DiscountValue";
        public const string FIELD_DISCOUNTPERCENT = "DiscountPercent";
        public const string FIELD_DAYSDISCOUNTVALID = "DaysDiscountValid";
        public const string FIELD_ALLOCATEDVALUE = "AllocatedValue";
        public const string FIELD_DUEDATE = "DueDate";
        public const string FIELD_POSTEDDATE = "PostedDate";
        public const string FIELD_SOURCE = "Source";
        public const string FIELD_UNIQUEREFERENCE = "UniqueReference";
        /// <summary>
        /// This names a computed property, so a filter or sort on it works on the expression result
        /// rather than on a stored column.
        /// </summary>
        public const string FIELD_HASOUTSTANDINGVALUE = "HasOutstandingValue";

        // member variables which are used by the system to contain the database result
        protected Field _oSLPostedCustomerTranID;
        /// <summary>
        /// Each Field is named as a string in its property's FieldPropertyName attribute, so
        /// renaming a field also means changing that attribute text.
        /// </summary>
        protected Field _oSLCustomerAccountID;  // Foreign key to Customer      
        /// <summary>
        /// Holds the Name column of the joined SYSTraderTranType table, not the type ID held on the
        /// transaction row.
        /// </summary>
        protected Field _oSYSTraderTranType;  // NOT NULL
        protected Field _oTransactionDate;
        protected Field _oTransactionReference;
        protected Field _oGoodsValueInAccountCurrency;
        protected Field _oTaxValue;
        protected Field _oDiscountValue;
        protected Field _oDiscountPercent;
        protected Field _oDaysDiscountValid;
        protected Field _oAllocatedValue;
        protected Field _oDueDate;
        protected Field _oPostedDate;  // NOT NULL
        /// <summary>
        /// Holds the Name column of SYSModule, joined where SLPostedCustomerTran.Source equals
        /// SYSModuleID.
        /// </summary>
        protected Field _oSource;  // NOT NULL
        protected Field _oUniqueReference;
        /// <summary>
        /// Filled from the HasOutstandingValue expression, never from a table column; the attribute
        /// marks it as transient.
        /// </summary>
        protected Field _oHasOutstandingValue;

        /// <summary>
        ///	Gets the Id 
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "SLPostedCustomerTranID", FieldPropertyName = "_oSLPostedCustomerTranID", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.Int64)]
        public Int64 SLPostedCustomerTranID
        {
            // The primary key column, which the attribute marks as indexed and unique.
            get { return _oSLPostedCustomerTranID.GetInt64(); }
        }

        /// <summary>
        ///	Gets the customer ID this posted tran is linked to 
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "SLCustomerAccountID", FieldPropertyName = "_oSLCustomerAccountID", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Int64)]
        public Int64 SLCustomerAccountID
        {
            // CustomerTransactionsDataView returns this column name as its ForeignID, and its
            // ApplyFilters rewrites an "intforeignid" filter to this field.
            get { return _oSLCustomerAccountID.GetInt64(); }
        }

        /// <summary>
        ///	Date of transaction
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "TransactionDate", FieldPropertyName = "_oTransactionDate", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
        public DateTime TransactionDate
        {
            get { return _oTransactionDate.GetDateTime(); }
        }
        /// <summary>
        ///	Reference
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "TransactionReference", FieldPropertyName = "_oTransactionReference", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string TransactionReference
        {
            get { return _oTransactionReference.GetString(); }
        }
        /// <summary>
        ///	Goods value in account currency
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "GoodsValueInAccountCurrency", FieldPropertyName = "_oGoodsValueInAccountCurrency", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public decimal GoodsValueInAccountCurrency
        {
            // This is the minuend in the HasOutstandingValue expression.
            get { return _oGoodsValueInAccountCurrency.GetDecimal(); }
        }
        /// <summary>
        ///	Tax value
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "TaxValue", FieldPropertyName = "_oTaxValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public decimal TaxValue
        {
            get { return _oTaxValue.GetDecimal(); }
        }
        /// <summary>
        ///	Discount value
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "DiscountValue", FieldPropertyName = "_oDiscountValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public decimal DiscountValue
        {
            get { return _oDiscountValue.GetDecimal(); }
        }
        /// <summary>
        ///	Discount percent
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "DiscountPercentage", FieldPropertyName = "_oDiscountPercent", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public decimal DiscountPercent
        {
            // Reads the DiscountPercentage column; the property name drops the "age" suffix.
            get { return _oDiscountPercent.GetDecimal(); }
        }
        /// <summary>
        ///	Days discount valid
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "DaysDiscountValid", FieldPropertyName = "_oDaysDiscountValid", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string DaysDiscountValid
        {
            // The column is declared as a string, so this returns text rather than a number of
            // days.
            get { return _oDaysDiscountValid.GetString(); }
        }
        /// <summary>
        ///	Allocated value
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "AllocatedValue", FieldPropertyName = "_oAllocatedValue", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public decimal AllocatedValue
        {
            // This is the subtrahend in the HasOutstandingValue expression.
            get { return _oAllocatedValue.GetDecimal(); }
        }
        /// <summary>
        ///	Due date
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "DueDate", FieldPropertyName = "_oDueDate", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
        public DateTime DueDate
        {
            get { return _oDueDate.GetDateTime(); }
        }
        /// <summary>
        ///	Posted date
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "PostedDate", FieldPropertyName = "_oPostedDate", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
        public DateTime PostedDate
        {
            // The source comments mark this column as not null.
            get { return _oPostedDate.GetDateTime(); }
        }
        /// <summary>
        ///	Unique reference number
        /// </summary>
        [MetaDataField(TableName = "SLPostedCustomerTran", ColumnName = "UniqueReferenceNumber", FieldPropertyName = "_oUniqueReference", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string UniqueReference
        {
            // Reads the UniqueReferenceNumber column under a shorter property name.
            get { return _oUniqueReference.GetString(); }
        }
        /// <summary>
        ///	Calculated (if non-zero) Outstanding value
        /// 	
        /// </summary>
        [MetaDataField(Name = "HasOutstandingValue", FieldPropertyName = "_oHasOutstandingValue", DbType = System.Data.DbType.Decimal, IsExpression = true, IsTransient = true)]
        [FieldExpression(ID = "B", FieldName = "GoodsValueInAccountCurrency")]
        [Expression(ExpressionName = "Debit - Credit", ExpressionID = "A")]
        [BinaryExpression(ID = "A", LeftParameterID = "B", RightParameterID = "C", Operator = BinaryExpressionOperator.Subtract)]
        [FieldExpression(ID = "C", FieldName = "AllocatedValue")]
        public decimal HasOutstandingValue
        {
            // The expression attributes build A = B - C, where B is GoodsValueInAccountCurrency
            // and C is AllocatedValue. For example, goods of 100.00 with 40.00 allocated gives
            // 60.00, and a filter value of Y keeps that row because 60.00 is not zero. A fully
            // allocated row gives 0.00 and is kept only by a filter value of N. Despite the name,
            // this returns the decimal difference, not a flag.
            get { return _oHasOutstandingValue.GetDecimal(); }
        }
        /// <summary>
        ///	Gets the name of the SYSTransTypeTrade object as a string 
        /// </summary>
        /// <value>The name of the SYSTraderTranType as a string.</value>
        [MetaDataField(TableName = "SYSTraderTranType", ColumnName = "Name", FieldPropertyName = "_oSYSTraderTranType", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string SYSTraderTranType
        {
            // Returns the transaction type name taken through a left outer join, so a transaction
            // with no matching SYSTraderTranType row is still returned.
            get { return _oSYSTraderTranType.GetString(); }
        }
        /// <summary>
        /// Returns the name of the module that posted the transaction, read from SYSModule through
        /// a left outer join on the Source column.
        /// </summary>
        [MetaDataField(TableName = "SYSModule", ColumnName = "Name", FieldPropertyName = "_oSource", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string Source
        {
            get { return _oSource.GetString(); }
        }

    }
}
