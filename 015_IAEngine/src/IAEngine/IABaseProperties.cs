using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace IAEngine
{
	/// <summary>
	/// Properties defined on a dimension, hierarchy, level or member of the session's cube, as
	/// rows of name and caption.
	/// </summary>
	internal class IABaseProperties
	{
		internal static void Load(IABaseSession aSession, string aDimensionName, string aHierarchyName, string aLevelName, string aMemberName, IABase.LoadDelegate byMethod)
		{
			try
			{
				DataTable t = aSession.schemaConnection(aDimensionName).GetSchemaDataSet(AdomdSchemaGuid.MemberProperties,
					new object[] { null, null, aSession.cubeName, aDimensionName, aHierarchyName, aLevelName, aMemberName }).Tables[0];
				foreach (DataRow r in t.Rows)
					byMethod(new object[] { r["PROPERTY_NAME"], r["PROPERTY_CAPTION"] });
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_PROPS, "Base - properties", "Getting properties", false);
			}
		}
	}
}
