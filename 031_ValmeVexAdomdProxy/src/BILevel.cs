/*
 * Public wrapper for one level that can also act as the parent of members. At construction it
 * copies AdomdType from the parent hierarchy, then picks and stores the matching back-end proxy,
 * which populates the proxy at once. Every public value and both GetMembers overloads delegate to
 * that proxy. Because its MemberParentType is BILevel, member proxies can cast their
 * BIMemberParent back to this class, for example when resolving a member's parent level.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    public class BILevel : BIMemberParent
    {
        #region internal properties

        private ADOMDLevelBase ADOMDLevelBaseObject
        {
            get
            {
                return (ADOMDLevelBase)this.ADOMDBaseObject;
            }
        }

        #endregion

        #region internal properties

        /// <summary>
        /// Always BILevel. AdomdClientV9MemberProxy checks this value before casting its parent
        /// object to BILevel and before copying the member type.
        /// </summary>
        internal override BIMemberParent.MemberParentTypeEnum MemberParentType
        {
            get
            {
                return BIMemberParent.MemberParentTypeEnum.BILevel;
            }
        }

        /// <summary>
        /// Reached through ParentHierarchy, so it depends on the hierarchy passed at construction.
        /// </summary>
        internal BIConnection BIConnectionObject
        {
            get
            {
                return ParentHierarchy.BIConnectionObject;
            }
        }

        #endregion

        #region public properties

        public Object ADOMDLevelObject
        {
            get
            {
                return ADOMDLevelBaseObject.ADOMDObject;
            }
        }

        public String Name
        {
            get
            {
                return ADOMDLevelBaseObject.Name;
            }
        }

        public String Description
        {
            get
            {
                return ADOMDLevelBaseObject.Description;
            }
        }

        public String Caption
        {
            get
            {
                return ADOMDLevelBaseObject.Caption;
            }
        }

        public String UniqueName
        {
            get
            {
                return ADOMDLevelBaseObject.UniqueName;
            }
        }

        public Int32 LevelNumber
        {
            get
            {
                return ADOMDLevelBaseObject.LevelNumber;
            }
        }

        public Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum LevelType
        {
            get
            {
                return ADOMDLevelBaseObject.LevelType;
            }
        }

        public BIHierarchy ParentHierarchy
        {
            get
            {
                return ADOMDLevelBaseObject.ParentBIHierarchyObject;
            }
        }

        public BILevelPropertyCollection LevelProperties
        {
            get
            {
                return ADOMDLevelBaseObject.LevelProperties;
            }
        }

        public BIPropertyCollection Properties
        {
            get
            {
                return ADOMDLevelBaseObject.Properties;
            }
        }
        /// <summary>
        /// Set by the proxy during population; it stays zero if the proxy never assigns it.
        /// </summary>
        public Int64 MemberCount
        {
            get
            {
                return ADOMDLevelBaseObject.MemberCount;
            }
        }
        #endregion

        #region ctors

        internal BILevel(Object oADOMDLevel, BIHierarchy oParentBIHierarchy)
        {
            // Copied before the proxy is chosen, because the branch reads it. Members created
            // under this level copy it again from here.
            base.AdomdType = oParentBIHierarchy.AdomdType;

            // AdomdClientV9 and Mondrian share one proxy; any other type leaves ADOMDBaseObject
            // null.
            if (AdomdTypeEnum.ADOMDDBV8 == base.AdomdType)
            {
                base.ADOMDBaseObject = new ADOMDLevelProxy(this, oADOMDLevel, oParentBIHierarchy);
            }
            else if (AdomdTypeEnum.AdomdClientV9 == base.AdomdType
                    || AdomdTypeEnum.Mondrian == base.AdomdType)
            {
                base.ADOMDBaseObject = new AdomdClientV9LevelProxy(this, oADOMDLevel, oParentBIHierarchy);
            }
        }
        #endregion

        #region methods

        /// <summary>
        /// The arguments pass through unchanged. The result is whatever the proxy returns, which is
        /// null for a proxy that keeps the ADOMDLevelBase implementation.
        /// </summary>
        public BIMemberCollection GetMembers(long lStart, long lCount, string[] strProperties,
            params BIMemberFilter[] oFilters)
        {
            return ADOMDLevelBaseObject.GetMembers(lStart, lCount, strProperties, oFilters);
        }

        public BIMemberCollection GetMembers(long lStart, long lCount)
        {
            return ADOMDLevelBaseObject.GetMembers(lStart, lCount);
        }
        #endregion
    }//end of class
}//end of namespace

//end of file
