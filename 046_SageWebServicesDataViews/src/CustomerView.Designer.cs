using System;
using System.Data;
using System.Text;
using CommonExpressions = Sage.Common.Expressions;
using ObjectStore = Sage.ObjectStore;
using Builder = Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews
{
    #region CustomerView
    [Builder.PersistentObject(TableName = "SLCustomerAccount")]
    public class CustomerView : Sage.Common.DataAccess.View
    {
        #region Constants

        public const string FIELD_SLCUSTOMERACCOUNTID = "SLCustomerAccountID";
        public const string FIELD_CUSTOMERACCOUNTNUMBER = "CustomerAccountNumber";
        public const string FIELD_CUSTOMERACCOUNTNAME = "CustomerAccountName";
        public const string FIELD_CUSTOMERACCOUNTSHORTNAME = "CustomerAccountShortName";
        public const string FIELD_ACCOUNTBALANCE = "AccountBalance";
        public const string FIELD_CREDITLIMIT = "CreditLimit";
        public const string FIELD_AVAILABLECREDIT = "AvailableCredit";
        public const string FIELD_DEFAULTNOMINALACCOUNTNUMBER = "DefaultNominalAccountNumber";
        public const string FIELD_DEFAULTNOMINALCOSTCENTRE = "DefaultNominalCostCentre";
        public const string FIELD_DEFAULTNOMINALDEPARTMENT = "DefaultNominalDepartment";
        public const string FIELD_ACCOUNTISONHOLD = "AccountIsOnHold";
        public const string FIELD_ACCOUNTOPENED = "AccountOpened";
        public const string FIELD_DATEOFLASTTRANSACTION = "DateOfLastTransaction";
        public const string FIELD_VALUEOFCURRENTORDERSINSOP = "ValueOfCurrentOrdersInSOP";
        #endregion

        #region Private Fields

        protected ObjectStore.Field _oSLCustomerAccountID;
        protected ObjectStore.Field _oCustomerAccountNumber;
        protected ObjectStore.Field _oCustomerAccountName;
        protected ObjectStore.Field _oCustomerAccountShortName;
        protected ObjectStore.Field _oAccountBalance;
        protected ObjectStore.Field _oCreditLimit;
        protected ObjectStore.Field _oAvailableCredit;
        protected ObjectStore.Field _oDefaultNominalAccountNumber;
        protected ObjectStore.Field _oDefaultNominalCostCentre;
        protected ObjectStore.Field _oDefaultNominalDepartment;
        protected ObjectStore.Field _oAccountIsOnHold;
        protected ObjectStore.Field _oAccountOpened;
        protected ObjectStore.Field _oDateOfLastTransaction;
        protected ObjectStore.Field _oValueOfCurrentOrdersInSOP;
        #endregion
        
        protected override void AfterRead(bool success)
        {
            _oAvailableCredit.ValueRaw = Convert.ToDouble(_oCreditLimit.ValueRaw) - Convert.ToDouble(_oAccountBalance.ValueRaw);

            base.AfterRead(success);            
        }

        #region Public Properties

        /// <summary type="string" read="true" write="false">
        /// ,CustomerAccountNumber,System.String
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCustomerAccountNumber", IsIndexed = true, IsUnique = false, DbType = System.Data.DbType.String)]
        public string CustomerAccountNumber
        {
            get
            {
                return _oCustomerAccountNumber.GetString();
            }
            // Fields should not be directly set.
        }

        /// <summary type="long" read="true" write="false">
        /// ,SLCustomerAccountID,System.Int64
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oSLCustomerAccountID", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.Int64)]
        public long SLCustomerAccountID
        {
            get
            {
                return _oSLCustomerAccountID.GetInt64();
            }
            // Fields should not be directly set.
        }

        /// <summary type="string" read="true" write="false">
        /// ,CustomerAccountName,System.String
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCustomerAccountName", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string CustomerAccountName
        {
            get
            {
                return _oCustomerAccountName.GetString();
            }
            // Fields should not be directly set.
        }

        /// <summary type="string" read="true" write="false">
        /// ,CustomerAccountShortName,System.String
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCustomerAccountShortName", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string CustomerAccountShortName
        {
            get
            {
                return _oCustomerAccountShortName.GetString();
            }
            // Fields should not be directly set.
        }

        /// <summary type="double" read="true" write="false">
        /// ,AccountBalance,System.Double
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oAccountBalance", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public double AccountBalance
        {
            get
            {
                return _oAccountBalance.GetDouble();
            }
            // Fields should not be directly set.
        }

        /// <summary type="double" read="true" write="false">
        /// ,CreditLimit,System.Double
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCreditLimit", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public double CreditLimit
        {
            get
            {
                return _oCreditLimit.GetDouble();
            }
            // Fields should not be directly set.
        }

        /// <summary type="double" read="true" write="false">
        /// ,AvailableCredit,System.Double
        /// </summary>
        [Builder.MetaDataField(FieldPropertyName = "_oAvailableCredit", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal, IsTransient=true)]
        public double AvailableCredit
        {
            get
            {
                return _oAvailableCredit.GetDouble();
            }
            // Fields should not be directly set.
        }

        /// <summary type="string" read="true" write="false">
        /// ,DefaultNominalAccountNumber,System.String
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oDefaultNominalAccountNumber", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string DefaultNominalAccountNumber
        {
            get
            {
                return _oDefaultNominalAccountNumber.GetString();
            }
            // Fields should not be directly set.
        }

        /// <summary type="string" read="true" write="false">
        /// ,DefaultNominalCostCentre,System.String
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oDefaultNominalCostCentre", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string DefaultNominalCostCentre
        {
            get
            {
                return _oDefaultNominalCostCentre.GetString();
            }
            // Fields should not be directly set.
        }

        /// <summary type="string" read="true" write="false">
        /// ,DefaultNominalDepartment,System.String
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oDefaultNominalDepartment", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.String)]
        public string DefaultNominalDepartment
        {
            get
            {
                return _oDefaultNominalDepartment.GetString();
            }
            // Fields should not be directly set.
        }

        /// <summary type="bool" read="true" write="false">
        /// ,AccountIsOnHold,System.Boolean
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oAccountIsOnHold", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Boolean)]
        public bool AccountIsOnHold
        {
            get
            {
                return _oAccountIsOnHold.GetBoolean();
            }
            // Fields should not be directly set.
        }

        /// <summary type="DateTime" read="true" write="false">
        /// ,AccountOpened,System.DateTime
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oAccountOpened", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
        public DateTime AccountOpened
        {
            get
            {
                return _oAccountOpened.GetDateTime();
            }
            // Fields should not be directly set.
        }
        
        /// <summary type="DateTime" read="true" write="false">
        /// ,DateOfLastTransaction,System.DateTime
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oDateOfLastTransaction", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
        public DateTime DateOfLastTransaction
        {
            get
            {
                return _oDateOfLastTransaction.GetDateTime();
            }
            // Fields should not be directly set.
        }

        /// <summary type="double" read="true" write="false">
        /// ,ValueOfCurrentOrdersInSOP,System.Double
        /// </summary>
        [Builder.MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oValueOfCurrentOrdersInSOP", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Decimal)]
        public double ValueOfCurrentOrdersInSOP
        {
            get
            {
                return _oValueOfCurrentOrdersInSOP.GetDouble();
            }
            // Fields should not be directly set.
        }

        #endregion
    }
    #endregion
}
