namespace ValmeVex.AdomdProxy
{
    using System;
    using System.Collections.Generic;

    using ADODB;
    using Microsoft.AnalysisServices.AdomdClient;

    /// <summary>
    /// Wrapper class for the ADOMD Level object.
    /// </summary>
    internal class ADOMDLevelProxy : ADOMDLevelBase
    {
        /// <summary>
        /// This is a convenience property for casting the ADOMD
        /// Level object into the appropriate format.
        /// </summary>
        private ADODB.Fields ADODBFields
        {
            get
            {
                // The wrapped object for this proxy is an ADODB Fields collection, one schema
                // rowset row for the level, not an ADO MD Level; the cast throws if another type
                // was passed in.
                return (ADODB.Fields)this.ADOMDObject;
            }
        }

        #region Public Properties (Dynamically Loaded)
        /// <summary>
        /// Property collection of the Level.
        /// </summary>
        public override BIPropertyCollection Properties
        {
            get
            {
                // Loaded once on first access; later calls return the cached collection even if
                // the server metadata changes.
                if (base.Properties == null)
                {
                    base.Properties = new BIPropertyCollection(AdomdTypeEnum.ADOMDDBV8);
                    // Restriction order follows the levels schema rowset: catalog, schema, cube,
                    // dimension, hierarchy, level name, level unique name. Nulls leave a column
                    // unrestricted.
                    object[] podRestrictions = new object[]
                        {
                            this.ParentBIHierarchyObject.BIConnectionObject.Database
                            , null
                            , this.ParentBIHierarchyObject.ParentDimension.BICubeDefObject.Name
                            , this.ParentBIHierarchyObject.ParentDimension.UniqueName
                            , this.ParentBIHierarchyObject.UniqueName
                            , null
                            , this.UniqueName
                        };
                    ADODB.Recordset oRecordSet = ((ADODBConnectionProxy)(this.ParentBIHierarchyObject.BIConnectionObject.ADOMDBaseObject)).GetSchemaRecordSet(ADODB.SchemaEnum.adSchemaLevels, podRestrictions);
                    while (!oRecordSet.EOF)
                    {
                        // Every column of every returned row becomes a property, so a level
                        // matching more than one row yields properties from all of them.
                        foreach (ADODB.Field oField in oRecordSet.Fields)
                        {
                            base.Properties.AddProperty(new BIProperty(oField.Name, oField.Value, this.BILevelObject));
                        }

                        oRecordSet.MoveNext();
                    }

                    // The recordset is closed here only on success; an exception while reading
                    // leaves it open.
                    oRecordSet.Close();
                    oRecordSet = null;
                }

                return base.Properties;
            }
        }
        #endregion Public Properties (Dynamically Loaded)

        #region Constructor / Destructor
        /// <summary>
        /// Constructs a BILevel wrapping a valid instance of an
        /// ADO MD.Net Level object.
        /// </summary>
        /// <param name="oBILevel">
        /// The BILevel object that is wrapping
        /// this instance.
        /// </param>
        /// <param name="oADOMDLevel">
        /// The ADO MD.Net Level object to
        /// be wrapped.
        /// </param>
        /// <param name="oParentBIHierarchy">
        /// The parent BIHierarchy object.
        /// </param>
        internal ADOMDLevelProxy(BILevel oBILevel, object oADOMDLevel, BIHierarchy oParentBIHierarchy)
            : base(oBILevel, oADOMDLevel, oParentBIHierarchy)
        {
        }
        #endregion Constructor / Destructor

        #region Public Methods

        /// <summary>
        /// Returns the members named by the given filters.
        /// </summary>
        /// <param name="oFilters">
        /// Filters whose property values hold the member unique names.
        /// </param>
        /// <returns>
        /// A BIMemberCollection containing the matching members.
        /// </returns>
        internal override BIMemberCollection GetMembers(long lStart, long lCount, string[] strProperties, params BIMemberFilter[] oFilters)
        {
            List<BIMember> oList = new List<BIMember>();
            // One schema lookup per filter, in filter order; each filter's PropertyValue is taken
            // as a member unique name. An empty filter array gives an empty collection.
            foreach (BIMemberFilter oFilter in oFilters)
            {
                // The cast assumes GetSchemaObject returns a BIMember; a null result is added to
                // the list as is.
                oList.Add((BIMember)this.BILevelObject
                    .ParentHierarchy
                    .ParentDimension
                    .BICubeDefObject
                    .GetSchemaObject(SchemaObjectType.ObjectTypeMember, oFilter.PropertyValue));
            }

            return new BIMemberCollection(oList, this.BILevelObject);
        }

