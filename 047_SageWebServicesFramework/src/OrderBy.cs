namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Class provides an object mechanism for the definition of a sort/order request for a data collection.
    /// </summary>
    public class OrderBy
    {
        /// <summary>
        /// The curtesy constructor.
        /// </summary>
        public OrderBy()
        {
        }

        /// <summary>
        /// Full constructor.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="ascending"></param>
        public OrderBy( string name, bool ascending )
        {
            // Either argument may be null or empty; nothing here checks them.
            _name = name;
            _ascending = ascending;
        }

        /// <summary>
        /// The name of the field to sort.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        /// <summary>
        /// Flag to indicate whether the sort should be ascending or descending.
        /// </summary>
        public bool Ascending
        {
            get { return _ascending; }
            set { _ascending = value; }
        }

        // private data members of properties
        private string _name;
        private bool _ascending;
    }
}
