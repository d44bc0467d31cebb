/*
 * Adapts a cube described through the older ADODB/ADOMD COM libraries. The wrapped object is an
 * ADODB Fields set from which CUBE_NAME and DESCRIPTION are read. Properties are built lazily from
 * the cubes schema rowset. GetSchemaObject resolves a level or member unique name through an ADOMD
 * catalog, then maps it onto the existing Dimensions, Hierarchies and Levels tree of this cube.
 * COM objects fetched along the way are released explicitly once their values have been read.
 */
using System;
using ADODB;
using ADOMD;
using ValmeVex.Utility;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the ADOMDCubeDefProxy class.
    /// </summary>
    internal class ADOMDCubeDefProxy : ADOMDCubeDefBase
    {
        private ADODB.Fields ADODBFields
        {
            get { return (ADODB.Fields)ADOMDObject; }
        }

        public override BIPropertyCollection Properties
        {
            get
            {
                // Built once: the first read fills the collection and later reads return it
                // unchanged.
                if (base.Properties == null)
                {
                    BIProperty oBIProperty = null;

                    base.Properties = new BIPropertyCollection(BICubeDefObject.AdomdType);

                    // Restriction slots follow the schema rowset's order. Slot 0 carries the
                    // catalog (the connection's database) and slot 2 the cube name; slot 1 is left
                    // null so it does not restrict.
                    object[] oRestrictions = new object[3];
                    oRestrictions[0] = BIConnectionObject.Database;
                    oRestrictions[2] = Name;

                    ADODB.Recordset oRecordSet = ((ADODBConnectionProxy)BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(ADODB.SchemaEnum.adSchemaCubes, oRestrictions);

                    while (!oRecordSet.EOF)
                    {
                        // Every name in CubeDefPropertiesEnum must exist as a column in the
                        // rowset, because the field is looked up by that name.
                        foreach (string strPropertyName in Enum.GetNames(typeof(CubeDefPropertiesEnum)))
                        {
                            oBIProperty = new BIProperty(oRecordSet.Fields[strPropertyName].Name, oRecordSet.Fields[strPropertyName].Value, BICubeDefObject);
                            base.Properties.AddProperty(oBIProperty);
                        }
                        oRecordSet.MoveNext();
                    }
                    // The recordset is closed and its COM reference is released before the
                    // collection is returned.
                    oRecordSet.Close();
                    InteropServicesHelper.ReleaseComObject(oRecordSet);
                    oRecordSet = null;
                    GC.Collect();

                    GC.WaitForPendingFinalizers();
                }
                return base.Properties;
            }
        }
        internal ADOMDCubeDefProxy(BICubeDef oBICubeDef, object oADODBFields, BIConnection oBIConnection)
            : base(oBICubeDef, oADODBFields, oBIConnection) { }

        internal override object GetSchemaObject(Microsoft.AnalysisServices.AdomdClient.SchemaObjectType eSchemaObjectType, string strUniqueName)
        {
            BIProxyManagerBase oReturnObject = null;

            object[] oRestrictions = null;
            ADODB.Recordset oRecordSet = null;

            ADOMD.Catalog oCatalog = null;
            ADOMD.CubeDefs oCubeDefs = null;
            ADOMD.CubeDef oCubeDef = null;

            try
            {
                // A catalog bound to the connection's ADODB connection gives access to the ADOMD
                // CubeDef of this cube by its name.
                oCatalog = new ADOMD.CatalogClass();
                oCatalog.ActiveConnection = (ADODB.ConnectionClass)BIConnectionObject.ADOMDConnectionObject;

                oCubeDefs = oCatalog.CubeDefs;
                oCubeDef = oCubeDefs[Name];

                switch (eSchemaObjectType)
                {
                    // For a level, the dimension, hierarchy and level unique names from the ADOMD
                    // level's properties pick the matching BILevel out of this cube's Dimensions
                    // tree. The result is the existing wrapper, not a new one.
                    case Microsoft.AnalysisServices.AdomdClient.SchemaObjectType.ObjectTypeLevel:
                        ADOMD.Level oADOMDLevel = (ADOMD.Level)oCubeDef.GetSchemaObject(ADOMD.SchemaObjectTypeEnum.adschemaLevel, strUniqueName);

                        oReturnObject = Dimensions[oADOMDLevel.Properties["DIMENSION_UNIQUE_NAME"].Value.ToString()].Hierarchies[oADOMDLevel.Properties["HIERARCHY_UNIQUE_NAME"].Value.ToString()].Levels[oADOMDLevel.Properties["LEVEL_UNIQUE_NAME"].Value.ToString()];

                        InteropServicesHelper.ReleaseComObject(oADOMDLevel);
                        break;

                    // For a member, the levels rowset is restricted by catalog, cube and the
                    // member's level name. The unique names in its current row locate the BILevel
                    // that becomes the parent of the new BIMember.
                    case Microsoft.AnalysisServices.AdomdClient.SchemaObjectType.ObjectTypeMember:
                        ADOMD.Member oADOMDMember = (ADOMD.Member)oCubeDef.GetSchemaObject(ADOMD.SchemaObjectTypeEnum.adschemaMember, strUniqueName);

                        oRestrictions = new object[7];
                        oRestrictions[0] = BIConnectionObject.Database;
                        oRestrictions[2] = Name;
                        oRestrictions[6] = oADOMDMember.LevelName;

                        oRecordSet = ((ADODBConnectionProxy)BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(ADODB.SchemaEnum.adSchemaLevels, oRestrictions);

                        BILevel oBILevel = Dimensions[oRecordSet.Fields["DIMENSION_UNIQUE_NAME"].Value.ToString()].Hierarchies[oRecordSet.Fields["HIERARCHY_UNIQUE_NAME"].Value.ToString()].Levels[oRecordSet.Fields["LEVEL_UNIQUE_NAME"].Value.ToString()];
                        oReturnObject = new BIMember(oADOMDMember, oBILevel);

                        InteropServicesHelper.ReleaseComObject(oADOMDMember);
                        oRecordSet.Close();
                        // Nulled after closing so the finally block does not close it a second
                        // time.
                        oRecordSet = null;
                        break;
                }
            }
            finally
            {
                InteropServicesHelper.ReleaseComObject(oCatalog);
                InteropServicesHelper.ReleaseComObject(oCubeDefs);
                InteropServicesHelper.ReleaseComObject(oCubeDef);
                if (oRecordSet != null)
                {
                    oRecordSet.Close();
                    oRecordSet = null;
                }

            }

            // Null for any schema object type other than level or member, since such types fall
            // through the switch.
            return oReturnObject;
        }

        #region OVERRIDES: Virtual Methods In Base Classes

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();

            // DBNull columns become null rather than the string form of DBNull.
            Name = (System.DBNull.Value != ADODBFields["CUBE_NAME"].Value) ? ADODBFields["CUBE_NAME"].Value.ToString() : null;
            Description = (System.DBNull.Value != ADODBFields["DESCRIPTION"].Value) ? ADODBFields["DESCRIPTION"].Value.ToString() : null;

        }
        #endregion
    }
}
