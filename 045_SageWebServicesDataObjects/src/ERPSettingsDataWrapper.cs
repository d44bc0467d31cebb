using System;
using Sage.Accounting.Integration.CRM;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Read-only wrapper for the order-processing, sales, purchase and stock settings. It reports
    /// at most one record, and only when one of their oplocks is newer than the token passed in.
    /// </summary>
    public class ERPSettingsDataWrapper : CyraliaDataWrapper
    {
        #region Members

        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.ERPSettings.xml";
        public static string CHANGE_SOPSETTINGID = "SOPSettingID";
        public static string CHANGE_ALLOWPROSPECTQUOTES = "AllowProspectQuotes";
        public static string CHANGE_PROSPECTQUOTEACCOUNTID = "ProspectQuoteAccountID";
        public static string CHANGE_AUTOGENERATECUSTOMERREF = "AutoGenerateCustomerRef";
        public static string CHANGE_AUTOGENERATESUPPLIERREF = "AutoGenerateSupplierRef";
        public static string CHANGE_DISPLAYMULTIPLELOCATIONS = "DisplayMultipleLocations";
        #endregion

        #region CyraliaWrapperBase Members

        /// <summary>
        /// Not used for this wrapper
        /// </summary>
        public override string DeleteLogEntityName
        {
            get { return null; }
        }
        /// <summary>
        /// Not used for this wrapper
        /// </summary>
        public override Sage.ObjectStore.PersistentObjectCollection EntityCollection
        {
            get { return null; }
        }

        /// <summary>
        /// Not used for this wrapper
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get { return null; }
        }

        protected override string ConfigurationFileName
        {
            get { return ERPSettingsDataWrapper.CONFIGURATIONFILENAME; }
        }

        /// <summary>
        /// Not Used for this wrapper
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="lastIdentity"></param>
        /// <returns></returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion

        #region CyraliaEntityHelperBase members

        /// <summary>
        /// Return the Created and Modified Entities - ERP Settings are not Created so returns Updated Settings
        /// </summary>
        /// <param name="application"></param>
        /// <param name="lastIdentity"></param>
        /// <returns></returns>
        protected override ERPDataList GetCreatedAndUpdated(CyraliaApplication application, string lastIdentity)
        {
            Logger.GetLogger().Debug(string.Format("({0}, {1})", application, lastIdentity));
            // Container for message details
            ERPData message = null;
            ERPDataList entities = null;

            Sage.Accounting.SOP.SOPLedger soPLedger = null;
            Sage.Accounting.SOP.SOPSetting SOPSetting = null;
            Sage.Accounting.SalesLedger.SalesLedger salesLedger = null;
            Sage.Accounting.PurchaseLedger.PurchaseLedger purchaseLedger = null;
            Sage.Accounting.Stock.StockLedger stockLedger = null;
            Sage.Accounting.Stock.StockSetting stockSetting = null;

            // These checks run before the try block, so bad arguments surface as
            // ArgumentNullException rather than the wrapped "Error retrieving ERP Settings"
            // exception.
            if (application == null)
                throw new ArgumentNullException("Application", "Cannot process a null application");

            if (string.IsNullOrEmpty(lastIdentity))
                throw new ArgumentNullException("lastIdentity", "Cannot process a null or empty last identity");

            try
            {
                bool sendUpdate = false;
                string oplock;
                byte[] lastToken;
                byte[] entityOplock;

                // Every object fetched here is disposed in the finally block, including the
                // settings taken from the ledgers. If a fetch fails, the later variables stay null
                // and are skipped there.
                soPLedger = Sage.Accounting.SOP.SOPLedgerFactory.Factory.Fetch();
                SOPSetting = soPLedger.Setting;
                salesLedger = Sage.Accounting.SalesLedger.SalesLedgerFactory.Factory.Fetch();
                purchaseLedger = Sage.Accounting.PurchaseLedger.PurchaseLedgerFactory.Factory.Fetch();
                stockLedger = Sage.Accounting.Stock.StockLedgerFactory.Factory.Fetch();
                stockSetting = stockLedger.Setting;

                // Set up the container for the retrieved entities
                entities = new ERPDataList();

                // default to setting opLock in case something goes wrong
                oplock = ConversionHelper.ByteArrayToString(SOPSetting.OpLock);
                
                #region Convert and verify the last token passed in

                // Any failure in this block, including a token that will not convert, forces a
                // full send. The reported token is then the order-processing oplock set above.
                try
                {
                    //Convert the oplock back to a byte array, store the last oplock, and create the container for the retrieved account
                    lastToken = new byte[8];
                    // The 8-byte array allocated above is discarded; lastToken is whatever the
                    // conversion returns.
                    lastToken = ConversionHelper.StringToByteArray(lastIdentity);

                    // Order-processing settings are checked first. If they are newer, the token
                    // already set from them is kept.
                    entityOplock = SOPSetting.OpLock;

                    //Compare the whole oplock array to see if the constants have been updated since the last token passed in.
                    sendUpdate = ConversionHelper.oplockGreaterThan(entityOplock, lastToken);

                    // Ledgers are checked in the order sales, purchase, stock, stopping at the
                    // first whose oplock beats the token. That oplock becomes the returned token,
                    // so a later ledger with a higher oplock can cause the same settings to be
                    // sent again on the next call.
                    if (!sendUpdate)
                    {
                        entityOplock = (byte[])salesLedger.Fields["OpLock"].Value;
                        if (ConversionHelper.oplockGreaterThan(entityOplock, lastToken))
                        {
                            sendUpdate = true;
                            oplock = ConversionHelper.ByteArrayToString(entityOplock);
                        }
                    }

                    if (!sendUpdate)
                    {
                        entityOplock = (byte[])purchaseLedger.Fields["OpLock"].Value;
                        if (ConversionHelper.oplockGreaterThan(entityOplock, lastToken))
                        {
                            sendUpdate = true;
                            oplock = ConversionHelper.ByteArrayToString(entityOplock);
                        }
                    }

                    if (!sendUpdate)
                    {
                        entityOplock = (byte[])stockLedger.Fields["OpLock"].Value;
                        if (ConversionHelper.oplockGreaterThan(entityOplock, lastToken))
                        {
                            sendUpdate = true;
                            oplock = ConversionHelper.ByteArrayToString(entityOplock);
                        }
                    }
                }
                catch
                {
                    //Means that the oplock conversion failed, which is bad so retrieve everything
                    sendUpdate = true;
                }
                #endregion

                // When nothing is newer, the list is returned empty rather than null.
                if (sendUpdate)
                {
                    // All six settings are sent whenever any one source has changed, not only the
                    // one that moved.
                    message = new ERPData(oplock, ERPChangeTypeEnum.ChangeCreateUpdate);

                    message.DataList.Add(CHANGE_SOPSETTINGID, SOPSetting.PrimaryKey.Value.ToString());
                    message.DataList.Add(CHANGE_ALLOWPROSPECTQUOTES, SOPSetting.AllowProspectQuotes);
                    message.DataList.Add(CHANGE_PROSPECTQUOTEACCOUNTID, SOPSetting.ProspectQuoteAccountDbKey.ToString());
                    message.DataList.Add(CHANGE_AUTOGENERATECUSTOMERREF, salesLedger.GenerateAccountReference);
                    message.DataList.Add(CHANGE_AUTOGENERATESUPPLIERREF, purchaseLedger.GenerateAccountReference);
                    message.DataList.Add(CHANGE_DISPLAYMULTIPLELOCATIONS, stockSetting.UseMultipleLocations);

                    // Additional fields are read from the order-processing settings only, under
                    // the "ERPSettings" entity name.
                    ProcessAdditionalFields(SOPSetting, message, EntityName);

                    entities.DataList.Add(message);      
                }

                Logger.GetLogger().Debug("Complete.");
                //Return the entities retrieved
                return entities;

            }
            catch (Exception ex)
            {
                // The error is logged and rethrown with this prefix and the original exception as
                // inner exception, so callers see one exception type.
                string formattedErrorString = string.Format("Error retrieving ERP Settings: {0}", ex.Message);
                Logger.GetLogger().Error(formattedErrorString, ex);
                throw new Exception(formattedErrorString, ex);
            }
            finally
            {
                // Settings taken from a ledger are disposed separately from the ledger itself.
                if (soPLedger != null)
                    soPLedger.Dispose();

                if (SOPSetting != null)
                    SOPSetting.Dispose();

                if (salesLedger != null)
                    salesLedger.Dispose();

                if (purchaseLedger != null)
                    purchaseLedger.Dispose();

                if (stockLedger != null)
                    stockLedger.Dispose();

                if (stockSetting != null)
                    stockSetting.Dispose();
            }
        }

        /// <summary>
        /// This entity does not support the Deletion of entities
        /// </summary>
        /// <param name="application"></param>
        /// <param name="lastToken"></param>
        /// <returns></returns>
        protected override ERPDataList GetDeleted(CyraliaApplication application, string lastToken)
        {
            // Deletions are never reported for settings; callers always get an empty list.
            return new ERPDataList();
        }

        protected override string EntityName
        {
            get { return "ERPSettings"; }
        }

        #endregion

        #region IEntityHelper implementation

        /// <summary>
        /// Create a new Entity - ERP Settings is not CRM updatable so raise an error.
        /// </summary>
        /// <param name="detailsToCreate"></param>
        /// <param name="foreignID"></param>
        /// <returns></returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Create, Update and Delete always log a warning and throw; changes from the CRM side
            // are not accepted for settings.
            Logger.Warn("GalleLixs.DataObjects.AccountType.Create - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Update an existing entity - ERP Settings is not CRM updatable so raise an error.
        /// </summary>
        /// <param name="detailsToUpdate"></param>
        /// <returns></returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            Logger.Warn("GalleLixs.DataObjects.AccountType.Update - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Delete an existing entity - ERP Settings is not CRM updatable so raise an error.
        /// </summary>
        /// <param name="detailsToDelete"></param>
        /// <returns></returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            Logger.Warn("GalleLixs.DataObjects.AccountType.Delete - This entity does not spport CRM->ERP changes.");
            throw new Exception("Not implemented, this entity is read only.");
        }

        #endregion
    }
}
