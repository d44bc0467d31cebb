/*
 * Member proxy for the ADOMD.NET client back end; the wrapped object is an AdomdClient Member
 * whose values are copied into the base during population. Member properties and children are
 * built from the provider member. The parent level is taken directly when the member came from a
 * level. When it came from a position, the code walks position, axis, cell set and cube
 * definition, then looks the level up by dimension, hierarchy and level names. Parent always
 * throws in this class.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class AdomdClientV9MemberProxy : ADOMDMemberBase
    {
        #region internal properties

        private Microsoft.AnalysisServices.AdomdClient.Member AdomdClientMember
        {
            get
            {
                return (Microsoft.AnalysisServices.AdomdClient.Member)ADOMDObject;
            }
        }

        /// <summary>
        /// Built from the provider member's property collection on the first read, then reused
        /// through the base getter.
        /// </summary>
        internal override BIMemberPropertyCollection MemberProperties
        {
            get
            {
                if (BIMemberPropertyCollectionObject == null)
                {
                    BIMemberPropertyCollectionObject = new BIMemberPropertyCollection(AdomdClientMember.MemberProperties,
                        BIMemberObject);
                }
                return base.MemberProperties;
            }
        }

        internal override BIMember Parent
        {
            get
            {
                throw new System.Exception("AdomdClientV9MemberProxy.Parent not implemented yet.");
            }
        }

        #endregion

        #region ctors

        internal AdomdClientV9MemberProxy(BIMember oBIMember,
            object oADOMDMember,
            BIMemberParent oBIMemberParent)
            : base(oBIMember, oADOMDMember, oBIMemberParent)
        {
        }

        #endregion

        #region methods

        internal override void FetchAllProperties()
        {
            AdomdClientMember.FetchAllProperties();
        }

        #endregion

        #region internal methods


        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            Name = AdomdClientMember.Name;
            Description = AdomdClientMember.Description;
            UniqueName = AdomdClientMember.UniqueName;
            LevelDepth = AdomdClientMember.LevelDepth;
            // Type is copied only for members reached from a level. For members on a position the
            // field stays null, and reading Type throws.
            if (BIMemberParentObject.MemberParentType == BIMemberParent.MemberParentTypeEnum.BILevel)
            {
                Type = AdomdClientMember.Type;
            }
            LevelName = AdomdClientMember.LevelName;
            Caption = AdomdClientMember.Caption;
            ChildCount = AdomdClientMember.ChildCount;
        }

        /// <summary>
        /// Each call asks the provider for the requested children and wraps them under the same
        /// BIMemberParent as this member.
        /// </summary>
        internal override BIMemberCollection GetChildren(long lStart, long lCount)
        {
            return new BIMemberCollection(AdomdClientMember.GetChildren(lStart,lCount),
                                          BIMemberParentObject);
        }
 
        #endregion

        #region protected methods

        protected override BILevel GetParentLevel()
        {
            // The base result is discarded; it is always null.
            base.GetParentLevel();
            BILevel oResultBILevel = null;
            if (BIMemberParentObject.MemberParentType == BIMemberParent.MemberParentTypeEnum.BIPosition)
            {
                BICubeDef oParentBICubeDef = ((BIPosition)BIMemberParentObject).ParentBIAxisObject.ParentBICellSetObject.BICubeDefObject;
                // Both unique names come from the provider level's properties. The cube
                // definition's collections are then indexed by dimension unique name, hierarchy
                // unique name and level name, in that order.
                String strHierarchyUName = AdomdClientMember.ParentLevel.Properties["HIERARCHY_UNIQUE_NAME"].Value.ToString();
                String strParentDimensionUname = AdomdClientMember.ParentLevel.Properties["DIMENSION_UNIQUE_NAME"].Value.ToString();
                oResultBILevel =
                    (oParentBICubeDef.Dimensions[strParentDimensionUname].Hierarchies[strHierarchyUName].Levels[AdomdClientMember.LevelName]);
            }
            else if (BIMemberParentObject.MemberParentType == BIMemberParent.MemberParentTypeEnum.BILevel)
            {
                oResultBILevel = (BILevel)BIMemberParentObject;
            }
            return oResultBILevel;
        }
        #endregion
    }//end of class
}//end of namepsace

//end of file
