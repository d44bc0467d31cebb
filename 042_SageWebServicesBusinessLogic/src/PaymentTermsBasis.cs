namespace Sage.Web.Services.BusinessLogic
{
    using System;
    using Sage.Web.Services.DataObjects;
    using Sage.Web.Services.Framework;
    
    /// <summary>
    /// Read only. Every CRM write logs a warning and then throws, so payment terms can only flow
    /// from the ERP to the CRM.
    /// </summary>
    public class PaymentTermsBasis : Entity
    {
    #region Access to Data Object Layer - done
    
        protected override CyraliaDataWrapper DataAccessor
        {
            get { return new Sage.Web.Services.DataObjects.PaymentTermsBasis(); }
        }
    #endregion
    #region Entity Identification - done
        /// <summary>
        /// Property to get the name of the entity
        /// </summary>
        /// <value>The name of the entity as a string</value>
        public override string Name
        {
            // Name throws, so this entity cannot be identified by name.
            get { throw new Exception("The method or operation is not implemented."); }
        }
    #endregion
    #region Data Update Methods
        /// <summary>
        /// This method supports the creation of ERP objects of this particular entity type.
        /// Currently this method expects the details to create object to be of a particular
        /// type - a list of key-value pairs, with the key being the sdata interface object field 
        /// name and the value the value we wish to set.  Implementation specific methods exist
        /// in specific entity classes to create and update the ERP system rather than having
        /// these methods in the abstract class which it is assumed will have to vary by the very
        /// nature of their function on an entity by entity basis.
        /// </summary>
        /// <param name="detailsToCreate">details to update</param>
        /// <param name="foreignID">unique foreign (i.e. as used in CRM) identifier for this object...
        ///      (the CRM which sent this object)</param>
        /// <returns></returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // The warning is logged before the throw, so every rejected change leaves a trace even
            // if the caller discards the exception.
            Logger.Warn("GalleLixs.BusinessLogic.PaymentTermsBasis.Create - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// This method supports the update of ERP objects of this particular entity type.
        /// Currently this method expects the details to create object to be of a particular
        /// type - a list of key-value pairs, with the key being the sdata interface object field 
        /// name and the value the value we wish to set.  
        /// </summary>
        /// <param name="detailsToUpdate">details to update</param>
        /// <returns>transaction details detailing whether the update was successful</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            Logger.Warn("GalleLixs.BusinessLogic.PaymentTermsBasis.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// This method supports the deletion of ERP objects of this particular entity type.
        /// Currently this method expects the details to create object to be of a particular
        /// type - a list of key-value pairs, with the key being the sdata interface object field 
        /// name and the value the value we wish to set.
        /// </summary>
        /// <param name="detailsToDelete">details to delete</param>
        /// <returns>transaction details detailing whether the delete was successful</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            Logger.Warn("GalleLixs.BusinessLogic.PaymentTermsBasis.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("The method or operation is not implemented.");
        }

    #endregion Data Update Methods
    #region Data Import Methods
        /// <summary>
        /// This is a generic method to create entities of this type in our entity repository
        /// </summary>
        public override void CreateEntities()
        {
            Logger.Warn("GalleLixs.BusinessLogic.PaymentTermsBasis.CreateEntries - This entity does not spport CRM->ERP changes.");
            // CreateEntities always throws after logging a warning, so callers must not use it for
            // this entity.
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion Data Import Methods
    }
}
