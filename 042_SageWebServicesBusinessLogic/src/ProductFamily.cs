using System;
using Sage.Web.Services.DataObjects;


namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// A Product Family is the classification for Stock Items. It might be entities known as Product Group or Stock Group in the ERP system
    /// </summary>
    public class ProductFamily:Entity
    {
        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            // The product family entity reads through the ProductGroup wrapper, so each family is
            // one product group record.
            get { return new ProductGroup(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name throws, so code that looks entities up by name cannot reach this one.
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
            // Product families are read-only from CRM. Each write operation below throws.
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
