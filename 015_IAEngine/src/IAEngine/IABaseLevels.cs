using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using IAEngine.IAEngineRx;

namespace IAEngine
{
	/// <summary>
	/// Levels of one hierarchy (name, caption, unique name, description, number, type, dimension,
	/// hierarchy, cardinality) and the member properties a level defines.
	/// </summary>
	internal class IABaseLevels
	{
		/// <summary>
		/// A hierarchy unique name without the dimension part is qualified with it, as the
		/// hierarchy and level objects do, before it is compared with aHierarchyName.
		/// </summary>
		internal static void Load(IABaseSession aSession, string aDimensionName, string aHierarchyName, IABase.LoadDelegate byMethod)
		{
			try
			{
				IABracketNameRx rx = new IABracketNameRx();
				DataTable t = aSession.schemaConnection(aDimensionName).GetSchemaDataSet(AdomdSchemaGuid.Levels, new object[] { null, null, aSession.cubeName, aDimensionName }).Tables[0];
				foreach (DataRow r in t.Rows)
				{
					string dim = Convert.ToString(r["DIMENSION_UNIQUE_NAME"]);
					string hier = Convert.ToString(r["HIERARCHY_UNIQUE_NAME"]);
					if (rx.Split(hier).Length == 1)
						hier = dim + "." + hier;
					if (aHierarchyName != null && hier != aHierarchyName && Convert.ToString(r["HIERARCHY_UNIQUE_NAME"]) != aHierarchyName)
						continue;
					byMethod(new object[] { r["LEVEL_NAME"], r["LEVEL_CAPTION"], r["LEVEL_UNIQUE_NAME"], r["DESCRIPTION"],
						r["LEVEL_NUMBER"], r["LEVEL_TYPE"], r["DIMENSION_UNIQUE_NAME"], r["HIERARCHY_UNIQUE_NAME"], r["LEVEL_CARDINALITY"] });
				}
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_LEVELS, "Base - levels", "Getting levels", false);
			}
		}

		/// <summary>
		/// The member properties of a level, as rows of name and caption.
		/// </summary>
		internal static void IABaseUserProperties(IABaseSession aSession, string aLevelName, IABase.LoadDelegate byMethod)
		{
			try
			{
				DataTable t = aSession.baseConnection.getConnection(aSession.SessionID).GetSchemaDataSet(AdomdSchemaGuid.MemberProperties,
					new object[] { null, null, aSession.cubeName, null, null, aLevelName }).Tables[0];
				foreach (DataRow r in t.Rows)
					byMethod(new object[] { r["PROPERTY_NAME"], r["PROPERTY_CAPTION"] });
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_PROPS, "Base - properties", "Getting level properties", false);
			}
		}
	}
}
