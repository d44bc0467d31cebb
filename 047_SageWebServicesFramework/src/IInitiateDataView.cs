using System.Collections.Generic;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Creates a data view. 
    /// </summary>
    public interface IInitiateDataView
    {        
        /// <summary>
        /// Get a data view of this name
        /// </summary>
        /// <param name="name">The name of the data view to create.</param>
        /// <returns>A data view with a given name exists, else <c>null</c>.</returns>
        IDataView CreateDataView(string name);

        /// <summary>
        /// The list of all the names of all data views this service can produce.
        /// </summary>
        /// <returns>A list of all the names of all the DataViews</returns>
        List<string> GetDataViewList();
    }
}
