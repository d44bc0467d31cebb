using System;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Stock item prices can only be read through the wrapper. Every other operation throws.
    /// </summary>
    public class StockItemPrice : Entity
    {
		/// <summary>
		/// The Sage 200 Data Wrapper.
		/// </summary>
		override protected CyraliaDataWrapper DataAccessor
		{
			// A new data-layer StockItemPrice is created on each access.
			get { return new DataObjects.StockItemPrice(); }
		}

		/// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name throws, so this entity cannot be referred to by name.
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
            // Prices cannot be written from CRM to ERP. Create, Update and Delete all throw.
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
    }
}
