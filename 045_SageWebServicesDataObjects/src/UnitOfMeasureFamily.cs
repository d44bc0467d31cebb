using System;
using log4net;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Derived implementation for the UOM Family entity
    /// </summary>
    public class UnitOfMeasureFamily : CyraliaDataWrapper
    {
        /// <summary>
        /// Constructor 
        /// </summary>
        public UnitOfMeasureFamily()
        {
        }

        /// <summary>
        /// Delete entity name
        /// </summary>
        public override string DeleteLogEntityName
        {
            get
            {

                //Not required as deletes to this entity cannot take place
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Entity collection 
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            get
            {

                //Not required as this entity is read-only
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// OpLock
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get
            {

                //Oplock field is not required for this entity because it
                //does not support updates
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Called to process additional entity fields
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="lastIdentity"></param>
        /// <returns></returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {

            //Not required as this entity is read-only
            throw new NotSupportedException();
        }

        /// <summary>
        /// Create
        /// </summary>
        /// <param name="detailsToCreate"></param>
        /// <param name="foreignID"></param>
        /// <returns></returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {

            //Not required as this entity is read-only
            throw new NotSupportedException();

        }

        /// <summary>
        /// Update 
        /// </summary>
        /// <param name="detailsToUpdate"></param>
        /// <returns></returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {

            //Not required as this entity is read-only
            throw new NotSupportedException();

        }

        /// <summary>
        /// Delete
        /// </summary>
        /// <param name="detailsToDelete"></param>
        /// <returns></returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {

            //Not required as this entity is read-only
            throw new NotSupportedException();

        }

        /// <summary>
        /// Holds the name that the configurator plugin uses to holds changes to the configuration file.
        /// </summary>
        private static string CONFIGURATIONFILENAME = "Sage.Web.Services.DataObjects.DataWrappers.ConfigurationXML.UOMFamily.xml";

        #region Overrides of CyraliaDataWrapper

        /// <summary>
        /// Name of the Configuration File
        /// </summary>
        protected override string ConfigurationFileName => CONFIGURATIONFILENAME;

        #endregion
    } //End of Class
}
