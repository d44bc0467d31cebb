using System;
using System.Collections.Generic;
using Sage.ObjectStore;
using Ext = Sage.Web.Services.Framework;
using Sage.Accounting.SOP;
using Sage.Web.Services.Framework;
using Sage.Common;
using Sage.Accounting.Stock;
using Sage.Common.Data;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.TaxModule;


namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Defines a Sage Order object
    /// </summary>
    public class SOPOrder : SOPOrderQuote
    {
        //External Data object configuration file
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.Order.xml";

        #region Change list field definitions

        /// <summary>
        /// Odering field that identifies whether the customer can make a full payment
        /// </summary>
        public static string CHANGE_CANFULLPAYMENTBEMADE = "CanFullPaymentBeMade";

        /// <summary>
        /// Odering field that identifies whether the customer can make a part payment
        /// </summary>
        public static string CHANGE_CANPARTPAYMENTBEMADE = "CanPartPaymentBeMade";

        /// <summary>
        /// Odering field that identifies whether the customer is exceeding their credit limit
        /// </summary>
        public static string CHANGE_ISCREDITLIMITEXCEEDED = "IsCreditLimitExceeded";

        /// <summary>
        /// Odering field that identifies the payment method
        /// </summary>
        public static string CHANGE_PAYMENTMETHODSTATUS = "PaymentMethodStatus";
        #endregion

        #region Overridden Methods
        /// <summary>
        /// Overridden property relating to the entity name for the deletion logs.
        /// </summary>
        public override string DeleteLogEntityName
        {
            get { return "Cyralia.SOPOrder"; }
        }

        /// <summary>
        /// Get the collection object for the Order SopOrders
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            get { return new Sage.Accounting.SOP.SOPOrders(); }
        }

        /// <summary>
        /// Overridden property relating to the field that defines the op lock for the entity
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get { return "OpLock"; }
        }

        /// <summary>
        /// Overridden property that gets the External Data Object XMl configuration filename
        /// </summary>
        protected override string ConfigurationFileName { get { return CONFIGURATIONFILENAME; } }

        #endregion

        #region Constructor
         /// <summary>
        /// Constructor for the Order object.
        /// </summary>
        public SOPOrder() : base() { }
        #endregion


        #region Overidden Methods
        /// <summary>
        /// Overidden mehtod accepts a SOPOrder entity and provides additional SData elements for specifically relating to SOPOrders.
        /// </summary>
        /// <param name="entity">
        /// SOPOrder entity that will have SData elements created for.
        /// </param>
        /// <param name="lastIdentity">
        /// Last Delete Log Identity value
        /// </param>
        /// <returns>
        /// The SData elements created from the SOPOrder entity.
        /// </returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrder.ProcessEntity({0})", entity));
            // Validate the parameters is not null.
            if (entity == null)
                throw new System.ArgumentNullException("entity", "Cannot process a Null SOPOrder Entity");

            // Validate the entity is an order.
            if (entity.GetType() != typeof(Sage.Accounting.SOP.SOPOrder))
                throw new System.ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.SOP.SOPOrder but got {0}", entity.GetType()));

            try
            {
                // Set the changelist entity to null to start with.
                ERPData changeList = null;

                // Cast the generic object to an order
                Sage.Accounting.SOP.SOPOrder order = entity as Sage.Accounting.SOP.SOPOrder;

                // No changelist if its an invalid document no
                if (order != null && order.DocumentNo.Length >= 3 &&
                    order.DocumentNo.Substring(0, 3) != "TBA")
                {
                    // The OpLock bytes become the change token for this order, so an unchanged
                    // order yields the same token on every sync.
                    string opLock = ConversionHelper.ByteArrayToString(order.OpLock);
                    changeList = new ERPData(opLock, ERPChangeTypeEnum.ChangeCreateUpdate);

                    // Add all of the changes from the entity
                    AddChangesToChangeList(order, changeList, lastIdentity);

                    // Other additional columns defined in the configuration class are added.
                    ProcessAdditionalFields(order, changeList, this.EntityName);

                    Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrder.ProcessEntity complete."));
                }

                return changeList;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.SOPOrder.ProcessEntity: {0}", ex.Message), ex);
                // Rethrowing with "throw ex" resets the stack trace to this method; the logged
                // exception above still holds the original trace.
                throw ex;
            }
        }

        /// <summary>
        /// Adds the order-only payment and credit flags after the fields added by the base class.
        /// Dictionary.Add throws if the base has already added a key with one of these names.
        /// </summary>
        protected override void AddChangesToChangeList(Accounting.SOP.SOPOrderReturn entity, ERPData erpData,
            string lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrder.AddChangesToChangeList({0})", entity));
            if (entity == null)
                throw new System.ArgumentNullException("entity", "Cannot process a Null SOPOrderReturn Entity");

            // Validate the entity is an order.
            if (entity.GetType() != typeof(Sage.Accounting.SOP.SOPOrder))
                throw new System.ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.SOP.SOPOrder but got {0}", entity.GetType()));

            if (erpData == null)
                throw new System.ArgumentNullException("erpData", "Cannot process a Null ERPData.");
            // The parameter name given here is "erpData", not "lastIdentity", so the exception
            // names the wrong argument.
            if (lastIdentity == null)
                throw new System.ArgumentNullException("erpData", "Cannot process a Null lastIdentity.");

            try
            {

                // The base entries go in first, so the order-specific keys must stay distinct from
                // every key the base adds.
                base.AddChangesToChangeList(entity, erpData, lastIdentity);

                Accounting.SOP.SOPOrder saveEntity = (entity as Sage.Accounting.SOP.SOPOrder);

                //add specific ordering elements
                erpData.DataList.Add(CHANGE_CANFULLPAYMENTBEMADE, saveEntity.CanFullPaymentBeMade);
                erpData.DataList.Add(CHANGE_CANPARTPAYMENTBEMADE, saveEntity.CanPartPaymentBeMade);
                erpData.DataList.Add(CHANGE_ISCREDITLIMITEXCEEDED, saveEntity.IsCreditLimitExceeded);
                erpData.DataList.Add(CHANGE_PAYMENTMETHODSTATUS, saveEntity.PaymentMethodStatus);

                Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrder.AddChangesToChangeList complete."));   

            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.SOPOrder.AddChangesToChangeList: {0}", ex.Message), ex);
                throw ex;
            }

        }

        /// <summary>
        /// Entity name used by the global Sage Data Wrapper.
        /// </summary>
        protected override string EntityName
        {
            get { return "Order"; }
        }

        /// <summary>
        /// Process a list of line items, return a list of dictionaries.
        /// </summary>
        /// <returns>The line item changes, or null when no items were supplied.</returns>
        private List<DataChange> ProcessLineItems(Dictionary<string, object> data, bool bIsOrder)
        {
            string thisMethod = "Sage.Web.Services.DataObjects.SOPOrder.ProcessLineItems";
            Logger.Debug(string.Format("{0}({1})", thisMethod, data));

            try
            {
                List<DataChange> changeList;
                if (bIsOrder)
                {
                    if (data.ContainsKey(OrderQuote.CHANGE_ORDERITEMS) == true)
                        changeList = data[OrderQuote.CHANGE_ORDERITEMS] as List<DataChange>;
                    else
                        changeList = new List<DataChange>();
                }
                else
                {
                    if (data.ContainsKey(OrderQuote.CHANGE_QUOTEITEMS) == true)
                        changeList = data[OrderQuote.CHANGE_QUOTEITEMS] as List<DataChange>;
                    else
                        changeList = new List<DataChange>();
                }                
                List<DataChange> lineItemsList = null;

                // A missing key, an empty list, or a value that is not a List of DataChange all
                // return null here rather than throwing.
                if (changeList == null || changeList.Count < 1)
                {
                    return lineItemsList;
                }                

                if (bIsOrder)
                {
                    if (changeList[0].ChangeList.ContainsKey(OrderQuote.CHANGE_ORDERITEMS) == true)
                        lineItemsList = changeList[0].ChangeList[OrderQuote.CHANGE_ORDERITEMS] as List<DataChange>;
                    else
                        lineItemsList = new List<DataChange>();
                }
                else
                {
                    if (changeList[0].ChangeList.ContainsKey(OrderQuote.CHANGE_QUOTEITEMS) == true)
                        lineItemsList = changeList[0].ChangeList[OrderQuote.CHANGE_QUOTEITEMS] as List<DataChange>;
                    else
                        lineItemsList = new List<DataChange>();
                }

                // Reached only when the nested key exists but its value is not a List of
                // DataChange; a missing nested key gives an empty list instead.
                if (lineItemsList == null)
                {
                    string errorMessage = string.Format("The specified line items list has no entries.");
                    Logger.Error(errorMessage);
                    throw new Exception(errorMessage);
                }

                Logger.Debug(string.Format("{0} complete.", thisMethod));
                return lineItemsList;
            }
            catch (Exception ex)
            {
                string errorMessage = String.Format("Exception in {0}: {1}", thisMethod, ex.Message);
                Logger.Error(errorMessage);
                // The rethrown exception carries only the message, so the original type and stack
                // trace are lost to callers.
                throw new Exception(errorMessage);
            }
        }
           

        /// <summary>
        /// Create an order based on the details supplied
        /// </summary>
        /// <param name="change">certain properties of the Order that you want to set.  
        /// This list will enumerate all the keys and values that have been
        /// placed into the dictionary and then set them accondingly.
        /// </param>
        /// <param name="foreignID">Optional parameter that allows the calling application
        /// to specify a unique identifier in the foreign application</param>
        /// <returns>A SimplerERPResult object</returns>
        public override ERPTransactionResult Create(DataChange change, string foreignID)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrder.Create({0}, {1})", change, foreignID));
            // Validate the incoming parameters.
            if (change == null)
                throw new ArgumentNullException("detailsToUpdate");
            if (foreignID == null)
                throw new ArgumentNullException("foreignID");
            if (foreignID.Length < 1)
                throw new ArgumentException("Parameter must be specified.", "foreignID");

            ERPData data = null;
            ERPTransactionResult createResult = null; 

            try
            {

                data = new ERPData();

                // Copy all the changes in the change over to the erpdata
                foreach (KeyValuePair<string, object> kvp in change.ChangeList)
                    data.DataList.Add(kvp.Key, kvp.Value);

                // Create the order
                createResult = OrderQuoteUtilities.CreateOrderQuote(data, true);

                // On success the Message holds the new document number, which is used below to
                // load the order back from the store.
                createResult.Name = change.Entity;
                // Set the foreign id.
                createResult.ForeignID = change.ForeignID;

                if (createResult.Status == ERPTransactionStatusEnum.Success)
                {
                    // Get the orderobject, which will have the primarykey needed to setup the
                    // erpid.
                    Sage.Accounting.SOP.SOPOrder orderObject = GetSOPOrderObject(createResult.Message) as Sage.Accounting.SOP.SOPOrder;

                    // Update the erp id
                    if (orderObject != null)
                    {
                        createResult.ERPID = orderObject.PrimaryKey.Value.ToString();

                        //Deal with lineitems
                        List<DataChange> lineItems = ProcessLineItems(data.DataList, true);

                        // Result lines are paired with request line items by position, so the i-th
                        // order line must come from the i-th supplied item. If ProcessLineItems
                        // returns null, or fewer items than the order has lines, the lookup here
                        // throws and the catch below turns the result into a failure.
                        for (int i = 0; i < orderObject.Lines.Count; i++)
                        {
                            Sage.Accounting.SOP.SOPOrderReturnLine line = orderObject.Lines[i];
                            ERPTransactionResult item = new ERPTransactionResult();
                            item.Action = ERPTransactionActionEnum.Created;
                            item.ForeignID = lineItems[i].ForeignID;                            
                            item.ERPID = line.PrimaryKey.Value.ToString();
                            item.Message = line.LineDescription;
                            item.Name = lineItems[i].Entity;
                            item.Status = ERPTransactionStatusEnum.Success;

                            createResult.AddSubResult(item);
                        }
                    }
                }
                Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrder.Create called successfully."));

            }
            catch (System.Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.SOPOrder.Create: {0}", ex.Message), ex);
                // Once a result exists, a later failure is reported as a Failed result with the
                // exception message instead of being thrown; a failure before that point is
                // rethrown.
                if (createResult != null)
                {
                    //transaction has failed to happen, let's set the result object
                    createResult.Status = ERPTransactionStatusEnum.UnrecoverableError;
                    createResult.Message = ex.Message;
                    return createResult;
                }
                throw ex;
            }
            return createResult;
        }

        /// <summary>
        /// Update just places the opLock value
        /// </summary>
        /// <param name="dataChange">Certain properties of the order entity can be updated. 
        /// Only the opLock field can be updated at this point in time.
        /// </param>
        /// <returns>A successful result describing the change.</returns>
        public override ERPTransactionResult Update(DataChange dataChange)
        {
            string thisMethod = "Sage.Web.Services.DataObjects.SOPOrder.Update";
            Logger.Debug(string.Format("{0}({1})", thisMethod, dataChange));

            // Validate the incoming parameters.
            if (dataChange == null)
                throw new ArgumentNullException("dataChange");

            /*
             * This is just a stub because there is no real way of updating an order atm.
             */
            try
            {
                // Create a new result
                ERPTransactionResult opResult = new ERPTransactionResult();

                // Set the properties
                opResult.Action = dataChange.ChangeType;
                opResult.ForeignID = dataChange.ForeignID;
                opResult.ERPID = dataChange.LocalID;
                opResult.Name = dataChange.Entity;
                opResult.Status = ERPTransactionStatusEnum.Success;

                Logger.Debug(string.Format("{0} called successfully.", thisMethod));

                // Return the result
                return opResult;
            }
            catch (System.Exception ex)
            {
                Logger.Error(string.Format("Error in {0}: {1}", thisMethod, ex.Message), ex);
                throw ex;
            }
        }

        /// <summary>
        /// This method should not be used for Orders. Orders are deleted using the 
        /// OrderQuoteUtilities  
        /// Delete not supported.
        /// </summary>
        /// <param name="detailsToDelete">Order properties that need to be removed.</param>
        /// <returns>A SimplerResult object indicating the outcome of the order methods.</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {

            // Always throws.
            throw new NotImplementedException("SOPQuotes are created, updated and deleted using the OrderQuoteUtilities class.");
        }

        /// <summary>
        /// Check to see if an order exists based on the document number
        /// </summary>
        /// <param name="detailsToCheck">A string that is expected to contain the document nmumber
        /// of an order.</param>
        /// <returns>True if order is found.</returns>
        public override bool Exists(string detailsToCheck)
        {
            // An order counts as found whenever the lookup by document number returns at least one
            // row.
            if (GetSOPOrderObject(detailsToCheck) == null)
                return false;

            return true;
        }

        /// <summary>
        /// Retrieves a SOPOrder object based on the Document Number
        /// </summary>
        /// <param name="documentNo">Document number of an order </param>
        /// <returns>An SOPOrder object</returns>
        public object GetSOPOrderObject(string documentNo)
        {
            // Create filters
            Sage.Accounting.SOP.SOPOrders coll = new Sage.Accounting.SOP.SOPOrders();

            coll.Query.Filters.Add(new Sage.ObjectStore.Filter("DocumentNo", documentNo));
            coll.Find();

            // When several orders share a document number, only the first in collection order is
            // returned.
            if (coll.Count == 0)
                return null;
            else
                return coll.First;

        }

        #endregion
    }
}
