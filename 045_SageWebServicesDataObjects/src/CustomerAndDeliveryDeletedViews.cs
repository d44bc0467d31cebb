namespace Sage.Web.Services.DataObjects
{
    using System;
    using Sage.Common.Data;
    using Sage.Common.DataAccess;
    using Sage.ObjectStore;
    using Sage.ObjectStore.Builder;
    using Sage.Accounting.SalesLedger;

    /// <summary>
    /// Collection of CustomerAndDeliveryDeletedView rows. The query owner and the join are both set
    /// up lazily on first access.
    /// </summary>
    public class CustomerAndDeliveryDeletedViews : ViewCollection
    {
        public CustomerAndDeliveryDeletedViews() { }

        /// <summary>
        /// Gets a View of the Collection by Index. Read Only Operation.
        /// </summary>
        public virtual CustomerAndDeliveryDeletedView this[int index]
        {
            get { return (CustomerAndDeliveryDeletedView)base[index]; }
        }
        
        /// <summary>
        /// Gets the first View of the Collection. Read Only Operation.
        /// </summary>
        public virtual CustomerAndDeliveryDeletedView First
        {
            get { return (CustomerAndDeliveryDeletedView)base.First; }
        }

        public override PersistentObject Owner
        {
            get
            {
                // The owner view is created only once, so later reads return the same instance
                // held by the query.
                if (Query.Owner == null)
                {
                    Query.Owner = new CustomerAndDeliveryDeletedView();
                }
                return Query.Owner;
            }
        }

        //The Customer / Delivery Address deleted view is designed to join the SLCustomertAccount to the Delete Log record on the SLCustomerAccountID
        public override Joins Joins
        {
            get
            {
                Joins joins = base.Joins;
                // The join is added only while the list is empty, so reading Joins more than once
                // never adds a second copy of it.
                if (joins.Count == 0)
                {
                    // Matches SLCustomerAccount.SLCustomerAccountID to DeleteLog.ParentKey.
                    Join join = new Join("SLCustomerAccount", "DeleteLog", "SLCustomerAccountID", "ParentKey");
                    joins.Add(join);
                }
                return joins;
            }
        }
    }
}
