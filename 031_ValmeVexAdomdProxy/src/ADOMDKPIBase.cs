using System;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Base for KPI proxies: holds the values BIKPI reads; each back end's proxy fills those it has.
    /// </summary>
    internal class ADOMDKPIBase : ADOMDBase
    {
        private BIKPI _oBIKPI;
        private BIKPICollection _oParentBIKPICollection;

        protected BIKPI BIKPIObject { get { return _oBIKPI; } }
        internal BIKPICollection ParentBIKPICollectionObject { get { return _oParentBIKPICollection; } }

        public string KPICaption { get; protected set; }
        public string KPIDisplayFolder { get; protected set; }
        public int? KPIGoal { get; protected set; }
        public string KPIName { get; protected set; }
        public Guid? KPIParentKpiID { get; protected set; }
        public Guid? KPIParentStructureID { get; protected set; }
        public int? KPIStatus { get; protected set; }
        public Guid? KPITrend { get; protected set; }
        public int? KPIValue { get; protected set; }
        public int? KPIWeight { get; protected set; }

        internal ADOMDKPIBase(BIKPI oBIKPI, object oADOMDKPI, BIKPICollection oParentBIKPICollection)
            : base(oADOMDKPI)
        {
            _oBIKPI = oBIKPI;
            _oParentBIKPICollection = oParentBIKPICollection;
        }
    }
}
