using System;
using System.Runtime.CompilerServices;

using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework.Data;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// ExternalDataEntity
    /// Querries an external Sage 200 entity for external data.
    /// </summary>
    public class ExternalDataEntity : Entity
    {
        /// <summary>
        /// The Name property.
        /// </summary>
        private string _entityName;
        /// <summary>
        /// The name is checked once here, because both Name and DataAccessor depend on it.
        /// </summary>
        public ExternalDataEntity(string entityName) {
            // A null name and an empty name are both rejected with ArgumentNullException.
            if (string.IsNullOrEmpty(entityName))
            {
                throw new ArgumentNullException("entityName");
            }
            _entityName = entityName;
        }
        /// <summary>
        /// The definition of the daa accessor for this entity.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            get
            {
                // A new ExternalDataObject is built for the same name on each access.
                return new ExternalDataObject(_entityName);
            }
        }

        /// <summary>
        /// The name of the entity itself.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name returns whatever was passed to the constructor, unchanged.
                return _entityName;
            }
        }

        /// <summary>
        /// As this will only support accesing external data, these functions are not implemented.
        /// </summary>
        override public Sage.Web.Services.DataObjects.ERPTransactionResult Create(Sage.Web.Services.DataObjects.DataChange detailsToCreate, string foreignID) { throw new System.NotImplementedException(); }

        /// <summary>
        /// Only reads are supported. Every write operation throws NotImplementedException.
        /// </summary>
        override public Sage.Web.Services.DataObjects.ERPTransactionResult Update(Sage.Web.Services.DataObjects.DataChange detailsToUpdate) { throw new System.NotImplementedException(); }

        override public Sage.Web.Services.DataObjects.ERPTransactionResult Delete(Sage.Web.Services.DataObjects.DataChange detailsToDelete) { throw new System.NotImplementedException(); }

        /// <summary>
        /// Unlike most entities here, these members throw NotImplementedException instead of a
        /// plain Exception.
        /// </summary>
        override public void CreateEntities() { throw new System.NotImplementedException(); }

    }
}
