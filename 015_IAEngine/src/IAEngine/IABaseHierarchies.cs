using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace IAEngine
{
	/// <summary>
	/// Hierarchies of one dimension: name, caption, unique name, description, default member, all
	/// member, structure, dimension, display folder, and whether the unique name lacks the
	/// dimension (a cube before 2005).
	/// </summary>
	internal class IABaseHierarchies
	{
		static object Column(DataRow r, string aName)
		{
			return r.Table.Columns.Contains(aName) ? r[aName] : DBNull.Value;
		}

		internal static void Load(IABaseSession aSession, string aDimensionName, IABase.LoadDelegate byMethod)
		{
			try
			{
				DataTable t = aSession.schemaConnection(aDimensionName).GetSchemaDataSet(AdomdSchemaGuid.Hierarchies, new object[] { null, null, aSession.cubeName, aDimensionName }).Tables[0];
				foreach (DataRow r in t.Rows)
					byMethod(new object[] { r["HIERARCHY_NAME"], r["HIERARCHY_CAPTION"], r["HIERARCHY_UNIQUE_NAME"], r["DESCRIPTION"],
						r["DEFAULT_MEMBER"], r["ALL_MEMBER"], Column(r, "STRUCTURE"), r["DIMENSION_UNIQUE_NAME"], Column(r, "HIERARCHY_DISPLAY_FOLDER"),
						Convert.ToString(r["HIERARCHY_UNIQUE_NAME"]) == Convert.ToString(r["DIMENSION_UNIQUE_NAME"]) });
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_HIER, "Base - hierarchies", "Getting hierarchies", false);
			}
		}
	}
}
