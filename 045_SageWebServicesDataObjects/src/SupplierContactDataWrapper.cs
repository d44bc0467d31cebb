/*
 * Person subclass for supplier contacts; it overrides only DeleteLogEntityName, returning the
 * supplier-contact delete-log message constant.
 */
using Sage.Accounting.Integration.CRM;

namespace Sage.Web.Services.DataObjects
{
    public class SupplierContactDataWrapper : Person
    {
        #region Properties

        /// <summary>
        /// Gets DeleteLogEntityName.
        /// </summary>
        /// <value>The DeleteLogEntityName.</value>
        protected override string DeleteLogEntityName
        {
            get
            {
                return DeleteLog.DELMSG_SUPPLIERCONTACT;
            }
        }
        #endregion
    }
}
