using System;
using Sage.Accounting.Integration.CRM;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using log4net;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Derived implementation for the TraderContacts Entity
    /// </summary>
    public class TraderContacts : CyraliaDataWrapper
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public TraderContacts()
        {
            //Default Comstructor
        }

        #region Delete Entities

        /// <summary>
        /// Delete entity name
        /// </summary>
        public override string DeleteLogEntityName => DeleteLog.DELMSG_CUSTOMERCONTACT;

        #endregion

        #region Entity Collection 

        /// <summary>
        /// This is the Entity Collection that will be used with all of the core operations 
        /// </summary>
        public override PersistentObjectCollection EntityCollection => null;

        #endregion

        #region Fields

        /// <summary>
        /// This is the OpLock field name 
        /// </summary>
        public override string FIELD_OPLOCK => null;

        /// <summary>
        /// Change name for contact key
        /// </summary>
        public const string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// Change name for contact type
        /// </summary>
        public const string CHANGE_CONTACTTYPE = "ContactType";

        /// <summary>
        /// Change name for contact data
        /// </summary>
        public const string CHANGE_CONTACTDATA = "ContactData";

        /// <summary>
        /// Change name for Description
        /// </summary>
        public const string CHANGE_DESCRIPTION = "ContactDescription";

        /// <summary>
        /// Change name for AddressContactUse
        /// </summary>
        public const string CHANGE_ADDRESSCONTACTUSE = "AddressContactUse";


        #endregion

        #region Delta (Get Changes)

        /// <summary>
        /// Checks for changed and deleted trader contacts
        /// </summary>
        /// <param name="application">Cyralia Application object</param>
        /// <param name="lastToken">Identity</param>
        public override ERPDataList GetChanges(CyraliaApplication application, string lastToken)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region Core Operations (Create, Update, Delete)

        /// <summary>
        /// This is used to create a new entity.
        /// </summary>
        /// <param name="detailsToCreate">ERPDataChange object containing the data to update with</param>
        /// <param name="foreignID">The foreign (CRM) identity of the entity being created</param>
        /// <returns>ERPTransactionResult object indicating the result of the transaction. The LocalReference of the ERPTransactionResult object
        /// should be set to the unique identifier of the new entity created in SData.</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            throw new Exception("The method or operation is not implemented.");
        }


        /// <summary>
        /// This is used to update an entity
        /// </summary>
        /// <param name="detailsToUpdate">ERPDataChange object containing the data to update with</param>
        /// <returns>ERPTransactionResult object indicating the result of the transaction.</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// This is used to delete an entity. There are two sets of data that can be passed
        /// to this method - the data in the "ERPDataChange" object and the data in the
        /// "RelatedDeleteReference" object. One of these two references is an ID for the
        /// entity to be deleted
        /// </summary>
        /// <param name="detailsToDelete">Delete details</param>
        /// <returns>ERPTransactionResult object indicating the result of the transaction.</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Called to process additional entity fields
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="lastIdentity"></param>
        /// <returns></returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region Specialized GetChanges helpers

        /// <summary>
        /// Used by GetChanges to retrieve created or updated records
        /// </summary>
        /// <param name="application">Cyralia Application object</param>
        /// <param name="lastIdentity">Identity</param>
        protected override Sage.Web.Services.Framework.ERPDataList GetCreatedAndUpdated(CyraliaApplication application, string lastIdentity)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Used by GetChanges to retrieve deleted records
        /// </summary>
        /// <param name="application">Cyralia Application object</param>
        /// <param name="lastToken">Identity</param>
        protected override Sage.Web.Services.Framework.ERPDataList GetDeleted(CyraliaApplication application, string lastToken)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }//End of Class
}
