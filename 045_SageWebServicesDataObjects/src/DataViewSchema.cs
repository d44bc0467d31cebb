using System;
using System.Xml;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Holds a single schema method, and that method always throws.
    /// </summary>
    public class DataViewSchema
    {
        public DataViewSchema()
        {
        }

        /// <summary>
        /// Gets a string representing the schemas for the database. This method is not implemented.
        /// </summary>
        /// <returns>An XmlNode representing all the queriable entities, and the properties within.</returns>
        public XmlNode GetViewSchemas()
        {
            throw new NotImplementedException("Method not implemented yet");
        }
    }
}
