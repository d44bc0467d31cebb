namespace Sage.Web.Services.DataObjects
{
    using System;
    using System.Web;
    using System.Xml.Serialization;
    using Sage.ObjectStore;
    using Sage.Accounting.Stock;
    using Sage.Accounting.SystemManager;
    using Sage.Accounting.Integration.CRM;
    using Sage.Accounting.PriceBook;
    using Sage.Web.Services.Framework;

    using SysManager = Sage.Accounting.SystemManager;
        
    /// <summary>
    /// Read-only wrapper that emits financial currencies as insert change sets with key, core rate
    /// and euro-zone flag. Paging comes from the base class.
    /// </summary>
    public class Currency : CyraliaDataWrapper
    {
        public override String DeleteLogEntityName
        {
            get
            {
                return DeleteLog.DELMSG_FINANCIALCURRENCY;
            }
        }
        public override PersistentObjectCollection EntityCollection
        {
            get
            {
                return SysManager.FinancialCurrenciesFactory.Factory.CreateNew();
            }
        }
        public override String FIELD_OPLOCK
        {
            get
            {
                return "OpLock";
            }
        }

        /// <summary>
        /// Creates a new CyraliaDataObject
        /// </summary>
        /// <param name="detailsToCreate">The details of the CyraliaDataObject to create</param>
        /// <param name="foreignID">the identity of the current entry in the CRM system</param>
        public override ERPTransactionResult Create(DataChange detailsToCreate, String foreignID)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Updates an existing CyraliaDataObject
        /// </summary>
        /// <param name="detailsToUpdate">The details of the CyraliaDataObject to create</param>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Deletes an CyraliaDataObject
        /// </summary>
        /// <param name="detailsToDelete">The details of the CyraliaDataObject to delete</param>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Process the entity and return the values for the processed entity.
        /// </summary>
        /// <param name="entity">The object to be processed.</param>
        /// <param name="lastIdentity">The identity of the last processed object.</param>
        /// <returns>Returns a dictionary of the processed data.</returns>
        override public ERPData ProcessEntity(object entity, String lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Currency.ProcessEntity({0})", entity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }
            // Checks the exact type, so a subclass of FinancialCurrency is rejected too.
            if (entity.GetType() != typeof(SysManager.FinancialCurrency))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.SystemManager.FinancialCurrency but got {0}", entity.GetType()));
            }

            try
            {
                SysManager.FinancialCurrency Currency = (entity as SysManager.FinancialCurrency);

                // The record's OpLock, as a string, is the token used as the paging cursor for the
                // next request.
                String Identity = ConversionHelper.ByteArrayToString(Currency.OpLock);
                ERPData data = new ERPData(Identity, ERPChangeTypeEnum.ChangeCreateUpdate);

                data.DataList.Add(CHANGE_PRIMARYKEY, Currency.PrimaryKey.Value.ToString());
                // The rate and the euro-zone flag are sent as their ToString text, so the format
                // follows the current culture.
                data.DataList.Add(CHANGE_RATE, Currency.CoreCurrencyRate.ToString());
                data.DataList.Add(CHANGE_EU, Currency.EuroZoneMember.ToString());

                base.ProcessAdditionalFields(Currency, data, EntityName);

                Logger.Debug("Sage.Web.Services.DataObjects.Currency.ProcessEntity complete.");
                return data;
            }
            catch (Exception exception)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.Currency.ProcessEntity: {0}",exception.Message), exception);
                // Rethrowing with "throw exception" replaces the original stack trace with this
                // frame. Only the log line above keeps the full trace.
                throw exception;
            }
        }

        /// <summary>
        /// A string representation of the entity name.
        /// </summary>
        protected override String EntityName
        {
            get
            {
                return "Currency";
            }
        }

        #region Changes 

        /// <summary>
        /// Primary key for the Currency
        /// </summary>
        public static String CHANGE_PRIMARYKEY = "PrimaryKey";
        
        /// <summary>
        /// Rate for the Currency
        /// </summary>
        public static String CHANGE_RATE = "Rate";
        
        /// <summary>
        /// EU for the Currency
        /// </summary>
        public static String CHANGE_EU = "EU";

        #endregion

    }
}
