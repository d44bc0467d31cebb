using System.Collections.Generic;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    public class DataChange
    {
        /// <summary>
        /// This is the type of change that is being performed on the entity
        /// </summary>
        protected ERPTransactionActionEnum _changeType;

        /// <summary>
        /// This is the list of name value/pairs that have changed
        /// </summary>
        protected Dictionary<string, object> _changeList = new Dictionary<string, object>();

        /// <summary>
        /// This is the entity name
        /// </summary>
        protected string _entityName = string.Empty;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="entityName">Entity Name</param>
        /// <param name="changeType">Change Type</param>
        public DataChange(string entityName, ERPTransactionActionEnum changeType)
        {
            this._entityName = entityName;
            this._changeType = changeType;
        }

        /// <summary>
        /// This is the list of changes 
        /// </summary>
        public Dictionary<string, object> ChangeList => _changeList;

        /// <summary>
        /// This is the type of ERP change
        /// </summary>
        public ERPTransactionActionEnum ChangeType => _changeType;

        /// <summary>
        /// This is the type should match the Entity name.
        /// </summary>
        public string Entity => _entityName;

        /// <summary>
        /// This is the CRM application's id for the entity
        /// </summary>
        public string ForeignID
        {
            get
            {
                if (ChangeList == null)
                {
                    return string.Empty; ;
                }
                if (!ChangeList.ContainsKey(CyraliaDataWrapper.CHANGES_FOREIGNID))
                {
                    return string.Empty;
                }
                if (ChangeList[CyraliaDataWrapper.CHANGES_FOREIGNID] == null)
                {
                    return string.Empty;
                }
                return ChangeList[CyraliaDataWrapper.CHANGES_FOREIGNID].ToString();
            }
        }

        /// <summary>
        /// Accounting for 200's ID for the entity.
        /// </summary>
        public string LocalID
        {
            get
            {
                if (ChangeList == null)
                {
                    return string.Empty; ;
                }
                if (!ChangeList.ContainsKey(CyraliaDataWrapper.CHANGES_LOCALID))
                {
                    return string.Empty;
                }
                if (ChangeList[CyraliaDataWrapper.CHANGES_LOCALID] == null)
                {
                    return string.Empty;
                }
                return ChangeList[CyraliaDataWrapper.CHANGES_LOCALID].ToString();
            }
        }
    }//End of class
}//End of Namespace
