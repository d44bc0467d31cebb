using System;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    public class UnitOfMeasureFamily : Entity
    {
        /// <summary>
        /// This is the key of the single family reported by GetChanges. Callers can compare against
        /// it.
        /// </summary>
        public const string DEFAULT_UOMFAMILY = "DEFAULT";
        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            // The accessor reads from the data-layer UnitOfMeasureFamily, not from this class of
            // the same name.
            get { return new DataObjects.UnitOfMeasureFamily(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name throws, so this entity is reachable only by type.
                throw new Exception("The method or operation is not implemented.");
            }
        }

        /// <summary>
        /// Create a new entity in ERP system.
        /// </summary>
        /// <param name="detailsToCreate">The details to create the entity.</param>
        /// <param name="foreignID">The foreign ID for the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Writes from CRM are not supported. Only GetChanges has any effect.
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Gets the changes for the UOM family entity. When no identity has been processed yet,
        /// a single insert for the default UOM family is returned.
        /// </summary>
        /// <returns>The list of changes.</returns>
        public override ERPDataList GetChanges(CyraliaApplication application, string lastIdentity)
        {
            // Once an identity has been processed, the list comes back empty, so the default
            // family is sent only once.
            ERPDataList dataList = new ERPDataList();
            // A null or empty identity, or the all-zero eight-part one, means nothing has been
            // synchronised yet.
            if (String.IsNullOrEmpty(lastIdentity) || (lastIdentity == "0,0,0,0,0,0,0,0"))
            {
                // The identity "0,0,0,0,0,0,0,1" is greater than the all-zero start, so the next
                // call goes past the check and returns nothing.
                ERPData dat = new ERPData("0,0,0,0,0,0,0,1", ERPChangeTypeEnum.ChangeCreateUpdate);
                // StockItem's primary-key field name is reused as the key, set to "DEFAULT".
                dat.DataList.Add(DataObjects.StockItem.CHANGE_PRIMARYKEY, DEFAULT_UOMFAMILY);
                dataList.DataList.Add(dat);
            }

            return dataList;                       
        }
    }
}
