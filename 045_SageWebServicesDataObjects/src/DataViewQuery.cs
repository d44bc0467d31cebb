using System;
using System.Collections.Generic;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    public class DataViewQuery
    {
        #region Constructor 

        public DataViewQuery()
        {
		}
		#endregion
		
        #region Methods

        /// <summary>
        /// Given a defined DataView and adjustments for ordering and filtering, return the linked data.  Return a standardized ERPDataList.  
        /// </summary>
        /// <param name="viewName"></param>
        /// <param name="filterBy"></param>
        /// <param name="orderBy"></param>
        /// <returns></returns>
        public ERPDataList GetDataResult(string viewName, List<FilterBy> filterBy, List<OrderBy> orderBy)
        {
            // Failures never reach the caller. An unknown view or any exception returns null, so
            // callers must test for null rather than catch. Exceptions here are logged only at
            // debug level.
            try
            {
                Logger.Debug("Entering DataViewQuery::GetDataResult for view - " + viewName);

                //This entity is based on a DataView Code Definition which we now get from the Factory
                IDataView viewDefinition = DataViewFactory.Factory.GetView(viewName);
                if (viewDefinition == null)
                {
                    Logger.Error("Unable to find view: " + viewName);
                    return null;
                }
                // FetchData takes ordering before filtering, the reverse of this method's
                // parameter order.
                return viewDefinition.FetchData(orderBy, filterBy);
            }
            catch (Exception ex)
            {
                Logger.Debug("Error in DataViewQuery: " + ex.Message, ex);
                return null;
            }
            finally
            {
                Logger.Debug("Leaving DataViewQuery::GetDataResult for view - " + viewName);
            }
        }

        #endregion
    }
}
