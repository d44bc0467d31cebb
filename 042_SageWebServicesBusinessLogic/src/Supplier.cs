using System;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    public class Supplier : Entity
    {
        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            // A new Suppliers wrapper is created on each access. The write methods build their own
            // instances as well.
            get { return new Suppliers(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
		public Supplier()
		{
		}

		/// <summary>
		/// Supplier returns the same name, "account", as Customer.
		/// </summary>
		override public string Name
        {
			get { return entityName; }
        }

        /// <summary>
        /// Create a new entity in ERP system.
        /// </summary>
        /// <param name="detailsToCreate">The details to create the entity.</param>
        /// <param name="foreignID">The foreign ID for the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
			Suppliers oSuppliers = new Suppliers();
			// Checks on foreignID and the change data are left to Suppliers.Create.
			return oSuppliers.Create(detailsToCreate, foreignID);
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
			Suppliers oSuppliers = new Suppliers();
			// Update and Delete pass the change straight to a new Suppliers wrapper.
			return oSuppliers.Update(detailsToUpdate);
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
			Suppliers oSuppliers = new Suppliers();
			return oSuppliers.Delete(detailsToDelete);
        }
        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            // Bulk creation of remote suppliers is not supported.
            throw new Exception("The method or operation is not implemented.");
        }

		/// <summary>
		/// This is static and shared by every Supplier instance.
		/// </summary>
		private static string entityName = "account";
    }
}
