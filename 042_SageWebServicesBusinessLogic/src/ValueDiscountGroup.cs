#region System References
using System;
#endregion
#region Sage 200 References
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
#endregion
namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Entity for working with the Value Discount Groups Grid
    /// </summary>
    public class ValueDiscountGroup : Entity
    {
        #region DataAccessor
        /// <summary>
        /// DataAccessor for Entity
        /// </summary>
        protected override CyraliaDataWrapper DataAccessor
        {
            get
            {
                // Each read builds a new value discount group data object.
                return new Sage.Web.Services.DataObjects.ValueDiscountGroup();
            }
        }
        #endregion

        /// <summary>
        /// Name of this Entity
        /// </summary>
        public override string Name
        {
            // Reading Name always throws, so nothing may depend on this entity's name.
            get { throw new Exception("The method or operation is not implemented."); }
        }

        /// <summary>
        /// Create a VDGroup
        /// </summary>
        /// <param name="detailsToCreate">Details of VDGroup to Create</param>
        /// <param name="foreignID">ID of VDGroup to Create</param>
        /// <returns>Status of Creating VDGroup</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Value discount groups are lookup data; the refused create is logged before the
            // throw.
            Logger.Warn("GalleLixs.BusinessLogic.ValueDiscountGroup.Create - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Update a VDGroup
        /// </summary>
        /// <param name="detailsToUpdate">Details of VDGroup to update</param>
        /// <returns>Status of Updating VDGroup</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Logs the refusal, then throws, so CRM updates never apply.
            Logger.Warn("GalleLixs.BusinessLogic.ValueDiscountGroup.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Delete a VDGroup
        /// </summary>
        /// <param name="detailsToDelete">VDGroup to Delete</param>
        /// <returns>Status of Deleting VDGroup</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Logs the refusal, then throws, so the CRM cannot delete value discount groups.
            Logger.Warn("GalleLixs.BusinessLogic.ValueDiscountGroup.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        ///     CreateEntities for Value Discount Groups
        /// </summary>
        public override void CreateEntities()
        {
            // CreateEntities also logs a warning and throws for value discount groups.
            Logger.Warn("GalleLixs.BusinessLogic.ValueDiscountGroup.CreateEntries - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
