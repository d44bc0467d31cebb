using System;
using Sage.ObjectStore;
using Sage.Accounting.Stock;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Represents a read only data wrapper of type Account.
    /// </summary>
    public class Account : CyraliaDataWrapper
    {
        //configuration file to use.
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.Account.xml";

        protected override string EntityName
        {
            get { return "Account"; }
        }

        /// <summary>
        /// Overridden property relating to the entity name for the deletion logs.
        /// </summary>
        public override string DeleteLogEntityName
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Get the collection object for the Units
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            // Returns the stock item unit collection even though the entity is Account.
            get { return new StockItemUnits(); }
        }

        /// <summary>
        /// Overridden property relating to the field that defines the op lock for the entity
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Overridden property that gets the External Data Object XMl configuration filename
        /// </summary>
        protected override string ConfigurationFileName { get { return CONFIGURATIONFILENAME; } }

        /// <summary>
        /// Create is not supported for Account items. They are read only.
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
        /// Always throws, so enumerating changes through this wrapper fails.
        /// </summary>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            throw new NotImplementedException("Method not implemented");
        }
    }
}
