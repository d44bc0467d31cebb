namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Describes the type of change required to pass to the CRM Service.
    /// </summary>
    public enum ERPChangeTypeEnum
    {
        /// <summary>
        /// Update the data.
        /// </summary>
        ChangeCreateUpdate = 0,

        /// <summary>
        /// Delete the data.
        /// </summary>
        ChangeDelete = 1,
        
        /// <summary>
        /// Don't update the data, use as part of a query.
        /// </summary>
        Read = 2
    }
}
