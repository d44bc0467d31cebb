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
    /// Read-only wrapper that emits country codes as insert change sets. It pages by itself through
    /// OpLock instead of using the base paging.
    /// </summary>
    public class CountryCode : CyraliaDataWrapper
    {
        private static String CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.CountryCode.xml";

        #region Changes 

        /// <summary>
        /// Primary key for the CountryCode
        /// </summary>
        public static String CHANGE_PRIMARYKEY = "PrimaryKey";
        
        /// <summary>
        /// Code for the CountryCode
        /// </summary>
        public static String CHANGE_CODE = "Code";
        
        /// <summary>
        /// Name for the CountryCode
        /// </summary>
        public static String CHANGE_NAME = "Name";

        #endregion

        public override String DeleteLogEntityName
        {
            get
            {
                return DeleteLog.DELMSG_COUNTRYCODE;
            }
        }
        public override PersistentObjectCollection EntityCollection
        {
            get
            {
                return SysManager.CountryCodesFactory.Factory.CreateNew();
            }
        }
        public override String FIELD_OPLOCK
        {
            get
            {
                return "OpLock";
            }
        }

        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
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
        /// Gets all the created and updated Cyralia Record;
        /// </summary>
        /// <returns>A Collection of ERPData containing all the created and updated records</returns>
        protected override ERPDataList GetCreatedAndUpdated(CyraliaApplication application, String lastIdentity)
        {

            ERPDataList changes = new ERPDataList();
            SysManager.CountryCodes CountryCodeCollection = SysManager.CountryCodesFactory.Factory.CreateNew();

            // Only rows changed since lastIdentity are picked up. Sorting by ascending OpLock
            // makes the last row in a page the next cursor.
            CountryCodeCollection.Query.Filters.Add(new Filter("OpLock", Sage.Common.Data.FilterOperator.GreaterThan, ConversionHelper.StringToByteArray(lastIdentity)));
            CountryCodeCollection.Query.Sorts.Add(new Sage.ObjectStore.Sort("OpLock", true));
           
            CountryCodeCollection.Find();

            for (int i = 0; i < CountryCodeCollection.Count; i++)
            {
                // Stops after MaxRecords rows. The rest are picked up on a later call, starting
                // from the last token.
                if (changes.DataList.Count >= MaxRecords)
                {
                    break;
                }

                SysManager.CountryCode CountryCode = (CountryCodeCollection[i] as SysManager.CountryCode);
                                    
                ERPData data = this.ProcessEntity(CountryCode, lastIdentity);
                changes.DataList.Add(data);
            }


            // AtEnd is false only when more rows matched than MaxRecords. For example, with
            // MaxRecords 100, exactly 100 matches gives AtEnd true.
            if (CountryCodeCollection.Count > MaxRecords)
            {
                changes.AtEnd = false;
            }
            else
            {
                changes.AtEnd = true;
            }
            return changes;
        }

        /// <summary>
        /// Process the entity and return the values for the processed entity.
        /// </summary>
        /// <param name="entity">The object to be processed.</param>
        /// <param name="lastIdentity">The identity of the last processed object.</param>
        /// <returns>Returns a dictionary of the processed data.</returns>
        override public ERPData ProcessEntity(object entity, String lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.CountryCode.ProcessEntity({0})", entity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }
            // Checks the exact type, so a subclass of CountryCode is rejected too.
            if (entity.GetType() != typeof(SysManager.CountryCode))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.SystemManager.CountryCode but got {0}", entity.GetType()));
            }

            try
            {
                SysManager.CountryCode CountryCode = (entity as SysManager.CountryCode);

                String Identity = ConversionHelper.ByteArrayToString(CountryCode.OpLock);
                ERPData data = new ERPData(Identity, ERPChangeTypeEnum.ChangeCreateUpdate);

                data.DataList.Add(CHANGE_PRIMARYKEY, CountryCode.PrimaryKey.Value.ToString());
                // Code and Name are added as they are, without a null check.
                data.DataList.Add(CHANGE_CODE, CountryCode.Code);
                data.DataList.Add(CHANGE_NAME, CountryCode.Name);

                base.ProcessAdditionalFields(CountryCode, data, EntityName);

                Logger.Debug("Sage.Web.Services.DataObjects.CountryCode.ProcessEntity complete.");
                return data;
            }
            catch (Exception exception)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.CountryCode.ProcessEntity: {0}", exception.Message), exception);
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
                return "CountryCode";
            }
        }
    }
}
