namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Class provides an object mechanism for the definition of a filter request for a data collection.
    /// </summary>
    /// <remarks>More than one filter object should be able to be submitted for a filter request against
    /// a collection where more than one field will need to be filtered.  Additional operator management
    /// may have to be accommodated then.</remarks>
    public class FilterBy
    {
        /// <summary>
        /// The curtesy constructor.
        /// </summary>
        public FilterBy()
        {
            // Empty strings instead of null, and Equal as the default operator; Values starts
            // null.
            _fieldName = "";
            _operator = FilterOperator.Equal;
            _value = "";
        }

        /// <summary>
        /// The name of the field to filter.
        /// </summary>
        public string Name
        {
            get { return _fieldName; }
            set { _fieldName = value; }
        }
        /// <summary>
        /// The operator to use when performing the filter.
        /// <seealso cref="FilterOperator"/>
        /// </summary>
        public FilterOperator Operator
        {
            get { return _operator; }
            set { _operator = value; }
        }
        /// <summary>
        /// The value represented as a string to match during filtering.
        /// </summary>
        public string Value
        {
            get { return _value; }
            set { _value = value; }
        }
        /// <summary>
        /// An alternative way to present a set of values to use as a comparison during a filter.
        /// </summary>
        public object[] Values
        {
            get { return _values; }
            set { _values = value; }
        }
        
        // private data members of properties
        private string _fieldName;
        private FilterOperator _operator;
        private string _value;
        private object[] _values;
    }
}
