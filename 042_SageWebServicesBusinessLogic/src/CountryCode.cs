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
    /// Entity for working with the CountryCodes Grid
    /// </summary>
    public class CountryCode : Entity
    {
        #region DataAccessor
        /// <summary>
        /// DataAccessor for Entity
        /// </summary>
        protected override CyraliaDataWrapper DataAccessor
        {
            get
            {
                // Each read builds a new data object, so callers get no shared state between reads
                // of this property.
                return new Sage.Web.Services.DataObjects.CountryCode();
            }
        }
        #endregion

        /// <summary>
        /// Name of this Entity
        /// </summary>
        public override string Name
        {
            // Reading Name always throws, so nothing may rely on this entity's name while it stays
            // like this.
            get { throw new Exception("The method or operation is not implemented."); }
        }

        /// <summary>
        /// Create a CountryCode
        /// </summary>
        /// <param name="detailsToCreate">Details of CountryCode to Create</param>
        /// <param name="foreignID">Foreign ID of CountryCode to Create</param>
        /// <returns>Status of Creating CountryCode</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Creating a country code always throws; callers must catch the exception rather than
            // expect a transaction result.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Update a CountryCode
        /// </summary>
        /// <param name="detailsToUpdate">Details of CountryCode to update</param>
        /// <returns>Status of Updating CountryCode</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Update always throws, so a CRM edit to a country code never reaches the accounting
            // system.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Delete a CountryCode
        /// </summary>
        /// <param name="detailsToDelete">CountryCode to Delete</param>
        /// <returns>Status of Deleting CountryCode</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Delete always throws, so no country code is removed through this entity.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        ///     CreateEntities for CountryCode
        /// </summary>
        public override void CreateEntities()
        {
            // CreateEntities always throws for this entity.
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
