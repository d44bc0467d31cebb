using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// The Data View has a definition of a data table and the life-cycle for that data.
    /// 
    /// <para>
    /// It contains the definition of the table, the scope for retrieving the data, as
    /// well as the type and life-cycle of the data.
    /// </para>
    /// </summary>
    public interface IDataView
    {
        /// <summary>
        /// Get the data from this data view.
        /// </summary>
        /// <param name="orderBy">The order to return the data.</param>
        /// <param name="filterBy">Conditions on the data set to return.</param>
        /// <returns>An ERPDataList object containing the results.</returns>
        ERPDataList FetchData(List<OrderBy> orderBy, List<FilterBy> filterBy);

        /// <summary>
        /// Get the schema of the table and its fields.
        /// </summary>
        /// <returns>An XmlNode containing the schema.</returns>
        XmlNode GetSchema();

        /// <summary>
        /// Get the name of the DataView.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the internal identifier(used for Lookup only).
        /// </summary>
        string ForeignID { get; }

        /// <summary>
        /// Get the customisations that are associated with this Data View.
        /// </summary>        
        /// <returns>
        /// The customisations for this data view.
        /// </returns>
        XmlNode GetCustomisations();

        /// <summary>
        /// Gets the External Prefix.
        /// </summary>
        string ExternalPrefix {get;}
		
        /// <summary>
        /// Gets the entity type used to exclude the prefix from the xml schema customisations.
        /// </summary>
        Dictionary<string, object> ExcludePrefix { get; }

        /// <summary>
        /// This member has no documentation; its meaning depends on the implementing class.
        /// </summary>
        string Context { get; }

        /// <summary>
        /// Get the Schema field type.
        /// </summary>
        /// <param name="fieldName">The field name of the field.</param>
        /// <returns>The field type, or an empty string if the field is not found.</returns>
        string GetFieldType(string fieldName);
    }
}
