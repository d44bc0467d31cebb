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
    /// Entity for working with the Currencies Grid
    /// </summary>
    public class Currency : Entity
    {
        #region DataAccessor
        /// <summary>
        /// DataAccessor for Entity
        /// </summary>
        protected override CyraliaDataWrapper DataAccessor
        {
            get
            {
                // Each read builds a new currency data object, so nothing is shared between reads.
                return new Sage.Web.Services.DataObjects.Currency();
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
        /// Create a Currency
        /// </summary>
        /// <param name="detailsToCreate">Details of Currency to Create</param>
        /// <param name="foreignID">Foreign ID of Currency to Create</param>
        /// <returns>Status of Creating Currency</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Creating a currency always throws; currencies are lookup data the CRM may not add.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Update a Currency
        /// </summary>
        /// <param name="detailsToUpdate">Details of Currency to update</param>
        /// <returns>Status of Updating Currency</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Update always throws, so CRM edits to currencies are refused with an exception.
            throw new Exception("The method or operation is not implemented.");
        }


        /// <summary>
        /// Delete a Currency
        /// </summary>
        /// <param name="detailsToDelete">Currency to Delete</param>
        /// <returns>Status of Deleting Currency</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Delete always throws, so a currency is never removed from the CRM side.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        ///     CreateEntities for Currency
        /// </summary>
        public override void CreateEntities()
        {
            // CreateEntities always throws for currencies.
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
