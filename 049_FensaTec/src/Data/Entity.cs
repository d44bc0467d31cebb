/*
 * Represents a named entity record backed by a wrapper entity, created either from a name through
 * the web page wrapper or by adopting an existing wrapper object. The same object is held as the
 * base class's record and as the typed entity field, so Record's field access and the entity calls
 * here reach one instance.
 */
using System;
using FensaTec.Wrapper;
using FensaTec.Utils;
using FensaTec.Errors;

namespace FensaTec.Data
{
    public class Entity : Record
	{
		internal IeWareEntity iEntity;

        /// <summary>
        /// Passes throwError false so the base record creation never throws. The entity is then
        /// created separately and replaces the base record.
        /// </summary>
        public Entity(string entityName) : base(entityName, "", false)
        {
            iEntity = CRMWrapper.ICrmWebPage.CreateEntity(entityName);

            if(iEntity == null)
			    throw new Exception("Error when try to create the Entity. please verify the Entity name: " + entityName);

            _record = iEntity;
        }

        internal Entity(IeWareEntity SetEntity)  : base(SetEntity)  
        {
            CRMWrapper.DebugOutput("NET CREATING ENTITY:RECORD.SETS TWO VARIABLES");
            iEntity = _record as IeWareEntity;
        }

		~Entity()
		{
		}

        public  void SaveChanges() 
        {
            iEntity.SaveChanges();
        }

        public EntityCollection GetSubCollection(string EntityName) 
        {
            valbeRenEntityCollection wareCollection = iEntity.GetCollection(EntityName);
            // Returns null rather than an empty collection when the wrapper gives no collection,
            // so callers must check the result.
            if(wareCollection != null)
            {
                EntityCollection entityCollection = new EntityCollection(wareCollection);
                return entityCollection;
            }else
            {
                return null;
            }
        }

        internal IeWareEntity GetInternalEntity()
        {
            return iEntity;
        }
    }

    public class CommunicationEntity : Entity
	{
        internal CommunicationEntity(IeWareEntity SetEntity)  : base(SetEntity)  
        {
            CRMWrapper.DebugOutput("NET CREATING COMMUNICATION RECORD.SETS TWO VARIABLES");
        }

        public Entity AddUser(string userLogon)
        {
            int userId = 1;
            return AddUser(userId);
        }
        /// <summary>
        /// Adds a member to the Users sub-collection keyed on user_userid with the id as text; for
        /// example, 7 becomes "7".
        /// </summary>
        public Entity AddUser(int userID)
        {
            EntityCollection colUsers = GetSubCollection("Users");
            Entity entUser = colUsers.Add("user_userid", Convert.ToString(userID));
            return entUser;
        }
    }
}