        /// <summary>
        /// Returns the members in this level.
        /// </summary>
        /// <param name="lStart">
        /// The first member to 
        /// return.
        /// </param>
        /// <param name="lCount">
        /// The maximum number 
        /// of members to return.
        /// </param>
        /// <returns>
        /// A BIMemberCollection containing
        /// the members in the Level.
        /// </returns>
        internal override BIMemberCollection GetMembers(long lStart, long lCount)
        {
            // The subset subquery is skipped for the Measures dimension.
            if (this.ParentBIHierarchyObject.ParentDimension.Name == "[Measures]" || lStart == -1)
            {
                // lStart of -1 means all members: no SUBSET is added, so lCount is not used.
                lStart = -1;
                lCount = 0;
            }

            BIMemberCollection oMemberColl = null;
            String strCommand = "SELECT ";

            if (lStart > -1)
            {
                strCommand += "SUBSET (";
            }

            strCommand += "{";
            strCommand += this.UniqueName;
            strCommand += ".MEMBERS}";

            if (lStart > -1)
            {
                // Example: lStart 10 and lCount 5 give "SELECT SUBSET ({[Lvl].MEMBERS},10,5)  ON
                // COLUMNS FROM [Cube]".
                strCommand += "," + lStart + "," + lCount + ") ";
            }

            strCommand += " ON COLUMNS FROM ";
            // The cube name is wrapped in brackets without escaping, so a name containing ']'
            // produces invalid MDX.
            strCommand += "[" + this.ParentBIHierarchyObject.ParentDimension.ParentBICubeDefObject.Name + "]";
            BICommand oCommand = null;
            BICellSet oCellSet = null;

            // Any failure while building or running the query is swallowed, and the method returns
            // null instead of throwing.
            try
            {
                oCommand = new BICommand(
                    strCommand,
                    this.ParentBIHierarchyObject.BIConnectionObject,
                    this.ParentBIHierarchyObject.ParentDimension.ParentBICubeDefObject);

                if ((oCellSet = oCommand.ExecuteCellSet()) != null)
                {
                    oMemberColl = new BIMemberCollection(oCellSet, this.BILevelObject);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (oCommand != null)
                {
                    // Only the local reference to the cell set is dropped; the member collection
                    // built from it remains in use.
                    oCellSet = null;
                    try
                    {
                        // A failure during dispose is ignored so the finally block does not
                        // replace the result with an exception.
                        oCommand.Dispose();
                    }
                    catch (Exception)
                    {
                    }

                    oCommand = null;
                }
            }
            
            return oMemberColl;
        }

        #endregion Public Methods

        #region Internal Methods

        /// <summary>
        /// Populates the standard properties from the ADOMD object instance.
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // DBNull columns map to null; LEVEL_NUMBER and LEVEL_TYPE below have no such check,
            // and Convert.ToInt32 throws on DBNull.
            this.Name = DBNull.Value != this.ADODBFields["LEVEL_NAME"].Value ?
                        this.ADODBFields["LEVEL_NAME"].Value.ToString() : null;

            this.Caption = DBNull.Value != this.ADODBFields["LEVEL_CAPTION"].Value ?
                           this.ADODBFields["LEVEL_CAPTION"].Value.ToString() : null;

            this.Description = DBNull.Value != this.ADODBFields["DESCRIPTION"].Value ?
                               this.ADODBFields["DESCRIPTION"].Value.ToString() : null;

            this.UniqueName = DBNull.Value != this.ADODBFields["LEVEL_UNIQUE_NAME"].Value ?
                              this.ADODBFields["LEVEL_UNIQUE_NAME"].Value.ToString(): null;

            this.LevelNumber = Convert.ToInt32(this.ADODBFields["LEVEL_NUMBER"].Value);

            // The numeric LEVEL_TYPE is cast straight to the ADOMD.NET enum, so both must use the
            // same numbering.
            this.LevelType = (Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum)Convert.ToInt32(this.ADODBFields["LEVEL_TYPE"].Value);

            this.MemberCount = Convert.ToInt64(this.ADODBFields["LEVEL_CARDINALITY"].Value);
        }
        #endregion Internal Methods
    }
}
