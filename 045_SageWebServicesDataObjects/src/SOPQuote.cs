using System;
using System.Collections.Generic;

using Sage.ObjectStore;

using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Accounting.TradeLedger;

using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// SOPQuote data wrapper.
    /// </summary>
    public class SOPQuote : SOPOrderQuote
    {
        /// <summary>
        /// The name of the Data Object Configuration File.
        /// </summary>
        private static string CONFIGURATIONFILENAME = @"Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.Quote.xml";

        /// <summary>
        /// Key under which AddChangesToChangeList adds the quote's CRM account, next to the keys
        /// the base class adds.
        /// </summary>
        public static string CHANGE_CRMACCOUNT = "CRMAccount";


        #region Constructor
        /// <summary>
        /// Holds no state of its own; the query configuration comes from ConfigurationFileName and
        /// EntityName.
        /// </summary>
        public SOPQuote()
            : base()
        {
        }
        #endregion

        #region Methods
        /// <summary>
        /// Creates a quote using the information from the given change information.
        /// </summary>
        /// <param name="change">The information about the creation to process.</param>
        /// <param name="foreignID">Foreign identifier that will be stored and provided for subsequent entity operations.</param>
        /// <returns>ERP identifier for the created order value.</returns>
        public override ERPTransactionResult Create(DataChange change, string foreignID)
        {

            // Logged before the checks, so a call that is about to be rejected still appears in
            // the debug log.
            Logger.Debug(String.Format("Sage.Web.Services.DataObjects.SOPQuote.Create({0}, {1})", change, foreignID));

            // The exception names "detailsToUpdate" rather than "change", so callers matching on
            // ParamName must use that string.
            if (change == null)
            {
                throw new ArgumentNullException("detailsToUpdate");
            }

            if (foreignID == null)
            {
                throw new ArgumentNullException("foreignID");
            }

            // An empty foreign ID is rejected as well as a null one, because the result is linked
            // back to the caller by this identifier.
            if (foreignID.Length < 1)
            {
                throw new ArgumentException("Parameter must be specified.", "foreignID");
            }

            try
            {
                // Setup the dictionary list.
                Framework.ERPData OrderDetailsToCreate = new Framework.ERPData();
                // Dictionary Add throws on a duplicate key; the ChangeList keys are copied one by
                // one in the order they are enumerated.
                foreach (KeyValuePair<string, object> kv in change.ChangeList)
                {
                    OrderDetailsToCreate.DataList.Add(kv.Key, kv.Value);
                }

                // Create the order.
                ERPTransactionResult ret = OrderQuoteUtilities.CreateOrderQuote(OrderDetailsToCreate, false);
                // The result takes its Name and ForeignID from the change itself, not from the
                // foreignID argument.
                ret.Name = change.Entity;
                ret.ForeignID = change.ForeignID;

                // This message and the error message below name SOPOrder, so search the log for
                // that text when tracing quote creation.
                Logger.Debug("Sage.Web.Services.DataObjects.SOPOrder.Create called successfully.");

                // Return the internal "key" to the order.
                return ret;
            }
            catch (Exception e)
            {
                // Log and rethrow the error.
                Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.SOPOrder.Create: {0}", e.Message), e);
                // "throw e" resets the stack trace; the original trace survives only in the logged
                // exception.
                throw e;
            }
        }
        /// <summary>
        /// Updates an SOP Quote using the information from the given change information.
        /// </summary>
        /// <param name="detailsToUpdate">The information about the update to process.</param>
        /// <returns>ERP identifier for the created order value.</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Updates always fail here; callers have to go through OrderQuoteUtilities instead.
            throw new NotImplementedException("SOPQuotes are created, updated and deleted using the OrderQuoteUtilities class.");
        }
        /// <summary>
        /// Deletes a quote using the information from the given change value.
        /// </summary>
        /// <param name="detailsToDelete">Change-value containing the information about what is to be deleted.</param>
        /// <returns>Identifier for the entity deleted and any error conditions got from the creation.</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new NotImplementedException("SOPQuotes are created, updated and deleted using the OrderQuoteUtilities class.");
        }
        /// <summary>
        /// Gets the name of the entity that should be recorded in the delete log.
        /// </summary>
        public override string DeleteLogEntityName
        {
            get
            {
                // This name must match the name that readers of the delete log look up, so a
                // change here separates new entries from older ones.
                return "Cyralia.SOPQuote";
            }
        }
        /// <summary>
        /// Returns the quote collection
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            get
            {
                // Every call returns a new, empty collection, so callers cannot share filters or
                // results through it.
                return new Sage.Accounting.SOP.SOPQuotes();
            }
        }
        /// <summary>
        /// oplock field name
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get
            {
                return "OpLock";
            }
        }
        /// <summary>
        /// Get the Object represented by this data wrapper, based on the document number given.
        /// </summary>
        /// <param name="documentNo"></param>
        /// <returns></returns>
        public object GetSOPQuoteObject(string documentNo)
        {
            Sage.Accounting.SOP.SOPQuotes orders = new Sage.Accounting.SOP.SOPQuotes();
            // This is an exact match on DocumentNo; a null or empty number is passed to the filter
            // unchanged.
            orders.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            orders.Find();

            if (orders.Count == 0)
                return null;

            // If several quotes share the number, only the first one found is returned.
            return orders.First;
        }
        /// <summary>
        /// Does the Entity with the given details, exist against those on the database.
        /// </summary>
        /// <param name="detailsToCheck">Object containing the entity reference.</param>
        /// <returns>Does the Entity exist.</returns>
        public override bool Exists(string detailsToCheck)
        {
            // Existence is tested by document number, which fetches the whole quote rather than
            // counting rows.
            if (GetSOPQuoteObject(detailsToCheck) == null)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Get the data needed by the client to represent this entity.
        /// </summary>
        /// <param name="entity">The entity for which data is needed.</param>
        /// <param name="lastIdentity">The data that has been sent to the client.</param>
        /// <returns>A structure containing the data.</returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Sage.Web.Services.Framework.Logger.Debug(String.Format("Sage.Web.Services.DataObjects.SOPQuote.ProcessEntity({0})", entity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null SOPQuote Entity");
            }

            // This is an exact type check, so a subclass of SOPQuote is rejected as well.
            if (entity.GetType() != typeof(Sage.Accounting.SOP.SOPQuote))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.SOP.SOPQuote but got {0}", entity.GetType()));
            }

            try
            {
                ERPData myERPData = null;

                Sage.Accounting.SOP.SOPQuote ns = entity as Sage.Accounting.SOP.SOPQuote;
                // Returns null for a number shorter than 3 characters or one starting with "TBA",
                // so those quotes are never sent to clients.
                if ((ns != null) && (ns.DocumentNo.Length >= 3) && (ns.DocumentNo.Substring(0, 3) != "TBA"))
                {
                    // Get the oplock for the entity that has been processed.
                    string oplock = Sage.Web.Services.Framework.ConversionHelper.ByteArrayToString(ns.OpLock);

                    // The oplock string goes with the data so a later write can detect that the
                    // quote has changed since it was read.
                    myERPData = new ERPData(oplock, ERPChangeTypeEnum.ChangeCreateUpdate);

                    // Add all relevant changes for the quote to the ERPData object
                    AddChangesToChangeList(ns, myERPData, lastIdentity);

                    // Process any additional fields for the Quote
                    ProcessAdditionalFields(ns, myERPData, EntityName);

                    // ProcessAdditionalFields must run after the change list is built, so it sees
                    // all the keys added there.
                    Sage.Web.Services.Framework.Logger.Debug("Sage.Web.Services.DataObjects.SOPQuote.ProcessEntity complete.");

                }
                // Null here means "skip this entity", not an error.
                return myERPData;
            }
            catch (Exception e)
            {
                // Log and rethrow the error.
                Sage.Web.Services.Framework.Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.SOPQuote.ProcessEntity: {0}",
                    e.Message), e);
                throw e;
            }
        }

        /// <summary>
        /// Add changes to the change list.
        /// </summary>
        /// <param name="entity">The entity whose changes should be processed.</param>
        /// <param name="erpData">An ERPData object.</param>
        /// <param name="lastIdentity">The last identity.</param>
        protected void AddChangesToChangeList(Sage.Accounting.SOP.SOPQuote entity, ERPData erpData, string lastIdentity)
        {
            Sage.Web.Services.Framework.Logger.Debug(String.Format("Sage.Web.Services.DataObjects.SOPQuote.AddChangesToChangeList({0})",
                entity));

            if (entity == null)
            {
                // The messages name SOPOrderReturn and SOPOrder, but the check is for SOPQuote.
                throw new ArgumentNullException("entity", "Cannot process a Null SOPOrderReturn Entity");
            }

            if (entity.GetType() != typeof(Sage.Accounting.SOP.SOPQuote))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.SOP.SOPOrder but got {0}", entity.GetType()));
            }

            if (erpData == null)
            {
                throw new ArgumentNullException("erpData", "Cannot process a Null ERPData.");
            }

            // lastIdentity may be empty but not null.
            if (lastIdentity == null)
            {
                throw new ArgumentNullException("lastIdentity", "Cannot process a Null lastIdentity.");
            }

            try
            {
                // Use the base to get all the rest of the entities
                base.AddChangesToChangeList(entity, erpData, lastIdentity);

                // Must run after the base call; if the base already added a "CRMAccount" key, this
                // Add throws.
                erpData.DataList.Add(CHANGE_CRMACCOUNT, entity.CRMAccount);
                Sage.Web.Services.Framework.Logger.Debug("Sage.Web.Services.DataObjects.SOPQuote.AddChangesToChangeList complete");
            }
            catch (Exception e)
            {
                // Log and rethrow the error.
                Sage.Web.Services.Framework.Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.SOPQuote.AddChangesToChangeList: {0}", e.Message), e);

                throw e;
            }
        }

        #endregion

        /// <summary>
        /// Resource name of the XML file that configures this wrapper.
        /// </summary>
        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        protected override string EntityName
        {
            get { return "Quote"; }
        }
    }
}
