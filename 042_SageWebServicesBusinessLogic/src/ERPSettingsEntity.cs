using System;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    public class ERPSettingsEntity : Entity
    {
        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            get { return new ERPSettingsDataWrapper(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                return "ERPSettings";
            }
        }

        /// <summary>
        /// Create a new entity in the ERP system.
        /// </summary>
        /// <param name="detailsToCreate">The details to create the entity.</param>
        /// <param name="foreignID">The foreign ID for the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
