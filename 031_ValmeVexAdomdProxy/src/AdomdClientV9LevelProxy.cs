/*
 * Adapts an AdomdClient level for the AdomdClientV9 path. Basic metadata is copied from the
 * wrapped level. Level properties and members are fetched fresh from the parent connection: the
 * code goes through the cube named by the parent hierarchy chain, and for members it looks the
 * level up by unique name. Results come back as BI wrapper collections tied to this level's
 * BILevel.
 */
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for AdomdClientV9LevelProxy.
    /// </summary>
    internal class AdomdClientV9LevelProxy : ADOMDLevelBase
    {
        #region PRIVATE_METHODS

        /// <summary>
        /// Typed view of ADOMDObject, used only by PopulateADOMDProperties.
        /// </summary>
        private MSADOMD.Level ADOMDClientLevel { get { return (MSADOMD.Level)this.ADOMDObject; } }

        #endregion

        #region PROTECTED_INTERFACE

        #region PROTECTED_OVERRIDES

        public override BIPropertyCollection Properties
        {
            get
            {
                // Built on the first read only. The level is found by walking the connection's
                // Cubes, Dimensions, Hierarchies and Levels collections by name, using the names
                // of the parent BI objects. Each property becomes a BIProperty holding its name
                // and value.
                if (base.Properties == null)
                {
                    base.Properties = new BIPropertyCollection(AdomdTypeEnum.AdomdClientV9);
                    foreach (MSADOMD.Property oProperty in ((MSADOMD.AdomdConnection)this.BILevelObject.BIConnectionObject.ADOMDConnectionObject).Cubes[this.BILevelObject.ParentHierarchy.ParentDimension.ParentBICubeDefObject.Name].
                        Dimensions[this.BILevelObject.ParentHierarchy.ParentDimension.Name].Hierarchies[this.BILevelObject.ParentHierarchy.Name].Levels[this.BILevelObject.Name].Properties)
                    {
                        base.Properties.AddProperty(new BIProperty(oProperty.Name, oProperty.Value, this.BILevelObject));
                    }
                }

                return base.Properties;
            }
        }

        #endregion

        #endregion

        #region CREATORS

        internal AdomdClientV9LevelProxy(BILevel oBILevel, object oADOMDLevel, BIHierarchy oParentBIHierarchy) : base(oBILevel, oADOMDLevel, oParentBIHierarchy) { }

        #endregion

        internal override BIMemberCollection GetMembers(long lStart, long lCount, string[] strProperties, params BIMemberFilter[] oFilters)
        {
            // Each BI filter is turned into an AdomdClient MemberFilter with the same name, type
            // and value. When params gets no filters the array is empty and GetMembers runs
            // unfiltered.
            MSADOMD.MemberFilter[] oFilterMembers = new Microsoft.AnalysisServices.AdomdClient.MemberFilter[oFilters.Length];

            for (int iCnt = 0; iCnt < oFilters.Length; iCnt++)
            {
                oFilterMembers[iCnt] = new Microsoft.AnalysisServices.AdomdClient.MemberFilter(oFilters[iCnt].PropertyName, oFilters[iCnt].FilterType, oFilters[iCnt].PropertyValue);
                
            }

            // The level is fetched again by unique name from the parent cube, not taken from the
            // wrapped object. UniqueName must therefore have been populated before this call.
            MSADOMD.Level level = (MSADOMD.Level)((MSADOMD.AdomdConnection)ParentBIHierarchyObject.BIConnectionObject.ADOMDConnectionObject).Cubes[this.ParentBIHierarchyObject.ParentDimension.ParentBICubeDefObject.Name].GetSchemaObject(MSADOMD.SchemaObjectType.ObjectTypeLevel, this.UniqueName);
            // lStart and lCount are passed through unchanged, so the server does the paging; for
            // example (10, 5) asks for five members starting at offset 10.
            MSADOMD.MemberCollection oADOMDMemberCollection = level.GetMembers(lStart, lCount, strProperties, oFilterMembers);

            return new BIMemberCollection(oADOMDMemberCollection, this.BILevelObject);
        }

        internal override BIMemberCollection GetMembers(long lStart, long lCount)
        {
            // Same lookup as the filtered overload, calling the two-argument GetMembers with no
            // property list or filters.
            MSADOMD.MemberCollection oADOMDMemberCollection = ((MSADOMD.Level)((MSADOMD.AdomdConnection)this.ParentBIHierarchyObject.BIConnectionObject.ADOMDConnectionObject).Cubes[this.ParentBIHierarchyObject.ParentDimension.ParentBICubeDefObject.Name].GetSchemaObject(MSADOMD.SchemaObjectType.ObjectTypeLevel, this.UniqueName)).GetMembers(lStart, lCount);
            return new BIMemberCollection(oADOMDMemberCollection, this.BILevelObject);
        }

        #region PUBLIC_OVERRIDES

        /// <summary>
        /// Copies the wrapped level's metadata into the base once it has populated its own fields,
        /// including the UniqueName that both GetMembers overloads rely on.
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            this.Name = this.ADOMDClientLevel.Name;
            this.Description = this.ADOMDClientLevel.Description;
            this.UniqueName = this.ADOMDClientLevel.UniqueName;
            this.Caption = this.ADOMDClientLevel.Caption;
            this.LevelNumber = this.ADOMDClientLevel.LevelNumber;
            this.LevelType = this.ADOMDClientLevel.LevelType;
            this.MemberCount = this.ADOMDClientLevel.MemberCount;
        }

        #endregion
    }
}
