/*
 * Exposes a read-only view over the SLCustomerAccount table that carries a customer account key,
 * the raw OpLock values of the customer account and of its delivery address, and the maximum of
 * each OpLock computed through aggregate expression attributes. Each property getter reads its
 * value from a protected Field member. The Customer getter fetches the Customer entity from
 * CustomerFactory by SLCustomerAccountID the first time it is read, and stores it in a Field so
 * that later reads reuse it.
 */
using Sage.Accounting.SalesLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Common.Expressions;

namespace Sage.Web.Services.DataObjects
{

    [PersistentObject(TableName = "SLCustomerAccount")]//Must provide this table name to support DB first usage.
    public class CustomerAndDeliveryAddressView : View
    {
        #region Fields
        public const string FIELD_CUSTOMER = "Customer";
        /// <summary>
        /// These values match the two MAX aggregate property names below, so code can refer to
        /// those computed results by name.
        /// </summary>
        public const string FIELD_OPLOCK_SLCUSTOMERACCOUNT = "SLCustACOpLockMaxExpression";
        public const string FIELD_OPLOCK_CustDeliveryAddress = "CustDelOpLockMaxExpression";
        /// <summary>
        /// These values match the raw OpLock property names. The FieldExpression attributes use
        /// them as the fields that MAX aggregates over.
        /// </summary>
        public const string FIELD_OPLOCK_SLCUSTOMERACCOUNT_FORFILTER = "OpLock_SLCustomerAccount";
        public const string FIELD_OPLOCK_CustDeliveryAddress_FORFILTER = "OpLock_CustDeliveryAddress";
        /// <summary>
        /// Backing Field for the account identity. SLCustomerAccountID converts its value with
        /// GetDbKey.
        /// </summary>
        protected Field _oSLCustomerAccountID;
        /// <summary>
        /// Holds the fetched Customer. It stays null until the Customer getter first runs.
        /// </summary>
        protected Field _oCustomer;
        protected Field _OpLock_SLCustomerAccount;
        protected Field _OpLock_CustDeliveryAddress;
        protected Field _oSLCustomerAccount_OpLock_MaxExpression;
        protected Field _oCustDeliveryAddress_OpLock_MaxExpression;
        #endregion


        #region Constructor
        public CustomerAndDeliveryAddressView()
            : base()
        {

        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the identity of the SLCustomerAccount entity as a Dbkey
        /// </summary>
        public DbKey SLCustomerAccountID
        {
            get
            {
                return _oSLCustomerAccountID.GetDbKey();
            }
        }
        /// <summary>
        /// The attributes link by ID: field expression B names the OpLock_SLCustomerAccount field,
        /// aggregate A applies Max to B, and expression A labels the result. The getter therefore
        /// returns the highest OpLock bytes the query yields.
        /// </summary>
        [FieldExpression(ID = "B", FieldName = FIELD_OPLOCK_SLCUSTOMERACCOUNT_FORFILTER)]
        [Expression(ExpressionName = "MAX CustAC OpLock", ExpressionID = "A")]
        [AggregateExpression(ID = "A", ParameterID = "B", AggregateFunction = AggregateFunction.Max)]
        public virtual byte[] SLCustACOpLockMaxExpression
        {
            get
            {
                return _oSLCustomerAccount_OpLock_MaxExpression.GetBinary();
            }
        }
        /// <summary>
        /// Supplies the raw value that the B field expressions above refer to.
        /// </summary>
        public byte[] OpLock_SLCustomerAccount//This property has to be public otherwise Oplock won't be added to the SELECT statement.
        {
            get
            {
                return _OpLock_SLCustomerAccount.GetBinary();
            }
        }
        /// <summary>
        /// Same Max construction as SLCustACOpLockMaxExpression, here over
        /// OpLock_CustDeliveryAddress. The IDs, not the attribute order, tie the three attributes
        /// together.
        /// </summary>
        [AggregateExpression(ID = "A", ParameterID = "B", AggregateFunction = AggregateFunction.Max)]
        [FieldExpression(ID = "B", FieldName = FIELD_OPLOCK_CustDeliveryAddress_FORFILTER)]
        [Expression(ExpressionName = "MAX CustCont OpLock", ExpressionID = "A")]
        public virtual byte[] CustDelOpLockMaxExpression
        {
            get
            {
                return _oCustDeliveryAddress_OpLock_MaxExpression.GetBinary();
            }
        }
        public byte[] OpLock_CustDeliveryAddress//This property has to be public otherwise Oplock won't be added to the SELECT statement.
        {
            get
            {
                return _OpLock_CustDeliveryAddress.GetBinary();
            }
        }
        /// <summary>
        /// Gets the Customer object for this domain object
        /// </summary>
        public Customer Customer
        {
            get
            {
                // Lazy load: the factory is only called while no Customer is held. The fetched
                // object is stored through ValueRaw and read back through Value, so later reads
                // skip the fetch.
                if (_oCustomer.Value == null)
                {
                    _oCustomer.ValueRaw = CustomerFactory.Factory.Fetch(SLCustomerAccountID);
                }
                return (Customer)_oCustomer.Value;
            }
        }


        #endregion

    }
}
