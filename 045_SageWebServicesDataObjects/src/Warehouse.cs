namespace Sage.Web.Services.DataObjects
{
    #region - USINGS -
    using System;
    using Sage.Accounting.Stock;
    using Sage.Common.DataAccess;
    using Sage.Common.Helper;
    using Sage.ObjectStore;
    using Sage.Web.Services.Framework;
    #endregion //USINGS

    /// <summary>
    /// Read-only wrapper that turns stock warehouses into change records for the CRM. Writes from
    /// the CRM side always throw.
    /// </summary>
    public class Warehouse : CyraliaDataWrapper
    {
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.Warehouse.xml";

        #region - CHANGE_ -
        /// <summary>
        /// Token ID
        /// </summary>
        public static string CHANGE_ID = "id";
        /// <summary>
        /// Key used to hold the primary key value
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        /// <summary>
        /// Key used to hold the name value
        /// </summary>
        public static string CHANGE_NAME = "Name";
        /// <summary>
        /// Key used to hold the description value
        /// </summary>
        public static string CHANGE_DESCRIPTION = "Description";

        /// <summary>
        /// Key used to hold the PostalName value
        /// </summary>
        public static string CHANGE_POSTALNAME = "PostalName";

        /// <summary>
        /// Key used to hold the PostCode value
        /// </summary>
        public static string CHANGE_POSTCODE = "PostCode";

        /// <summary>
        /// Key used to hold the AddressLine1 value
        /// </summary>
        public static string CHANGE_ADDRESSLINE1 = "AddressLine1";

        /// <summary>
        /// Key used to hold the AddressLine2 value
        /// </summary>
        public static string CHANGE_ADDRESSLINE2 = "AddressLine2";

        /// <summary>
        /// Key used to hold the AddressLine3 value
        /// </summary>
        public static string CHANGE_ADDRESSLINE3 = "AddressLine3";

        /// <summary>
        /// Key used to hold the AddressLine4 value
        /// </summary>
        public static string CHANGE_ADDRESSLINE4 = "AddressLine4";

        /// <summary>
        /// Key used to hold the City value
        /// </summary>
        public static string CHANGE_CITY = "City";

        /// <summary>
        /// Key used to hold the County value
        /// </summary>
        public static string CHANGE_COUNTY = "County";

        /// <summary>
        /// Key used to hold the Contact value
        /// </summary>
        public static string CHANGE_CONTACT = "Contact";

        /// <summary>
        /// Key used to hold the EMailAddress value
        /// </summary>
        public static string CHANGE_EMAILADDRESS = "EMailAddress";

        /// <summary>
        /// Key used to hold the TelephoneNumber value
        /// </summary>
        public static string CHANGE_TELEPHONENUMBER = "TelephoneNumber";

        /// <summary>
        /// Key used to hold the WarehouseType value
        /// </summary>
        public static string CHANGE_WAREHOUSETYPE = "WarehouseType";

        /// <summary>
        /// Key used to hold the Fax value
        /// </summary>
        public static string CHANGE_FAXNUMBER = "FaxNumber";

        #endregion //CHANGE_
        
        public override string DeleteLogEntityName
        {
            get { return "Warehouse"; }
        }        

        public override PersistentObjectCollection EntityCollection
        {
            // A new collection is returned on every read; the base class is expected to enumerate
            // it.
            get { return new Warehouses(); }
        }

        public override string FIELD_OPLOCK
        {
            get { return "OpLock"; }
        }
        protected override string ConfigurationFileName
        {
            get { return CONFIGURATIONFILENAME; }
        }

        #region - CRUD OPERATIONS -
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
        #endregion //CRUD OPERATIONS

        #region - Object processing -
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Warehouse.ProcessEntity({0})", entity));
            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Warehouse Entity");
            }

            //make sure type is right
            if (entity.GetType() != typeof(Sage.Accounting.Stock.Warehouse))
            {
                throw new ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.Stock.Warehouse but got {0}", entity.GetType()));
            }

            try
            {
                Sage.Accounting.Stock.Warehouse warehouse = entity as Sage.Accounting.Stock.Warehouse;
                // The op-lock bytes rendered as a string become the change token, so the token
                // changes whenever the warehouse row changes.
                string opLock = ConversionHelper.ByteArrayToString(warehouse.OpLock);
                ERPData foundData = new ERPData(
                    opLock,
                    ERPChangeTypeEnum.ChangeCreateUpdate);

                string warehousetype = EnumHelper.EnumToText(warehouse.WarehouseType);
                
                // The database key goes under "id", while PrimaryKey holds the warehouse's own
                // Warehouse value, not the database key.
                foundData.DataList.Add(Warehouse.CHANGE_ID, warehouse.PrimaryKey.Value);
                foundData.DataList.Add(Warehouse.CHANGE_PRIMARYKEY, warehouse.Warehouse);
                foundData.DataList.Add(Warehouse.CHANGE_NAME, warehouse.Name);
                foundData.DataList.Add(Warehouse.CHANGE_DESCRIPTION, warehouse.Description);
                foundData.DataList.Add(Warehouse.CHANGE_POSTALNAME, warehouse.PostalName);
                foundData.DataList.Add(Warehouse.CHANGE_POSTCODE, warehouse.PostCode);
                foundData.DataList.Add(Warehouse.CHANGE_ADDRESSLINE1, warehouse.AddressLine1);
                foundData.DataList.Add(Warehouse.CHANGE_ADDRESSLINE2, warehouse.AddressLine2);
                foundData.DataList.Add(Warehouse.CHANGE_ADDRESSLINE3, warehouse.AddressLine3);
                foundData.DataList.Add(Warehouse.CHANGE_ADDRESSLINE4, warehouse.AddressLine4);
                foundData.DataList.Add(Warehouse.CHANGE_CITY, warehouse.City);
                foundData.DataList.Add(Warehouse.CHANGE_COUNTY, warehouse.County);
                foundData.DataList.Add(Warehouse.CHANGE_CONTACT, warehouse.Contact);
                foundData.DataList.Add(Warehouse.CHANGE_EMAILADDRESS, warehouse.EmailAddress);
                foundData.DataList.Add(Warehouse.CHANGE_TELEPHONENUMBER, warehouse.TelephoneNo);
                // The raw enum value is sent here. The text form computed above is never added to
                // the list.
                foundData.DataList.Add(Warehouse.CHANGE_WAREHOUSETYPE, warehouse.WarehouseType);
                foundData.DataList.Add(Warehouse.CHANGE_FAXNUMBER, warehouse.FaxNo);

                // user fields
                this.ProcessAdditionalFields(warehouse, foundData, EntityName);
                Logger.Debug("Sage.Web.Services.DataObjects.Warehouse.ProcessEntity complete.");
                return foundData;
            }
            catch (Exception exc)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.Warehouse.ProcessEntity: {0}", exc.Message), exc);
                // Rethrowing the exception object this way resets its stack trace to this line;
                // the original trace survives only in the logged error.
                throw exc;
            }
        }
        #endregion //Object processing

        #region - OTHER OVERRIDES -
        protected override string EntityName
        {
            get { return "Warehouse"; }
        }        
        #endregion //OTHER OVERRIDES
    }
}
