/*
 * Read-only wrapper for a level property. It takes the access type of its parent level and creates
 * the ADODB proxy for ADOMDDBV8, or the AdomdClient proxy for AdomdClientV9 and Mondrian. Name and
 * UniqueName forward to that proxy.
 */
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for BILevelProperty.
    /// </summary>
    public class BILevelProperty : BIProxyManagerBase
    {
        #region PRIVATE_MEMBERS

        private ADOMDLevelPropertyBase ADOMDLevelPropertyBaseObject { get { return (ADOMDLevelPropertyBase)ADOMDBaseObject; } } 

        #endregion

        #region PUBLIC_INTERFACE

        #region PUBLIC_PROPERTIES

        public object ADOMDLevelPropertyObject
        {
            get { return ADOMDLevelPropertyBaseObject.ADOMDObject; }
        }

        public string Name
        {
            get { return ADOMDLevelPropertyBaseObject.Name; }
        }

        public string UniqueName
        {
            get { return ADOMDLevelPropertyBaseObject.UniqueName; }
        } 

        #endregion

        #endregion

        #region CREATORS

        /// <summary>
        /// oParentBILevel must not be null, because its AdomdType is read first. An unmatched type
        /// leaves no proxy, and the properties would then fail.
        /// </summary>
        internal BILevelProperty(object oADOMDLevelProperty, BILevel oParentBILevel)
        {
            this.AdomdType = oParentBILevel.AdomdType;
            switch (this.AdomdType)
            {
                case AdomdTypeEnum.ADOMDDBV8:
                    this.ADOMDBaseObject = new ADODBLevelPropertyProxy(this, oADOMDLevelProperty, oParentBILevel); 
                    break;
                case AdomdTypeEnum.AdomdClientV9:
                case AdomdTypeEnum.Mondrian:
                    this.ADOMDBaseObject = new AdomdClientV9LevelPropertyProxy(this, oADOMDLevelProperty, oParentBILevel); 
                    break;
            }
        }

        #endregion
    }
}
