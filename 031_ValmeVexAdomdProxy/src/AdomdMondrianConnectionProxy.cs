/*
 * Adapts schema-rowset requests to a Mondrian server through ADOMD.NET. GetSchemaDataSet maps the
 * schema Guid to a rowset name with SchemaEnumMapping, pairs the caller's positional restriction
 * values with the column names from GetConstraintColumnNames, and queries the inherited
 * AdomdClientConnection. It then adds extra columns to measure and member results before returning
 * them. Both constructors pass straight through to the base connection proxy.
 */
using System;
using ValmeVex.Utility;
using Microsoft.AnalysisServices.AdomdClient;

using System.Collections.Generic;
using System.Data;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Proxy around AdomdClient ADOMD Object Model
    /// </summary>
    internal class AdomdMondrianConnectionProxy : AdomdClientV9ConnectionProxy
    {


        # region Product Specific Constructors

        /// <summary>
        /// AdomdClient ADOMD Object Model Specific Constructor 
        /// </summary>
        /// <param name="oBIConnection">Generic BIConnection obect</param>
        internal AdomdMondrianConnectionProxy(BIConnection oBIConnection)
            : this(oBIConnection, null)
        {
        }

        /// <summary>
        /// AdomdClient ADOMD Object Model Specific Constructor
        /// </summary>
        /// <param name="oBIConnection">Generic BIConnection obect</param>
        /// <param name="strConnectionString">ADOMD.Net connection string</param>
        internal AdomdMondrianConnectionProxy(BIConnection oBIConnection, string strConnectionString)
            : base(oBIConnection, strConnectionString)
        {
        }
        #endregion

        # region Product Specific Methods

   

        /// <summary>
        /// Retrieve Cube Information
        /// </summary>
        /// <param name="oSchema">Guid indicating the type of schema to be retrieved</param>
        /// <param name="oRestrictions">Restrictions array</param>
        /// <returns>Dataset</returns>
        internal override DataSet GetSchemaDataSet(Guid oSchema, object[] oRestrictions)
        {
            // Declarations 
            AdomdRestrictionCollection oRestrictionCollection = null;
            // Stays unassigned when there are no restrictions; it is only read inside the branch
            // that fills it.
            List<String> oRestrictionColumnList;
            String strSchemaEnum = SchemaEnumMapping.GetSchemaEnumMondrian(oSchema);

            // An empty array leaves the collection null, so the schema call gets null and no
            // restrictions. A null array throws here.
            if (oRestrictions.Length > 0)
            {
                oRestrictionCollection = new AdomdRestrictionCollection();
               
                // The list's order matters: restriction values are matched to names by index, not
                // by name.
                oRestrictionColumnList = GetConstraintColumnNames(strSchemaEnum);
                // Values pair with columns by position. For MDSCHEMA_CUBES, three values go to
                // CATALOG_NAME, SCHEMA_NAME and CUBE_NAME in that order. A fourth value would
                // index past the three-name list and throw ArgumentOutOfRangeException. A rowset
                // with no case in the switch yields an empty list, so any restriction for it
                // throws.
                for (int i = 0; i < oRestrictions.Length; i++)
                {
                    oRestrictionCollection.Add(oRestrictionColumnList[i], oRestrictions[i]);
                }
            }
            // Uses the connection exposed by the base proxy, so that connection must already exist
            // when this is called.
            DataSet oDataSet = this.AdomdClientConnection.GetSchemaDataSet(strSchemaEnum, oRestrictionCollection);

            // Guards the Tables[0] accesses below. An empty DataSet is returned unchanged.
            if(oDataSet.Tables.Count > 0)
            {
                switch (strSchemaEnum)
                {
                    case "MDSCHEMA_MEASURES":
                        // Columns.Add(string) creates string-typed columns that hold DBNull in
                        // existing rows. If the server already returned a column with one of these
                        // names, Add throws DuplicateNameException.
                        oDataSet.Tables[0].Columns.Add("NUMERIC_PRECISION");
                        oDataSet.Tables[0].Columns.Add("NUMERIC_SCALE");
                        oDataSet.Tables[0].Columns.Add("MEASURE_UNITS");
                        oDataSet.Tables[0].Columns.Add("EXPRESSION");
                        // Only EXPRESSION is filled, with an empty string. NUMERIC_PRECISION,
                        // NUMERIC_SCALE and MEASURE_UNITS stay DBNull in every row.
                        foreach (DataRow oDataRow in oDataSet.Tables[0].Rows)
                        {
                            oDataRow["EXPRESSION"] = "";
                        }
                        
                        break;

                   case "MDSCHEMA_MEMBERS":
                        // The added DESCRIPTION column is left DBNull for every member row.
                        oDataSet.Tables[0].Columns.Add("DESCRIPTION");
                        break;
                    default:
                        break;

                }
            }

            return oDataSet;
        }

        /// <summary>
        /// Returns the restriction column names for a rowset, in the order callers must supply
        /// values. Unknown rowset names fall through the switch and give an empty list rather than
        /// null.
        /// </summary>
        private List<String> GetConstraintColumnNames(String strSchemaEnum)
        {
            List<String> strRestrictionsList = new List<string>();
            
            switch (strSchemaEnum)
            {
                case "DBSCHEMA_CATALOGS":
                    strRestrictionsList.Add("CATALOG_NAME");
                    break;
                // Hierarchies take six restrictions; DIMENSION_UNIQUE_NAME comes before
                // HIERARCHY_NAME, so a caller skipping a position must pass a placeholder value.
                case "MDSCHEMA_HIERARCHIES":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    strRestrictionsList.Add("DIMENSION_UNIQUE_NAME");
                    strRestrictionsList.Add("HIERARCHY_NAME");
                    strRestrictionsList.Add("HIERARCHY_UNIQUE_NAME");
                    break;
                case "MDSCHEMA_DIMENSIONS":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    strRestrictionsList.Add("DIMENSION_NAME");
                    strRestrictionsList.Add("DIMENSION_UNIQUE_NAME");
                    break;
                case "MDSCHEMA_LEVELS":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    strRestrictionsList.Add("DIMENSION_UNIQUE_NAME");
                    strRestrictionsList.Add("HIERARCHY_UNIQUE_NAME");
                    strRestrictionsList.Add("LEVEL_NAME");
                    strRestrictionsList.Add("LEVEL_UNIQUE_NAME");
                    break;
                // Members has the longest list at twelve names, so at most twelve restriction
                // values are accepted for this rowset.
                case "MDSCHEMA_MEMBERS":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    strRestrictionsList.Add("DIMENSION_UNIQUE_NAME");
                    strRestrictionsList.Add("HIERARCHY_UNIQUE_NAME");
                    strRestrictionsList.Add("LEVEL_UNIQUE_NAME");
                    strRestrictionsList.Add("LEVEL_NUMBER");
                    strRestrictionsList.Add("MEMBER_NAME");
                    strRestrictionsList.Add("MEMBER_UNIQUE_NAME");
                    strRestrictionsList.Add("MEMBER_CAPTION");
                    strRestrictionsList.Add("MEMBER_TYPE");
                    strRestrictionsList.Add("TREE_OP");
                    break;
                case "MDSCHEMA_SETS":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    strRestrictionsList.Add("SET_NAME");
                    strRestrictionsList.Add("SCOPE");
                    break;
                // These five names line up with the first five positions of a measures restriction
                // array; the columns added after the query are not restrictable here.
                case "MDSCHEMA_MEASURES":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    strRestrictionsList.Add("MEASURE_NAME");
                    strRestrictionsList.Add("MEASURE_UNIQUE_NAME");
                    break;
                case "MDSCHEMA_CUBES":
                    strRestrictionsList.Add("CATALOG_NAME");
                    strRestrictionsList.Add("SCHEMA_NAME");
                    strRestrictionsList.Add("CUBE_NAME");
                    break;
            }

            return strRestrictionsList;


        }

        # endregion
    }
}
