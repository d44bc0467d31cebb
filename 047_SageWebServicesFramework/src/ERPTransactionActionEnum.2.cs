namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Specifies the action performed in a transaction.
    /// </summary>
    public enum ERPTransactionActionEnum
    {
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
