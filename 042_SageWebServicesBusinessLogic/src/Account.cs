#region System References
using System;
using System.Collections.Generic;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
#endregion
namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Account is a router: writes go to the customer or supplier entity named by AccountType, and
    /// reads merge both feeds.
    /// </summary>
    public class Account : Entity
    {
        /// <summary>
        /// This is the only Name among the lookup-style entities shown that returns a value instead
        /// of throwing.
        /// </summary>
        private static string ENTITY_NAME = "account";

        #region DataAccessor
        /// <summary>
        /// DataAccessor for Entity
        /// </summary>
        protected override CyraliaDataWrapper DataAccessor
        {
            get
            {
                return new Sage.Web.Services.DataObjects.Account();
            }
        }
        #endregion

        /// <summary>
        /// Returns Entity name 
        /// </summary>
        public override string Name
        {
            get { return ENTITY_NAME; }
        }

        /// <summary>
        /// changes common to all entities
        /// </summary>
        /// <param name="application"></param>
        /// <param name="lastIdentity"></param>
        /// <returns></returns>
        public override ERPDataList GetChanges(CyraliaApplication application, string lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.BusinessLogic.Account.GetChanges({0}, {1})", application, lastIdentity));

            // Both arguments are checked before either feed is read, so a bad call reads nothing.
            if (application == null)
            {
                throw new ArgumentNullException("application");
            }
            if (String.IsNullOrEmpty(lastIdentity))
            {
                throw new ArgumentNullException("lastIdentity");
            }

            //Result list
            ERPDataList result = new ERPDataList();

            Logger.Debug("Adding Customers changes");
            Customers customers = new Customers();
            // Both feeds start from the same lastIdentity, so each must treat it as its own
            // position.
            ERPDataList customerDataList = customers.GetChanges(application, lastIdentity);
            // Customer changes always come before supplier changes in the merged list.
            result.DataList.AddRange(customerDataList.DataList);

            Logger.Debug("Adding Suppliers changes");
            Suppliers suppliers = new Suppliers();
            ERPDataList supplierDataList = suppliers.GetChanges(application, lastIdentity); ;
            result.DataList.AddRange(supplierDataList.DataList);

            // The merged feed is at its end only when both feeds are, e.g. customers true and
            // suppliers false gives false.
            result.AtEnd = customerDataList.AtEnd & supplierDataList.AtEnd;

            Logger.Debug("Sage.Web.Services.BusinessLogic.Account.GetChanges - Called Sucessfully");
            return result;
        }

        /// <summary>
        /// Create an Account
        /// </summary>
        /// <param name="dataChange">Datachange object from the CRM</param>
        /// <param name="foreignID">Iqcrm ID</param>
        /// <returns>Transcation result (OK, OK_WITH_WARNING...)</returns>
        public override ERPTransactionResult Create(DataChange dataChange, string foreignID)
        {

            Logger.Debug(string.Format("Sage.Web.Services.BusinessLogic.Account.Create({0}, {1})", dataChange, foreignID));

            //Checkparameters
            if (dataChange == null)
            {
                // The exception names detailsToUpdate though the parameter is dataChange.
                throw new ArgumentNullException("detailsToUpdate");
            }
            if (foreignID == null)
            {
                throw new ArgumentNullException("foreignID");
            }
            // An empty foreign ID is refused as well as a null one.
            if (foreignID.Length < 1)
            {
                throw new ArgumentException("Parameter must be specified.", "foreignID");
            }

            // determine if it is a Customer or Supplier
            string accountType = dataChange.ChangeList["AccountType"].ToString();
            //Read account type from dataChange, determine which constructor to use.
            EntityFactory eFactory = new EntityFactory();
            // AccountType must be in the change list; this call picks the customer or supplier
            // entity from it.
            Entity entity = eFactory.Create(accountType);

            //Create
            ERPTransactionResult result = entity.Create(dataChange, foreignID);

            Logger.Debug("Sage.Web.Services.BusinessLogic.Account.Create called successfully.");
            return result;
        }

        /// <summary>
        /// Update an Account
        /// </summary>
        /// <param name="dataChange">Datachange object from the CRM</param>        
        /// <returns>Transcation result (OK, OK_WITH_WARNING...)</returns>
        public override ERPTransactionResult Update(DataChange dataChange)
        {

            Logger.Debug(string.Format("Sage.Web.Services.BusinessLogic.Account.Update({0})", dataChange));

            //Checkparameters
            if (dataChange == null)
            {
                throw new ArgumentNullException("dataChange");
            }

            // determine if it is a Customer or Supplier
            string accountType = dataChange.ChangeList["AccountType"].ToString();
            //Read account type from dataChange, determine which constructor to use.
            EntityFactory eFactory = new EntityFactory();
            // As in Create, a change without AccountType cannot be routed.
            Entity entity = eFactory.Create(accountType);
          
            //Update
            ERPTransactionResult result = entity.Update(dataChange);


            Logger.Debug("Sage.Web.Services.BusinessLogic.Account.Update called successfully.");
            return result;
        }

        /// <summary>
        /// Delete an Account
        /// </summary>
        /// <param name="dataChange">Datachange object from the CRM</param>        
        /// <returns>Transcation result (OK, OK_WITH_WARNING...)</returns>
        public override ERPTransactionResult Delete(DataChange dataChange)
        {

            Logger.Debug(string.Format("Sage.Web.Services.BusinessLogic.Account.Delete({0})", dataChange));

            //Checkparameters
            if (dataChange == null)
            {
                throw new ArgumentNullException("dataChange");
            }

            // determine if it is a Customer or Supplier
            string accountType = dataChange.ChangeList["AccountType"].ToString();

            EntityFactory eFactory = new EntityFactory();
            // Delete needs AccountType too, so the CRM must send it even when removing a record.
            Entity entity = eFactory.Create(accountType);

            //Delete
            ERPTransactionResult result = entity.Delete(dataChange);

            //SAND:115291 - Check if CRM is trying to delete a customer that's been deleted manually in the Sage 200.
            if (result.Status == ERPTransactionStatusEnum.RecoverableError && result.Message == "Entity cannot be found.")
            {
                //Don't raise a fault in CRM when the customer doesn't exist in Sage 200. (Which can happen, if a customer has been manually deleted in the Sage 200)
                result.Message = "Entity cannot be found.";
                // An account already gone from the accounting system counts as deleted, so the CRM
                // sees success rather than a fault.
                result.Status = ERPTransactionStatusEnum.Success;
            }

            Logger.Debug("Sage.Web.Services.BusinessLogic.Account.Delete called sucessfully.");
            return result;
        }

        /// <summary>
        /// CreateEntities for Accounts
        /// </summary>
        public override void CreateEntities()
        {
            //Not used
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
