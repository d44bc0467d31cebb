namespace Sage.Web.Services.BusinessLogic
{
    using System;

    using Sage.Web.Services.DataObjects;

    /// <summary>
    /// Exposed under the name "pricinglist", which is also its factory key. All write operations
    /// throw.
    /// </summary>
    public class PriceBands : Entity
    {
        private static string entityName = "pricinglist";

        public PriceBands()
        {
        }

        protected override CyraliaDataWrapper DataAccessor
        {
            get { return new Sage.Web.Services.DataObjects.PriceBands(); }
        }

        /// <summary>
        /// Property to get the name of the entity
        /// </summary>
        /// <value>The name of the entity as a string</value>
        public override string Name
        {
            // This is one of the few entities whose Name does not throw.
            get { return entityName; }
        }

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
            // Create always throws, so any CRM create for pricing lists stops the batch in
            // ExecuteTransactions.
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
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// This is a generic method to create entities of this type in our entity repository
        /// </summary>
        public override void CreateEntities()
        {
            // CreateEntities always throws for price bands, so no entity repository is built for
            // them.
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
