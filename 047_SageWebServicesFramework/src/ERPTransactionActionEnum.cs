using System.Linq;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Values to denote the action associated with a transactional data object as
    /// understood by a web service.
    /// </summary>
    public enum ERPTransactionActionEnum
    {
        /// <summary>
        /// Used to denote a system action that does not propogate.
        /// </summary>
        SInternal,
        /// <summary>
        /// Used to denote that an event is yet to occur against the associated data object.
        /// </summary>
        SPending,
        /// <summary>
        /// Used to denote that an action has been performed against the associated data object.
        /// </summary>
        SUpdated,
        /// <summary>
        /// Used to denote that an object has been deleted from the ERP system.
        /// </summary>
        SDeleted,

        /// <summary>
        /// No action performed 
        /// </summary>
        None,

        /// <summary>
        /// The item has been created.
        /// </summary>
        Created,

        /// <summary>
        /// The item has been updated.
        /// </summary>
        Updated,

        /// <summary>
        /// The item has been deleted.
        /// </summary>
        Deleted
    } 
}
