using System;
using Sage.ObjectStore;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.TaxModule;
using Sage.Common.DataAccess;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Represents a class that implements the Sage Data Object
    /// </summary>
    public class TaxRate : CyraliaDataWrapper
    {
        /// <summary>
        /// Represents the name of the configuration file to obtain
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.TaxRate.xml";

        #region Change list field definitions

        /// <summary>
        /// Odering field that identifies the primary key of a SData entity
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// Odering field that identifies the code of a SData entity
        /// </summary>
        public static string CHANGE_CODE = "Code";

        /// <summary>
        /// Odering field that identifies the name of a SData entity
        /// </summary>
        public static string CHANGE_NAME = "Name";

        /// <summary>
        /// SData field that identifies the rate of Tax
        /// </summary>
        public static string CHANGE_RATE = "Rate";

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor for the Tax Rate object.
        /// </summary>
        public TaxRate() : base() { }
        #endregion


        /// <summary>
        /// Overridden property relating to the entity name for the deletion logs.
        /// </summary>
        public override string DeleteLogEntityName
        {
            get { return DeleteLog.DELMSG_TAXCODE; }
        }

        /// <summary>
        /// Get the collection object for the TaxRates
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            // Tax rates are listed through the TaxCodes collection, so each row synced is a tax
            // code.
            get { return TaxCodesFactory.Factory.CreateNew(); }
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


        /// <summary>
        /// Tax Rate's are based on a code and we only want the rate from the Sage 200 Parameter.
        /// This method finds the single tax code that uses the given tax rate.
        /// </summary>
        /// <param name="primaryKey">The identifier of the tax rate.</param>
        /// <returns>The matching tax code, or null when none or more than one is found.</returns>
        public TaxCode GetTaxCode(short primaryKey)
        {
            TaxCodes taxRates = null;

            try
            {
                taxRates = TaxCodesFactory.Factory.CreateNew();
                // The filter matches on the tax rate ID, not on the code's own key.
                taxRates.Query.Filters.Add(new Filter("SYSTaxRateID", Common.Data.FilterOperator.Equals,
                    primaryKey));
                taxRates.Find();

                if (taxRates.IsEmpty)
                    return null;

                //the Rate is being used multiple times within the system
                if (taxRates.Count > 1)
                    return null;

                return taxRates.First;
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Create is not supported for Tax Rate items. They are read only.
        /// </summary>
        /// <param name="detailsToCreate">The properties that require updating</param>
        /// <param name="foreignID">Optional parameter that allows the calling application
        /// to specify a unique identifier in the foreign application</param>
        /// <returns>A SimplerERPResult object </returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Update not supported as these objects are read only in Sage 200.
        /// </summary>
        /// <param name="detailsToUpdate">The properties that require updating</param>
        /// <returns>A SimplerERPResult object</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Delete not supported as these objects are read only in Sage 200.
        /// </summary>
        /// <param name="detailsToDelete">The properties that require updating</param>
        /// <returns>A SimplerERPResult object </returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new System.Exception("Not implemented, this entity is read only.");
        }

        /// <summary>
        /// Overidden mehtod accepts a TaxRate entity and provides additional SData elements for specifically relating to TaxRates.
        /// </summary>
        /// <param name="entity">
        /// TaxRate entity that will have SData elements created for.
        /// </param>
        /// <param name="lastIdentity">
        /// Last Delete Log Identity value
        /// </param>
        /// <returns>
        /// The SData elements created from the TaxRate entity.
        /// </returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.TaxRate.ProcessEntity({0})", entity));
            // Validate the parameters is not null.
            if (entity == null)
                throw new System.ArgumentNullException("entity", "Cannot process a Null Product Group Entity");

            // Validate the entity is a tax code.
            if (entity.GetType() != typeof(TaxCode))
                throw new System.ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.TaxModule.TaxCode but got {0}", entity.GetType()));

            try
            {
                TaxCode taxCode = entity as TaxCode;
                
                string opLock = ConversionHelper.ByteArrayToString(taxCode.OpLock);
                ERPData data = new ERPData(opLock, ERPChangeTypeEnum.ChangeCreateUpdate);

                // The primary key sent out is the code's SYSTaxRate value rather than the key of
                // the tax code record, so two codes sharing one rate also share this key.
                data.DataList.Add(CHANGE_PRIMARYKEY, taxCode.SYSTaxRate.ToString());
                data.DataList.Add(CHANGE_CODE, taxCode.Code);
                // Name is filled from CodeAndName, so it carries the code as well as the name.
                data.DataList.Add(CHANGE_NAME, taxCode.CodeAndName);
                data.DataList.Add(CHANGE_RATE, taxCode.Rate);

                // Other additional columns defined in the configuration class are added.
                ProcessAdditionalFields(taxCode, data, this.EntityName);
                Logger.Debug(string.Format("Sage.Web.Services.DataObjects.TaxRate.ProcessEntity complete."));
                return data;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.TaxRate.ProcessEntity: {0}", ex.Message), ex);
                throw ex;
            }
        }
        /// <summary>
        /// Entity name used by the global Sage Data Wrapper.
        /// </summary>
        protected override string EntityName
        {
            get { return "TaxRate"; }
        }
    }
}
