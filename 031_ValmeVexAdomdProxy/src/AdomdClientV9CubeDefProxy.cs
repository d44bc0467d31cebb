/*
 * Wraps an AdomdClient CubeDef, whose name, description and caption are copied when properties are
 * populated. The property collection is built lazily from the cube of the same name on the
 * connection. GetSchemaObject turns a level or member unique name into the matching BILevel, or
 * into a new BIMember placed under its level in this cube's Dimensions tree. Both lazy paths look
 * the cube up again through the connection's Cubes by Name, so PopulateADOMDProperties must have
 * set Name first.
 */
using System.Data;
using ADODB;
using ADOMD;
using ValmeVex.Utility;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the AdomdClientCubeDefProxy class.
    /// </summary>
    internal class AdomdClientV9CubeDefProxy : ADOMDCubeDefBase
    {
        #region Fields
        /// <summary>
        /// Shared across all instances; counts level lookups that found no BILevel in the
        /// Dimensions tree.
        /// </summary>
        public static int GetSchemaObjectCount;
        #endregion

        private Microsoft.AnalysisServices.AdomdClient.CubeDef ADOMDClientCubeDef
        {
            get { return (Microsoft.AnalysisServices.AdomdClient.CubeDef)ADOMDObject; }
        }

        public override BIPropertyCollection Properties
        {
            get
            {
                // Filled on the first read and returned unchanged afterwards.
                if (base.Properties == null)
                {
                    BIProperty oBIProperty = null;

                    base.Properties = new BIPropertyCollection(BICubeDefObject.AdomdType);

                    foreach (Microsoft.AnalysisServices.AdomdClient.Property oADOMDProperty in ((Microsoft.AnalysisServices.AdomdClient.AdomdConnection)BICubeDefObject.BIConnectionObject.ADOMDConnectionObject).Cubes[this.Name].Properties)
                    {
                        oBIProperty = new BIProperty(oADOMDProperty.Name, oADOMDProperty.Value, BICubeDefObject);
                        base.Properties.AddProperty(oBIProperty);
                    }
                }
                return base.Properties;
            }
        }
        internal AdomdClientV9CubeDefProxy(BICubeDef oBICubeDef, object oCubeDef, BIConnection oBIConnection)
            : base(oBICubeDef, oCubeDef, oBIConnection) { }

        internal override object GetSchemaObject(Microsoft.AnalysisServices.AdomdClient.SchemaObjectType eSchemaObjectType, string strUniqueName)
        {

            Microsoft.AnalysisServices.AdomdClient.CubeDef oCubeDef = ((Microsoft.AnalysisServices.AdomdClient.AdomdConnection)BIConnectionObject.ADOMDConnectionObject).Cubes[this.Name];
            object oObject = oCubeDef.GetSchemaObject(eSchemaObjectType, strUniqueName);
            BIProxyManagerBase oReturnObject = null;

            switch (eSchemaObjectType)
            {
                case Microsoft.AnalysisServices.AdomdClient.SchemaObjectType.ObjectTypeLevel:
                    Microsoft.AnalysisServices.AdomdClient.Level oADOMDLevel = (Microsoft.AnalysisServices.AdomdClient.Level)oObject;
                    // The level's parent hierarchy and its parent dimension give the unique names
                    // used to walk down to the existing BILevel wrapper.
                    oReturnObject = Dimensions[oADOMDLevel.ParentHierarchy.ParentDimension.UniqueName].Hierarchies[oADOMDLevel.ParentHierarchy.UniqueName].Levels[oADOMDLevel.UniqueName];

                    if (oReturnObject == null) GetSchemaObjectCount++;
                    break;
                case Microsoft.AnalysisServices.AdomdClient.SchemaObjectType.ObjectTypeMember:
                    Microsoft.AnalysisServices.AdomdClient.Member oADOMDMember = (Microsoft.AnalysisServices.AdomdClient.Member)oObject;
                    // Slot 0 gets the catalog, slot 2 the cube name and slot 6 the member's level
                    // name. The other slots stay null and do not restrict.
                    object[] oRestrictions = new object[7];
                    oRestrictions[0] = BIConnectionObject.Database;
                    oRestrictions[2] = Name;
                    oRestrictions[6] = oADOMDMember.LevelName;
                    DataSet dataSet = ((AdomdClientV9ConnectionProxy)BIConnectionObject.ADOMDBaseObject).GetSchemaDataSet(Microsoft.AnalysisServices.AdomdClient.AdomdSchemaGuid.Levels, oRestrictions);
                    // The first row of the first table is used, so the restricted levels query
                    // must return at least one row or Rows[0] throws.
                    BILevel oBILevel = Dimensions[dataSet.Tables[0].Rows[0]["DIMENSION_UNIQUE_NAME"].ToString()].Hierarchies[dataSet.Tables[0].Rows[0]["HIERARCHY_UNIQUE_NAME"].ToString()].Levels[dataSet.Tables[0].Rows[0]["LEVEL_UNIQUE_NAME"].ToString()];
                    oReturnObject = new BIMember(oADOMDMember, oBILevel);
                    break;
            }
            // Null for any schema object type other than level or member.
            return oReturnObject;
        }

        #region OVERRIDES: Virtual Methods In Base Classes

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();

            Name = ADOMDClientCubeDef.Name;
            Description = ADOMDClientCubeDef.Description;
            Caption = ADOMDClientCubeDef.Caption;
        }

        #endregion
    }
}
