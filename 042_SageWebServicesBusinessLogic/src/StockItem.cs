namespace Sage.Web.Services.BusinessLogic
{
    using System;
    
    using Sage.Web.Services.DataObjects;
    using Sage.Web.Services.Framework;
    
    /// <summary>
    /// Stock items support only reads here: configuration, change lists and GetInformationAsObject.
    /// Create, Update, Delete, CreateEntities and Name all throw.
    /// </summary>
    public class StockItem : Entity
    {
    #region Access to Data Object Layer - done
    
        protected override CyraliaDataWrapper DataAccessor
        {
            get { return new Sage.Web.Services.DataObjects.StockItem(); }
        }
    #endregion
    #region Entity Identification - done
        /// <summary>
        /// Property to get the name of the entity
        /// </summary>
        /// <value>The name of the entity as a string</value>
        public override string Name
        {
            // Name throws for this entity, so callers cannot use it to identify stock items.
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
            // Any Create change for a stock item fails, and in ExecuteTransactions the remaining
            // changes in the batch are skipped.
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
    #endregion Data Update Methods
    #region Data Import Methods
        /// <summary>
        /// This is a generic method to create entities of this type in our entity repository
        /// </summary>
        public override void CreateEntities()
        {
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion Data Import Methods

        /// <summary>
        /// Null and empty references are both rejected with ArgumentNullException.
        /// </summary>
        public override Sage.Web.Services.Framework.ERPData GetInformationAsObject(string reference)
        {
            if ( reference == null || reference == String.Empty )
            {
                throw new ArgumentNullException("reference");
            }

            // The result has an empty key and holds a single entry named "StockItem" with the data
            // found for the reference.
            ERPData theData = new Sage.Web.Services.Framework.ERPData(String.Empty, ERPChangeTypeEnum.Read);
            Sage.Web.Services.DataObjects.StockItem stockItemDAO = new Sage.Web.Services.DataObjects.StockItem();
            theData.DataList.Add("StockItem", stockItemDAO.GetStockItemData(reference));
            
            return theData;
        }
    }
}
