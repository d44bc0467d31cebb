using System;
using Sage.Web.Services.DataObjects;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Only DataAccessor works. Every other member throws, so this entity can only be used through
    /// base-class reads.
    /// </summary>
    public class Warehouse : Entity
    {
        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Any caller that reads Name for logging or routing gets an exception rather than
                // a value.
                throw new Exception("The method or operation is not implemented.");
            }
        }
        /// <summary>
        /// Create a new entity in ERP system.
        /// </summary>
        /// <param name="detailsToCreate">The details to create the entity.</param>
        /// <param name="foreignID">The foreign ID for the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Changes from CRM to ERP are not accepted for warehouses. A synchronisation batch
            // that includes one will raise this exception.
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            throw new Exception("The method or operation is not implemented.");
        }
        protected override CyraliaDataWrapper DataAccessor
        {
            // A new wrapper is returned on each read, so no state carries over between calls.
            get { return new DataObjects.Warehouse(); }
        }
    }
}
