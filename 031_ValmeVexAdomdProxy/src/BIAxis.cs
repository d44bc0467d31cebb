/*
 * Public wrapper for a cell-set axis. It takes its access type from the parent cell set and builds
 * the matching axis proxy: the ADO MD one for ADOMDDBV8, and the AdomdClient one for both
 * AdomdClientV9 and Mondrian. Every public member forwards to that proxy.
 */
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for BIAxis.
    /// </summary>
    public class BIAxis : BIProxyManagerBase
    {
        #region PRIVATE_MEMBERS

        /// <summary>
        /// Stored here, but ParentBICellSetObject reads the parent from the proxy instead of this
        /// field.
        /// </summary>
        private BICellSet _oParentCellSet;
        private ADOMDAxisBase ADOMDAxisBaseObject { get { return (ADOMDAxisBase)ADOMDBaseObject; } }

        #endregion

        #region PUBLIC_INTERFACE

        #region PUBLIC_PROPERTIES

        internal BICellSet ParentBICellSetObject { get { return ADOMDAxisBaseObject.ParentBICellSetObject; } }

        public object ADOMDAxisObject
        {
            get { return ADOMDAxisBaseObject.ADOMDObject; }
        }

        public string Name
        {
            get { return ADOMDAxisBaseObject.Name; }
        }

        public BIPositionCollection Positions
        {
            get { return ADOMDAxisBaseObject.Positions; }
        }
        
        #endregion

        #endregion

        #region CREATORS

        internal BIAxis(object oADOMDAxis, BICellSet oParentBICellSet)
        {
            this._oParentCellSet = oParentBICellSet;
            this.AdomdType = oParentBICellSet.AdomdType;
            // Any other access type assigns no proxy, so every member that reads ADOMDBaseObject
            // would then fail.
            if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
            {
                this.ADOMDBaseObject = new ADOMDAxisProxy(this, oADOMDAxis, oParentBICellSet);
            }
            else
                if (this.AdomdType == AdomdTypeEnum.AdomdClientV9 || this.AdomdType == AdomdTypeEnum.Mondrian)
                {
                    this.ADOMDBaseObject = new AdomdClientV9AxisProxy(this, oADOMDAxis, oParentBICellSet);
                }
        }
        #endregion
    }
}
