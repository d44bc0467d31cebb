using System;
using Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Proxy around AdomdClient ADOMD Object Model Properties 
    /// </summary>
    internal class AdomdClientV9CellPropertyProxy : ADOMDCellPropertyBase
    {
        # region Private Properties
        
        /// <summary>
        /// Adomd Client Cell Property object
        /// </summary>
        private Microsoft.AnalysisServices.AdomdClient.CellProperty AdomdClientCellProperty
        {
            get
            {
                // The wrapped object must be an AdomdClient CellProperty. Any other type makes
                // every read of this property throw InvalidCastException. The cast returns the
                // same reference the base holds.
                return ((Microsoft.AnalysisServices.AdomdClient.CellProperty)this.ADOMDObject);
            }
        }
        # endregion

        #region Constructors

        /// <summary>
        /// AdomdClient ADOMD Object Model Specific Constructor 
        /// </summary>
        /// <param name="oADOMDCellProperty">ADOMD.NET Cell Property Object</param>
        /// <param name="oParentBICell">Parent BICell object</param>
        internal AdomdClientV9CellPropertyProxy(object oADOMDCellProperty, BICell oParentBICell)
            : base(oADOMDCellProperty, oParentBICell)
        {

        }
        #endregion
    }
}
