/*
 * Read-only wrapper for a KPI. It takes its access type from the parent KPI collection and creates
 * an ADODB KPI proxy for ADOMDDBV8, and the AdomdClient proxy for both AdomdClientV9 and Mondrian.
 * Each property forwards to that proxy.
 */
using System;
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Summary description for BIKPI.
    /// </summary>
    public class BIKPI : BIProxyManagerBase
    {
        #region PRIVATE_MEMBERS

        private ADOMDKPIBase ADOMDKPIBaseObject { get { return (ADOMDKPIBase)ADOMDBaseObject; } }

        #endregion

        #region PUBLIC_INTERFACE

        #region PUBLIC_PROPERTIES

        public object ADOMDKPIObject
        {
            get { return ADOMDKPIBaseObject.ADOMDObject; }
        }

        public string KPICaption
        {
            get { return ADOMDKPIBaseObject.KPICaption; }
        }

        public string KPIDisplayFolder
        {
            get { return ADOMDKPIBaseObject.KPIDisplayFolder; }
        }

        /// <summary>
        /// Goal, status, value and weight are nullable ints, and the parent IDs and trend are
        /// nullable Guids, so callers must handle null for any of them.
        /// </summary>
        public int? KPIGoal
        {
            get { return ADOMDKPIBaseObject.KPIGoal; }
        }

        public string KPIName
        {
            get { return ADOMDKPIBaseObject.KPIName; }
        }

        public Guid? KPIParentKpiID
        {
            get { return ADOMDKPIBaseObject.KPIParentKpiID; }
        }

        public Guid? KPIParentStructureID
        {
            get { return ADOMDKPIBaseObject.KPIParentStructureID; }
        }

        public int? KPIStatus
        {
            get { return ADOMDKPIBaseObject.KPIStatus; }
        }

        public Guid? KPITrend
        {
            get { return ADOMDKPIBaseObject.KPITrend; }
        }

        public int? KPIValue
        {
            get { return ADOMDKPIBaseObject.KPIValue; }
        }

        public int? KPIWeight
        {
            get { return ADOMDKPIBaseObject.KPIWeight; }
        }
        
        #endregion

        #endregion

        #region CREATORS

        /// <summary>
        /// The access type is copied before the switch, so the proxy and this object always agree
        /// on it. A type that matches no case leaves ADOMDBaseObject unset.
        /// </summary>
        internal BIKPI(object oADOMDKPI, BIKPICollection oParentBIKpiCollection)
        {
            this.AdomdType = oParentBIKpiCollection.AdomdType;
            switch (this.AdomdType)
            {
                case AdomdTypeEnum.ADOMDDBV8:
                    this.ADOMDBaseObject = new ADODBKPIProxy(this, oADOMDKPI, oParentBIKpiCollection); 
                    break;
                case AdomdTypeEnum.AdomdClientV9:
                case AdomdTypeEnum.Mondrian:
                    this.ADOMDBaseObject = new AdomdClientV9KPIProxy(this, oADOMDKPI, oParentBIKpiCollection); 
                    break;
            }
        }

        #endregion
    }
}
