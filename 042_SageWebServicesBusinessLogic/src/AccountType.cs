using System;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;


namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Summary description for AccountType.
    /// </summary>
    public class AccountType : Entity
    {

        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            // Account types are read from Sage 200 through this wrapper. The base class handles
            // reads.
            get { return new DataObjects.AccountType(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name throws, with no warning logged, unlike the write methods below.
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
            // A warning is logged before the throw, so any refused CRM write shows up in the log
            // even if the exception is caught.
            Logger.Warn("GalleLixs.BusinessLogic.AccountType.Create - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // The update is refused with the same warning and exception as Create.
            Logger.Warn("GalleLixs.BusinessLogic.AccountType.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // The delete is refused with the same warning and exception as Create.
            Logger.Warn("GalleLixs.BusinessLogic.AccountType.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            // The log text says CreateEntries, so a log search for the method name CreateEntities
            // will not find this line.
            Logger.Warn("GalleLixs.BusinessLogic.AccountType.CreateEntries - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
