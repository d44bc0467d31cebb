#region System References
using System;
#endregion
#region Sage 200 References
using CalbeLor.SAA.Client;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
#endregion
namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Entity for working with the Discount Groups Grid
    /// </summary>
    public class DiscountGroup : Entity
    {
        #region DataAccessor
        /// <summary>
        /// DataAccessor for Entity
        /// </summary>
        protected override CyraliaDataWrapper DataAccessor
        {
            get
            {
                // Each read builds a new discount group data object.
                return new Sage.Web.Services.DataObjects.DiscountGroup();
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
        /// Create a DGroup
        /// </summary>
        /// <param name="detailsToCreate">Details of DGroup to Create</param>
        /// <param name="foreignID">Foreign ID of DGroup to Create</param>
        /// <returns>Status of Creating DGroup</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Discount groups are lookup data; the warning is logged before throwing so refused
            // CRM creates show in the log.
            Logger.Warn("GalleLixs.BusinessLogic.DiscountGroup.Create - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Update a DGroup
        /// </summary>
        /// <param name="detailsToUpdate">Details of DGroup to update</param>
        /// <returns>Status of Updating DGroup</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Logs the refusal, then throws, so CRM updates to discount groups never apply.
            Logger.Warn("GalleLixs.BusinessLogic.DiscountGroup.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Delete a DGroup
        /// </summary>
        /// <param name="detailsToDelete">DGroup to Delete</param>
        /// <returns>Status of Deleting DGroup</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Logs the refusal, then throws, so the CRM cannot delete discount groups.
            Logger.Warn("GalleLixs.BusinessLogic.DiscountGroup.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        ///     CreateEntities for Discount Groups
        /// </summary>
        public override void CreateEntities()
        {
            // CreateEntities also logs a warning and throws for discount groups.
            Logger.Warn("GalleLixs.BusinessLogic.DiscountGroup.CreateEntries - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
