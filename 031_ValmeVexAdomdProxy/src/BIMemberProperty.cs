/*
 * Public wrapper for one property of a member. It copies AdomdType from the owning member, builds
 * a back-end proxy from the raw property and the member, and stores the proxy, which populates it
 * at once. Name, Value and the raw object are then read from that proxy.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    public class BIMemberProperty : BIProxyManagerBase
    {
        #region private members

        /// <summary>
        /// The owning member, which is also handed to the proxy.
        /// </summary>
        private BIMember _oParentBIMember;

        #endregion

        #region private methods

        private ADOMDMemberPropertyBase ADOMDMemberPropertyBaseObject
        {
            get
            {
                return (ADOMDMemberPropertyBase)this.ADOMDBaseObject;
            }
        }

        #endregion

        public Object ADOMDMemberPropertyObject
        {
            get
            {
                return ADOMDMemberPropertyBaseObject.ADOMDObject;
            }
        }

        public String Name
        {
            get
            {
                return ADOMDMemberPropertyBaseObject.Name;
            }
        }

        public Object Value
        {
            get
            {
                return ADOMDMemberPropertyBaseObject.Value;
            }
        }

        #region ctors

        internal BIMemberProperty(Object oADOMDMemberProperty, BIMember oParentBIMember)
        {
            this._oParentBIMember = oParentBIMember;


            // Set before the branch that reads it. ADOMDDBV8 selects the ADODB proxy,
            // AdomdClientV9 and Mondrian select the ADOMD.NET one, and any other type leaves
            // ADOMDBaseObject null.
            base.AdomdType = oParentBIMember.AdomdType;

            if (AdomdTypeEnum.ADOMDDBV8 == base.AdomdType)
            {
                base.ADOMDBaseObject = new ADODBMemberPropertyProxy(oADOMDMemberProperty, oParentBIMember);
            }
            else if ((AdomdTypeEnum.AdomdClientV9 == base.AdomdType || AdomdTypeEnum.Mondrian == base.AdomdType))
            {
                base.ADOMDBaseObject = new AdomdClientV9MemberPropertyProxy(oADOMDMemberProperty, oParentBIMember);
            }

        }
        #endregion
    }//end of class
}//end of namespace

//end of file
