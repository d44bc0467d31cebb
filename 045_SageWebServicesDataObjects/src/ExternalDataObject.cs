using System;
using System.IO;
using System.Xml;
using Sage.Web.Services.Framework;
using Sage.ObjectStore;
using System.Reflection;
using Sage.Accounting.Integration.CRM;
using Unity;


namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// This class provides the backbone for working with external data wrappers. 
    /// Support has been provided to allow external data definitions and actions for those definitions
    /// to be implemented.  In otherwords, we want to be able to support definitions at the entity level.
    /// We also want to be able to implement other methods that need to be implemented based on the entity.    
    /// </summary>
    public class ExternalDataObject : CyraliaDataWrapper
    {
        #region "Local Variables"

        private EntityExtension _entityExtension;
        private CyraliaDataWrapper _externalWrapper;
        private string _entityName;
        /// <summary>
        /// Guards only the extension lookup and type resolution. Creating the wrapper is not
        /// locked, so concurrent first calls may each build an instance and the last assignment
        /// wins.
        /// </summary>
        private object lockObject = new object();

        #endregion

        /// <summary>
        /// Field that identifies the primary key of an entity
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        #region "Constructor"

        public ExternalDataObject(string entityName) : base()
        {
            if (string.IsNullOrEmpty(entityName))
                throw new System.ArgumentNullException("entityName");

            _entityName = entityName;
            // The extension may come back null; construction still succeeds, and members then fall
            // back to their null or empty results.
            ObtainEntityExtension();
        }
        #endregion

        #region "Overriden Methods"

        /// <summary>
        /// Overridden property relating to the entity name for the deletion logs.
        /// </summary>
        public override string DeleteLogEntityName
        {
            get 
            {
                if (_externalWrapper == null)
                {
                    ObtainExternalWrapper();
                }

                if (_externalWrapper != null)
                {
                    return _externalWrapper.DeleteLogEntityName;
                }
                else 
                {
                    //default value so that there is no warning
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Get the collection object for the external entity
        /// </summary>
        public override PersistentObjectCollection EntityCollection
        {
            get
            {
                if (_externalWrapper == null)
                {
                    ObtainExternalWrapper();
                }

                if (_externalWrapper != null)
                {
                    return _externalWrapper.EntityCollection;
                }
                else
                {
                    //default value so that there is no warning
                    return null;
                }
            }
        }

        /// <summary>
        /// Overridden property relating to the field that defines the op lock for the entity
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get
            {
                if (_externalWrapper == null)
                {
                    ObtainExternalWrapper();
                }

                if (_externalWrapper != null)
                {
                    return _externalWrapper.FIELD_OPLOCK;
                }
                else
                {
                    //default value so that there is no warning
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Entity name used by the global Sage Data Wrapper.
        /// </summary>
        protected override string EntityName
        {
            get { return _entityName; }
        }

        #endregion


        #region "External Entity Methods"

        /// <summary>
        /// This method has been created to create an entity and the necessary interface so that the external entity
        /// can be used by the web service. 
        /// </summary>
        private void ObtainExternalWrapper()
        {
            if (_externalWrapper == null)
            {
                if (_entityExtension == null)
                {
                    ObtainEntityExtension();
                }

                ObtainExternalTypeInfo();

                // If the type cannot be resolved, _externalWrapper stays null and the next member
                // access retries the whole lookup.
                if (_entityExtension != null && _entityExtension.EntityType != null)
                {
                    if (_entityExtension.ConstructorInfo == null)
                    {
                        //obtain constructor information
                        ConstructorInfo[] constructors = _entityExtension.EntityType.GetConstructors();

                        if (constructors != null && constructors.Length > 0)
                        {
                            // Takes the public parameterless constructor and invokes it with no arguments,
                            // so the wrapper type must declare one.
                            // Otherwise no wrapper is created, or the cast fails when the type is not a
                            // CyraliaDataWrapper.
                            _entityExtension.ConstructorInfo = _entityExtension.EntityType.GetConstructor(Type.EmptyTypes);
                        }
                    }

                    if (_entityExtension.ConstructorInfo != null)
                    {
                        //create the entity
                        object[] args = new object[0]; 
                        _externalWrapper = (CyraliaDataWrapper)(_entityExtension.ConstructorInfo.Invoke(args));
                    }
                }
            }
        }

        /// <summary>
        /// This method is provided to make sure that the type being specified is available. 
        /// </summary>
        private void ObtainExternalTypeInfo()
        {
            lock (lockObject)
            {
                // The resolved Type is cached on the shared extension object, so later wrappers
                // for the same entity skip the reflection lookup.
                if (_entityExtension != null && _entityExtension.EntityType == null)
                {
                    String assemblyName = _entityExtension.AssemblyName;
                    String typeName = _entityExtension.EntityTypeName;

                    //we have yet to obtain the actual type object via reflection
                    Type entityType = Utilities.ObtainTypeInformation(assemblyName, typeName);

                    _entityExtension.EntityType = entityType;
                }
            }
        }

        #endregion

        #region Entity Extension Methods

        /// <summary>
        /// This method is used to obtain the entity extension. 
        /// </summary>
        private void ObtainEntityExtension()
        {
            lock (lockObject)
            {
                _entityExtension = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(_entityName);
            }
        }
        #endregion

        #region Sage Data Wrapper Methods
        /// <summary>
        /// This method is used to process the entity. It will obtain the type object that implements
        /// sage data wrapper and then call ProcessEntity on it.
        /// </summary>
        /// <param name="entity">the entity being processed.</param>
        /// <param name="lastIdentity">the last identity that is present for this entity.</param>
        /// <returns>the erp data.</returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            if (_externalWrapper == null)
            {
                ObtainExternalWrapper();
            }

            if (_externalWrapper != null)
            {
                return _externalWrapper.ProcessEntity(entity, lastIdentity);
            }
            else
            {
                //default value so that there is no warning
                return null;
            }
        }

        /// <summary>
        /// Create an entity through the external data wrapper based on the details supplied
        /// </summary>
        /// <param name="detailsToCreate">certain properties of the entity that you want to set.  This list will
        ///enumerate all the keys and values that have been placed into the dictionary and then 
        /// set them accondingly.</param>
        /// <param name="foreignID">Optional parameter that allows the calling application
        /// to specify a unique identifier in the foreign application</param>
        /// <returns>A SimplerERPResult object</returns>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            if (_externalWrapper == null)
            {
                ObtainExternalWrapper();
            }

            if (_externalWrapper != null)
            {
                return _externalWrapper.Create(detailsToCreate, foreignID);
            }
            else
            {
                throw new NotImplementedException("No External Data Object is available for entity: " + _entityName);
            }
        }

        /// <summary>
        /// Same forwarding as Create; throws when no external wrapper is available.
        /// </summary>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            if (_externalWrapper == null)
            {
                ObtainExternalWrapper();
            }

            if (_externalWrapper != null)
            {
                return _externalWrapper.Update(detailsToUpdate);
            }
            else
            {
                throw new NotImplementedException("No External Data Object is available for entity: " + _entityName);
            }            
        }

        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            if (_externalWrapper == null)
            {
                ObtainExternalWrapper();
            }

            if (_externalWrapper != null)
            {
                return _externalWrapper.Delete(detailsToDelete);
            }
            else
            {
                throw new NotImplementedException("No External Data Object is available for entity: " + _entityName);
            }
        }

        /// <summary>
        /// Returns the configuration of the external data wrapper, if one is available.
        /// </summary>
        public override XmlNode GetConfiguration()
        {
            XmlNode configuration = null;

            if (_externalWrapper == null)
            {
                ObtainExternalWrapper();
            }

            if (_externalWrapper != null)
            {
                configuration = _externalWrapper.GetConfiguration();
            }

            return configuration;
        }
        #endregion
    }
}
