using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// KPI over an ADOMD.NET Kpi object.
    /// </summary>
    internal class AdomdClientV9KPIProxy : ADOMDKPIBase
    {
        private MSADOMD.Kpi AdomdClientKpi { get { return (MSADOMD.Kpi)ADOMDObject; } }

        internal AdomdClientV9KPIProxy(BIKPI oBIKPI, object oADOMDKPI, BIKPICollection oParentBIKPICollection)
            : base(oBIKPI, oADOMDKPI, oParentBIKPICollection) { }

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            KPIName = AdomdClientKpi.Name;
            KPICaption = AdomdClientKpi.Caption;
            KPIDisplayFolder = AdomdClientKpi.DisplayFolder;
        }
    }
}
