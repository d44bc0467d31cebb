/*
 * Read-only wrapper that exposes price bands to the change feed through the base class's paging.
 * It supplies a fresh price band collection filtered on its OpLock column, the price-band
 * delete-log name and the embedded PriceBand configuration resource. ProcessEntity maps each band
 * to its primary key, name, description and standard-band flag, plus any extension fields. Create,
 * Update and Delete throw, so no incoming change is written.
 */
using System;
using Sage.ObjectStore;
using Sage.Common.Data;
using Sage.Accounting.Integration.CRM;
using Sage.Web.Services.Framework;
using Sage.Common.DataAccess;
using Sage.Accounting.PriceBook;


namespace Sage.Web.Services.DataObjects
{
    public class PriceBands : CyraliaDataWrapper
    {
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.PriceBand.xml";

        public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        public static string CHANGE_NAME = "Name";
        public static string CHANGE_DESCRIPTION = "Description";
        public static string CHANGE_ISSTANDARDBAND = "IsStandardBand";

        public override string DeleteLogEntityName
        {
            get
            {
                return DeleteLog.DELMSG_PRICEBAND;
            }
        }

        public override PersistentObjectCollection EntityCollection
        {
            get
            {
                // A new collection on each get, because the base class adds filters and paging to
                // its query.
                return new Sage.Accounting.PriceBook.PriceBands();
            }
        }

        public override string FIELD_OPLOCK
        {
            get { return "OpLock"; }
        }


        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        /// <summary>
        /// Returns the primary key value of the collection's first band, for places where any band
        /// will do. Errors, including the case where no band exists, are logged and rethrown
        /// unchanged.
        /// </summary>
        public Object GetAnyPriceBandPrimaryKey()
        {
            Logger.GetLogger().Debug(String.Format("()"));

            PriceBand priceBand = null;
            Object result = null;

            try
            {
                Sage.Accounting.PriceBook.PriceBands pbs = new Sage.Accounting.PriceBook.PriceBands();
                priceBand = pbs.First;
                if (priceBand == null)
                {
                    throw new Exception("No Price bands are defined.");
                }
                result = priceBand.PrimaryKey.Value;

                Logger.GetLogger().Debug(String.Format("Complete."));
                return result;
            }
            catch (Exception e)
            {
                Logger.GetLogger().Error(e.Message);
                throw;
            }
        }

        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }

        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("Not implemented, this entity is read only.");
        }


        /// <summary>
        /// The exact runtime type is checked, so a subclass of PriceBand is rejected. The identity
        /// is the band's OpLock as a string, the same token form the base class compares against.
        /// </summary>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Logger.Debug(String.Format("Sage.Web.Services.DataObjects.PriceBands.ProcessEntity({0})", entity));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }
            if (entity.GetType() != typeof(PriceBand))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.PriceBook.PriceBand but got {0}", entity.GetType()));
            }

            try
            {
                PriceBand priceBand = entity as PriceBand;

                string identity = ConversionHelper.ByteArrayToString(priceBand.OpLock);
                ERPData changes = new ERPData(identity, ERPChangeTypeEnum.ChangeCreateUpdate);

                changes.DataList.Add(CHANGE_PRIMARYKEY, priceBand.PrimaryKey.Value);
                changes.DataList.Add(CHANGE_NAME, priceBand.Name);
                changes.DataList.Add(CHANGE_DESCRIPTION, priceBand.Description);
                changes.DataList.Add(CHANGE_ISSTANDARDBAND, priceBand.ThisIsTheStandardBand);

                // EntityName is PriceBand here, so any extension fields registered for it are
                // added after the fixed ones.
                ProcessAdditionalFields(priceBand, changes, EntityName);

                Logger.Debug("Sage.Web.Services.DataObjects.PriceBands.ProcessEntity complete.");
                return changes;
            }
            catch (Exception ex)
            {
                Logger.Error(String.Format("Error in Sage.Web.Services.DataObjects.PriceBands.ProcessEntity: {0}", ex.Message), ex);
                throw ex;
            }
        }

        protected override string EntityName
        {
            get
            {
                return "PriceBand";
            }
        }
    }
}
