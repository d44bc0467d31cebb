/*
 * Public wrapper for one member. The constructor copies AdomdType from the level or position the
 * member was reached through, builds the matching back-end proxy from this wrapper, the raw member
 * and that parent, and stores it so population runs at once. Every property and method then
 * forwards to the proxy. Some reads depend on the back end and the parent: with the ADOMD.NET
 * proxy, Type throws for members reached from a position, and Parent always throws.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    public class BIMember : BIProxyManagerBase
    {
        #region private properties

        private ADOMDMemberBase ADOMDMemberBaseObject
        {
            get
            {
                return (ADOMDMemberBase)this.ADOMDBaseObject;
            }
        }

        #endregion

        #region public properties

        public Object ADOMDMemberObject
        {
            get
            {
                return ADOMDMemberBaseObject.ADOMDObject;
            }
        }
        public String Name
        {
            get
            {
                return ADOMDMemberBaseObject.Name;
            }
        }
        public String UniqueName
        {
            get
            {
                return ADOMDMemberBaseObject.UniqueName;
            }
        }
        public String Description
        {
            get
            {
                return ADOMDMemberBaseObject.Description;
            }
        }
        public Int32 LevelDepth
        {
            get
            {
                return ADOMDMemberBaseObject.LevelDepth;
            }
        }
        public Microsoft.AnalysisServices.AdomdClient.MemberTypeEnum Type
        {
            get
            {
                return ADOMDMemberBaseObject.Type;
            }
        }
        public String LevelName
        {
            get
            {
                return ADOMDMemberBaseObject.LevelName;
            }
        }
        public String Caption
        {
            get
            {
                return ADOMDMemberBaseObject.Caption;
            }
        }
        public Int64 ChildCount
        {
            get
            {
                return ADOMDMemberBaseObject.ChildCount;
            }
        }
        public BIMemberPropertyCollection MemberProperties
        {
            get
            {
                return ADOMDMemberBaseObject.MemberProperties;
            }
        }

        /// <summary>
        /// The proxy computes this on the first read and caches it when non-null. For a member
        /// reached from a position, it is looked up through the cube definition.
        /// </summary>
        public BILevel ParentLevel
        {
            get
            {
                return ADOMDMemberBaseObject.ParentLevel;
            }
        }

        public BIMember Parent
        {
            get
            {
                return ADOMDMemberBaseObject.Parent;
            }
        }

        #endregion

        #region ctors

        internal BIMember(object oADOMDMember, BIMemberParent oBIMemberParent)
        {
            // Must come first, because the branch below reads AdomdType to pick the proxy.
            base.AdomdType = oBIMemberParent.AdomdType;

            if (AdomdTypeEnum.ADOMDDBV8 == base.AdomdType)
            {
                base.ADOMDBaseObject = new ADOMDMemberProxy(this,
                                                            oADOMDMember,
                                                            oBIMemberParent);
            }
            else if (AdomdTypeEnum.AdomdClientV9 == base.AdomdType
                    || AdomdTypeEnum.Mondrian == base.AdomdType)
            {
                base.ADOMDBaseObject = new AdomdClientV9MemberProxy(this,
                                                            oADOMDMember,
                                                            oBIMemberParent);
            }
        }

        #endregion

        #region methods

        /// <summary>
        /// Forwards to the proxy. The ADOMD.NET proxy asks the provider member to fetch all its
        /// properties; the base implementation does nothing.
        /// </summary>
        public void FetchAllProperties()
        {
            ADOMDMemberBaseObject.FetchAllProperties();
        }

        /// <summary>
        /// Returns the proxy's collection, or null if the proxy keeps the base implementation. The
        /// ADOMD.NET proxy wraps the children under this member's own parent object.
        /// </summary>
        public BIMemberCollection GetChildren(long lStart, long lCount)
        {
            return ADOMDMemberBaseObject.GetChildren(lStart, lCount);
        }

        #endregion
    }//end of class
}//end of namespace

// end of file
