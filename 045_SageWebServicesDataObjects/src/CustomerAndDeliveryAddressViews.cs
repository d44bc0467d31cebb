using Sage.ObjectStore;
using Sage.Common.DataAccess;

namespace Sage.Web.Services.DataObjects
{
  public class CustomerAndDeliveryAddressViews : ViewCollection
  {
    # region Constructor

    public CustomerAndDeliveryAddressViews()
    {
    }

    #endregion

    #region Overrides

    /// <summary>
    /// Casts throw InvalidCastException if an item is not a CustomerAndDeliveryAddressView.
    /// </summary>
    public virtual new CustomerAndDeliveryAddressView this[int index]
    {
      get
      {
        return (CustomerAndDeliveryAddressView)base[index];
      }
    }

    public virtual new CustomerAndDeliveryAddressView First
    {
      get
      {
        return (CustomerAndDeliveryAddressView)base.First;
      }
    }
    /// <summary>
    /// Overrides the Owner based on the logical business model.
    /// </summary>
    public override PersistentObject Owner
    {
      get
      {
        // The owner is created lazily and cached on the query, so every call returns the same
        // instance.
        if (this.Query.Owner == null)

          this.Query.Owner = new CustomerAndDeliveryAddressView();

        return this.Query.Owner;
      }
    }
    /// <summary>
    /// Overrides the Joins based on the link between the logical model and the underlying database.
    /// </summary>
    public override Joins Joins
    {
      get
      {
        Joins joins = base.Joins;

        // The join is added only once; later calls reuse the cached join list.
        if (joins.Count == 0)
        {
          Join j;

          // Joins the customer account to its delivery addresses, matching SLCustomerAccountID to
          // CustomerID.
          j = new Join("SLCustomerAccount", "CustDeliveryAddress", "SLCustomerAccountID", "CustomerID");
          joins.Add(j);
        }

        return joins;
      }
    }
    #endregion
  }
}
