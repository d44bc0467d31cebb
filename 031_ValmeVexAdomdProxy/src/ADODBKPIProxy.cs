using System;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// KPI read from one row of the KPIs schema rowset, held as its ADODB Fields object.
    /// </summary>
    internal class ADODBKPIProxy : ADOMDKPIBase
    {
        private ADODB.Fields ADODBFields { get { return (ADODB.Fields)ADOMDObject; } }

        internal ADODBKPIProxy(BIKPI oBIKPI, object oADOMDKPI, BIKPICollection oParentBIKPICollection)
            : base(oBIKPI, oADOMDKPI, oParentBIKPICollection) { }

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            KPIName = (DBNull.Value != ADODBFields["KPI_NAME"].Value) ? ADODBFields["KPI_NAME"].Value.ToString() : null;
            KPICaption = (DBNull.Value != ADODBFields["KPI_CAPTION"].Value) ? ADODBFields["KPI_CAPTION"].Value.ToString() : null;
            KPIDisplayFolder = (DBNull.Value != ADODBFields["KPI_DISPLAY_FOLDER"].Value) ? ADODBFields["KPI_DISPLAY_FOLDER"].Value.ToString() : null;
        }
    }
}
