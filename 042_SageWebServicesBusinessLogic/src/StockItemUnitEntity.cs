using System;
using Sage.Web.Services.DataObjects;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// A Stock Item Unit may also refer to as the Unit of Measure. It is the units that Stock Items are purchased, 
    /// sold and measured in.
    /// </summary>
    public class StockItemUnitEntity : Entity
    {
        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            // A fresh StockItemUnitDataWrapper is built on each access. Reading data goes through
            // the base class using this wrapper.
            get { return new StockItemUnitDataWrapper(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name throws, so this entity cannot be looked up or logged by name.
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
            // Stock item units can only be read here. Create, Update, Delete and CreateEntities
            // all throw.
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
