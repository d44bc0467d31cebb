using System;
using System.Collections.Generic;
using System.Linq;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// A page of ERPData records for one entity plus a flag saying whether the page reached the end
    /// of the result set.
    /// </summary>
    public class ERPDataList
    {
        /// <summary>
        /// Chains to the named constructor so the list is always created and DataList is never
        /// null.
        /// </summary>
        public ERPDataList() : this( "" )
        {
        }

        #region Private: member variables

        private List<ERPData> dataList;
        private string _entityName;
        /// <summary>
        /// Starts true so a list that is never paginated reports itself as complete.
        /// </summary>
        private bool _atEnd = true;

        #endregion

        public ERPDataList( string entityName )
        {
            _entityName = entityName;
            dataList = new List<ERPData>();
        }

        #region Public: property definitions
        public List<ERPData> DataList
        {
            get { return dataList; }
        }

        public Boolean AtEnd
        {
            get { return _atEnd; }
            set { _atEnd = value; }
        }

        public string EntityName
        {
            get { return _entityName; }
            set { _entityName = value; }
        }

        #endregion

        #region Public: method definitions
        /// <summary>
        /// Sorts, then keeps only the first maxRecords items; zero or negative leaves the list and
        /// AtEnd untouched. Example: 25 items with maxRecords 10 keeps 10 and sets AtEnd to false.
        /// </summary>
        public void Paginate( int maxRecords )
        {
            // Only do paginating if the caller specifies a positive int.
            if ( maxRecords >= 1 )
            {
                // Sort uses ERPData's default comparison, so ERPData must be comparable or this
                // throws.
                DataList.Sort();
                Int32 startRange;
                Int32 numberToRemove;

                // Captured before removal so AtEnd can tell whether anything was cut off.
                int count = DataList.Count;
                if ( DataList.Count <= maxRecords )
                {
                    //do nothing
                    startRange = 0;
                    numberToRemove = 0;
                }
                else
                {
                    startRange = maxRecords;
                    numberToRemove = DataList.Count - maxRecords;
                }
                DataList.RemoveRange( startRange, numberToRemove );

                // Only moves AtEnd from true to false; a false set by the caller is never reset to
                // true here.
                if ( AtEnd )
                {
                    // we are at the end of the resultset if the number of records before 
                    // removing is less than the maximum records defined, otherwise 
                    // set to false because we know there are more records.
                    AtEnd = count > DataList.Count ? false : true;
                }
            }
        }
        #endregion
    }  
}
