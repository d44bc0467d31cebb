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
    /// Entity for working with the TaxRates Grid
    /// </summary>
    public class TaxRate : Entity
    {
        #region DataAccessor
        /// <summary>
        /// DataAccessor for Entity
        /// </summary>
        protected override CyraliaDataWrapper DataAccessor
        {
            get
            {
                // Each read builds a new tax rate data object.
                return new Sage.Web.Services.DataObjects.TaxRate();
            }
        }
        #endregion

        /// <summary>
        /// Name of this Entity
        /// </summary>
        public override string Name
        {
            // Reading Name always throws, so nothing may rely on this entity's name.
            get { throw new Exception("The method or operation is not implemented."); }
        }

        /// <summary>
        /// Create a TaxRate
        /// </summary>
        /// <param name="detailsToCreate">Details of TaxRate to Create</param>
        /// <param name="foreignID">Foreign ID of TaxRate to Create</param>
        /// <returns>Status of Creating TaxRate</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Creating a tax rate always throws; tax rates are lookup data the CRM may not add.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Update a TaxRate
        /// </summary>
        /// <param name="detailsToUpdate">Details of TaxRate to update</param>
        /// <returns>Status of Updating TaxRate</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Update always throws, so CRM edits to tax rates are refused.
            throw new Exception("The method or operation is not implemented.");
        }


        /// <summary>
        /// Delete a TaxRate
        /// </summary>
        /// <param name="detailsToDelete">TaxRate to Delete</param>
        /// <returns>Status of Deleting TaxRate</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Delete always throws, so a tax rate is never removed from the CRM side.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        ///     CreateEntities for TaxRate
        /// </summary>
        public override void CreateEntities()
        {
            // CreateEntities always throws for tax rates.
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
