using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.ComponentModel;
using Sage.Web.Services.Framework.Utility;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Description of a condition on the returned data.
    /// </summary>
    [Serializable]
    public class FilterBy
    {
        public FilterBy()
        { }
            
        /// <summary>
        /// The argument order differs from the order the properties are assigned in; match callers
        /// by name.
        /// </summary>
        public FilterBy(string fieldName, string fieldValue, FilterOperator filterRelation, String filterValueType)
        {
            FilterFieldName = fieldName;
            FilterFieldValue = fieldValue;
            // The type is a type name as a string, for example "System.DateTime".
            FilterValueType = filterValueType;
            FilterRelation = filterRelation;
        }

        /// <summary>
        /// Gets or sets the name of the field that is being set.
        /// </summary>
        public string FilterFieldName { get; set; }

        /// <summary>
        /// Gets or sets the value of the field that is being set.
        /// </summary>
        public string FilterFieldValue { get; set; }

        /// <summary>
        /// Gets or sets the type of this filter value. i.e the data type of the field it is filtering on.
        /// </summary>
        public String FilterValueType { get; set; }

        /// <summary>
        /// Gets or sets the filter relation.
        /// </summary>
        public FilterOperator FilterRelation { get; set; }


        /// <summary>
        /// Turns each relative date range into a Relative filter typed as "System.DateTime"; a null
        /// list throws and an empty list gives an empty result.
        /// </summary>
        public static List<FilterBy> GetFilters(List<RelativeDateRange> ranges)
        {
            List<FilterBy> result = new List<FilterBy>();

            foreach (var item in ranges)
            {
                result.Add(new FilterBy(item.FieldName, item.FieldRelativeValue, FilterOperator.Relative, "System.DateTime"));
            }

            return result;
        }
    }
}
