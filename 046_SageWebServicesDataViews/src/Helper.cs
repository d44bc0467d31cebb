using System;
using System.Xml.XPath;
using Sage.Common.Data;
using Sage.Common.DataAccess;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// Static helpers for data views; the private constructor stops instances from being made.
    /// </summary>
    public class Helper
    {
        private Helper()
        {
            // Provide a private constructor to protect against instantiation of this BCE class
        }

        #region Private Helpers
        /// <summary>
        /// Method  : ConvertFilterType
        /// Purpose : 2007 Services has own FilterOperator type, separate from the 2005 SData.Library.Filtering.FilterType
        ///           enumeration.  ConvertFilterType converts one to the other in order to maintain external interface
        ///           compatability with 2005 services in this area.
        /// </summary>
        /// <param name="filterType">Filter Operator</param>
        /// <returns>Equivalent 05 Enum value</returns>
        public static FilterOperator? ConvertFilterType(Framework.FilterOperator filterType)
        {
            // The default branch below always sets this, so the starting value never reaches the
            // caller.
            FilterOperator? newFilterOperator = FilterOperator.Equals;

            switch (filterType)
            {
                case (Framework.FilterOperator.Equal):
                    newFilterOperator = FilterOperator.Equals;
                    break;
                case (Framework.FilterOperator.GreaterThan):
                    newFilterOperator = FilterOperator.GreaterThan;
                    break;
                case (Framework.FilterOperator.GreaterThanOrEqual):
                    newFilterOperator = FilterOperator.GreaterThanEquals;
                    break;
                case (Framework.FilterOperator.In):
                    newFilterOperator = FilterOperator.In;
                    break;
                case (Framework.FilterOperator.Like):
                    newFilterOperator = FilterOperator.Like;
                    break;
                case (Framework.FilterOperator.LessThan):
                    newFilterOperator = FilterOperator.LessThan;
                    break;
                case (Framework.FilterOperator.LessThanOrEqual):
                    newFilterOperator = FilterOperator.LessThanEquals;
                    break;
                case (Framework.FilterOperator.NotEqual):
                    newFilterOperator = FilterOperator.NotEquals;
                    break;
                // Operators with no match come back as null, and callers must handle that instead
                // of expecting a default operator.
                default:
                    newFilterOperator = null;
                    break;
            }
            return newFilterOperator;
        }
        #endregion
    }
}
