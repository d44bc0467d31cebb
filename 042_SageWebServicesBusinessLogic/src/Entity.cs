/*
 * Base class for the business entities. Each subclass supplies a data wrapper through DataAccessor
 * and its own Create, Update and Delete, while the shared code here routes incoming changes and
 * reads. ExecuteTransactions walks a TransactionList, and ProcessChange picks the subclass method
 * by change type. GetChanges and GetConfiguration read through the wrapper: GetChanges uses one
 * fetched from DataAccessor once and cached per instance, while GetConfiguration reads
 * DataAccessor afresh on each call.
 */
namespace Sage.Web.Services.BusinessLogic
{
    using System;
    using System.Collections.Generic;
    using System.Xml;
    
    using Sage.Web.Services.DataObjects;
    using Sage.Web.Services.Framework;
    
    public abstract class Entity
    {
        private List<Entity> entities;
        private CyraliaDataWrapper _CyraliaDataWrapper;
    
        public bool IgnoreInactiveEntities = false;

        /// <summary>
        /// Created lazily on first read, so this property never returns null.
        /// </summary>
        protected List<Entity> Entities
        {
            get
            {
                if (this.entities == null)
                {
                    this.entities = new List<Entity>();
                }
                return this.entities;
            }
        }
        /// <summary>
        /// DataAccessor is read only while the cache is null, so the first non-null wrapper is kept
        /// for this instance's life; if DataAccessor returns null, every access asks again.
        /// </summary>
        protected CyraliaDataWrapper oCyraliaDataWrapper
        {
            get
            {
                if (_CyraliaDataWrapper == null)
                {
                    _CyraliaDataWrapper = this.DataAccessor;
                }
                return _CyraliaDataWrapper;
            }
        }
    
        /// <summary>
        /// The subclasses in this library return a new wrapper object on every read, which
        /// oCyraliaDataWrapper then keeps for reuse.
        /// </summary>
        protected abstract CyraliaDataWrapper DataAccessor { get; }
        public abstract string Name { get; }
    
        public abstract ERPTransactionResult Create(DataChange detailsToCreate, string foreignID);
        public abstract ERPTransactionResult Update(DataChange detailsToUpdate);
        public abstract ERPTransactionResult Delete(DataChange detailsToDelete);
        public abstract void CreateEntities();
    
        /// <remarks>
        /// This method is used to execute data changes arriving at the 
        /// ERP from the CRM.
        /// </remarks>
        /// <param name="changeList">The list of data changes.</param>
        /// <returns>The list of transaction results.</returns>
        public virtual ERPTransactionResult[] ExecuteTransactions(TransactionList changeList)
        {
            Logger.Debug(string.Format("Sage.Web.Services.BusinessLogic.Entity.ExecuteTransactions({0})", changeList));
    
            if (changeList == null)
            {
                throw new ArgumentNullException("changeList");
            }
    
            // Results follow the order in which changes are processed, one for each change
            // attempted.
            List<ERPTransactionResult> results = new List<ERPTransactionResult>();
            ERPTransactionResult result;
    
            foreach (DataChange transaction in changeList.TransactionsList)
            {
                try
                {
                    result = ProcessChange(transaction);
                    results.Add(result);
                }
                catch (Exception ex)
                {	// Log the failure, answer it as this change's result and stop processing further changes.
                    Logger.Error("ProcessChange failed: " + ex.Message);
                    // Fields are copied from the failed change itself, so ERPID takes the change's
                    // LocalID and Name takes its Entity string.
                    result = new ERPTransactionResult();
                    result.Action = transaction.ChangeType;
                    result.ForeignID = transaction.ForeignID;
                    result.ERPID = transaction.LocalID;
                    result.Message = ex.Message;
                    result.Name = transaction.Entity;
                    result.Status = ERPTransactionStatusEnum.UnrecoverableError;
                    results.Add(result);
                    // Because of this break the returned array can be shorter than the change
                    // list: with five changes and the third throwing, three results come back, the
                    // last with status UnrecoverableError, and changes four and five are never
                    // attempted.
                    break;
                }
            }
    
            Logger.Debug("Sage.Web.Services.BusinessLogic.Entity.ExecuteTransactions called successfully.");
    
            return results.ToArray();
        }
        public virtual ERPDataList GetChanges(CyraliaApplication application, string lastIdentity)
        {
            Logger.GetLogger().Debug(string.Format("({0}, {1})", application, lastIdentity));
    
            ERPDataList changes = null;
    
            try
            {
                // Uses the cached wrapper; any failure is logged and rethrown as a new Exception
                // with the same message and the original as its inner exception.
                changes = this.oCyraliaDataWrapper.GetChanges(application, lastIdentity);
                Logger.Debug("Complete.");
                return changes;
            }
            catch ( Exception ex )
            {
                Logger.Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }
        private ERPTransactionResult ProcessChange(DataChange change)
        {
            Logger.Debug(string.Format("Sage.Web.Services.BusinessLogic.Entity.ProcessChange({0})", change));
    
            if (change == null)
            {
                throw new ArgumentNullException("change");
            }
    
            ERPTransactionResult result = null;
    
            switch (change.ChangeType)
            {
                case ERPTransactionActionEnum.Created:
                    // A create needs the foreign id inside ChangeList under CHANGES_FOREIGNID;
                    // that value is turned into a string with ToString and passed to Create
                    // alongside the whole change.
                    if (!change.ChangeList.ContainsKey(CyraliaDataWrapper.CHANGES_FOREIGNID))
                    {
                        throw new Exception("No foreign id was specified in the DataChange object.");
                    }
                    string foreignId = change.ChangeList[CyraliaDataWrapper.CHANGES_FOREIGNID].ToString();
                    result = Create(change, foreignId);
                    break;
                case ERPTransactionActionEnum.Updated:
                    result = Update(change);
                    break;
                case ERPTransactionActionEnum.Deleted:
                    result = Delete(change);
                    break;
                // Any other change type throws, and ExecuteTransactions records that as an
                // UnrecoverableError result for the change.
                default:
                    Logger.Error("Unexepected Transaction Action enumeration value: " + change.ChangeType.ToString());
                    throw new ArgumentOutOfRangeException("Unexepected Transaction Action enumeration value: " + change.ChangeType.ToString());
            }
    
            Logger.Debug("Sage.Web.Services.BusinessLogic.Entity.ProcessChange called successfully.");
    
            return result;
        }
        /// <summary>
        /// The base versions throw NotImplementedException, so only a subclass that overrides them
        /// can answer a reference lookup.
        /// </summary>
        public virtual ERPData GetInformation(string reference)
        {
            throw new NotImplementedException("GetInformation not implemented in Entity");
        }
        public virtual ERPData GetInformationAsObject(string reference)
        {
            throw new NotImplementedException("GetInformation not implemented in Entity");
        }
        public virtual XmlNode GetConfiguration()
        {
            // Reads DataAccessor directly rather than the cached wrapper; a null accessor gives
            // null, which GetEntityConfigurations treats as no configuration to emit.
            CyraliaDataWrapper dataAccessor = this.DataAccessor;
           
            if (dataAccessor != null)
            {
                return dataAccessor.GetConfiguration();
            }
            return null;
        }
    }
}
