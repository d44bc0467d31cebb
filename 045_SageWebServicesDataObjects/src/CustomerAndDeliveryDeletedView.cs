namespace Sage.Web.Services.DataObjects
{
    using Sage.Common.Data;
    using Sage.Common.DataAccess;
    using Sage.ObjectStore;
    using Sage.ObjectStore.Builder;
    using Sage.Common.Expressions;
    using Sage.Accounting.SalesLedger;

    /// <summary>
    /// View rooted on SLCustomerAccount. The DeleteLog columns come in through the join defined on
    /// the collection.
    /// </summary>
    [PersistentObject(
        TableName = "SLCustomerAccount")]
    public class CustomerAndDeliveryDeletedView : Sage.Common.DataAccess.View
    {

		#region Field Name Constants

		/// <summary>
		/// Field Name Constants
		/// </summary>
	    public const string FIELD_CUSTOMER = "Customer";
	    /// <summary>
	    /// Names of the aggregate properties below. The _FORFILTER names are the raw OpLock fields
	    /// they aggregate.
	    /// </summary>
	    public const string FIELD_OPLOCK_SLCUSTOMERACCOUNT = "SLCustACOpLockMaxExpression";
	    public const string FIELD_OPLOCK_CustDeliveryDeleted = "CustDelDeletedOpLockMaxExpression";
	    public const string FIELD_OPLOCK_SLCUSTOMERACCOUNT_FORFILTER = "OpLock_SLCustomerAccount";
	    public const string FIELD_OPLOCK_CustDeliveryDeleted_FORFILTER = "OpLock_CustDeliveryDeleted";

		#endregion

        #region Fields

        /// <summary>
        /// Backing store for the ObjectStore Field Facade.
        /// </summary>
        protected Sage.ObjectStore.Field _oSLCustomerAccountID;

        /// <summary>
        /// Backing store for the ObjectStore Field Facade.
        /// </summary>
        protected Sage.ObjectStore.Field _oCustomer;

        /// <summary>
        /// Backing store for the ObjectStore Field Facade.
        /// </summary>
        protected Sage.ObjectStore.Field _OpLock_SLCustomerAccount;

        /// <summary>
        /// Backing store for the ObjectStore Field Facade.
        /// </summary>
        protected Sage.ObjectStore.Field _OpLock_CustDeliveryDeleted;

        /// <summary>
        /// Backing store for the ObjectStore Field Facade.
        /// </summary>
        protected Sage.ObjectStore.Field _oSLCustomerAccount_OpLock_MaxExpression;

        /// <summary>
        /// Backing store for the ObjectStore Field Facade.
        /// </summary>
        protected Sage.ObjectStore.Field _oCustDeliveryDeleted_OpLock_MaxExpression;
        #endregion

        #region Constructors

        /// <summary>
        /// <para>Default Constructor</para>
        /// <para>Sets up the object's structure and field defaults.</para>
        /// </summary>
        public CustomerAndDeliveryDeletedView() { }

        #endregion

        #region Properties

        /// <summary>
        /// <para>Gets the value of the Primary Key field for the server data object that the 
        /// instance represents</para>
        /// </summary>
        public Sage.Common.Data.DbKey SLCustomerAccountID
        {
            get
            {
                return _oSLCustomerAccountID.GetDbKey();
            }
        }

		/// <summary>
		/// Expression A is MAX over field B, so this reads the highest customer-account OpLock in
		/// each grouped row rather than a single row's value.
		/// </summary>
		[FieldExpression(ID = "B", FieldName = FIELD_OPLOCK_SLCUSTOMERACCOUNT_FORFILTER)]
		[AggregateExpression(ID = "A", ParameterID = "B", AggregateFunction = AggregateFunction.Max)]
		[Expression(ExpressionID = "A", ExpressionName = "MAX CustAC OpLock")]
        public virtual byte[] SLCustACOpLockMaxExpression
        {
            get
            {
                return _oSLCustomerAccount_OpLock_MaxExpression.GetBinary();
            }
        }

        public byte[] OpLock_SLCustomerAccount
        {
            get
            {
                return _OpLock_SLCustomerAccount.GetBinary();
            }
        }
		
        /// <summary>
        /// Same MAX pattern over the delete-side OpLock. Attribute order does not matter, because
        /// the IDs link the attributes.
        /// </summary>
        [Expression(ExpressionID = "A", ExpressionName = "MAX CustCont OpLock")]
		[FieldExpression(ID = "B", FieldName = FIELD_OPLOCK_CustDeliveryDeleted_FORFILTER)]
		[AggregateExpression(ID = "A", ParameterID = "B", AggregateFunction = AggregateFunction.Max)]
        public virtual byte[] CustDelDeletedOpLockMaxExpression
        {
            get
            {
                return _oCustDeliveryDeleted_OpLock_MaxExpression.GetBinary();
            }
        }		

        public byte[] OpLock_CustDeliveryDeleted
        {
            get
            {
                return _OpLock_CustDeliveryDeleted.GetBinary();
            }
        }

        /// <summary>
        /// Fetch any single associated foreign object into the join instance.
        /// </summary>
        /// <seealso cref="Customer"/>
        /// <seealso cref="SLCustomerAccountID"/>
        /// <seealso cref="CustomerFactory.Factory.Fetch"/>
        public Sage.Accounting.SalesLedger.Customer Customer
        {
            get
            {
                // The customer is fetched only on first read and cached in the field, so later
                // reads return the cached object.
                if (_oCustomer.Value == null)
                    _oCustomer.ValueRaw = Sage.Accounting.SalesLedger.CustomerFactory.Factory.Fetch(SLCustomerAccountID);
                return (Sage.Accounting.SalesLedger.Customer)_oCustomer.Value;
            }
        }

        #endregion
    }
}
