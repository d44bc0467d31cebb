using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace IAEngine
{
	/// <summary>
	/// Dimensions of the session's cube: name, caption, unique name, description, type, default
	/// hierarchy, ordinal, cardinality.
	/// </summary>
	internal class IABaseDimensions
	{
		internal static void Load(IABaseSession aSession, IABase.LoadDelegate byMethod)
		{
			try
			{
				DataTable t = aSession.baseConnection.getConnection(aSession.SessionID).GetSchemaDataSet(AdomdSchemaGuid.Dimensions, new object[] { null, null, aSession.cubeName }).Tables[0];
				foreach (DataRow r in t.Rows)
					byMethod(new object[] { r["DIMENSION_NAME"], r["DIMENSION_CAPTION"], r["DIMENSION_UNIQUE_NAME"], r["DESCRIPTION"],
						r["DIMENSION_TYPE"], r["DEFAULT_HIERARCHY"], r["DIMENSION_ORDINAL"], r["DIMENSION_CARDINALITY"] });
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_DIMS, "Base - dimensions", "Getting dimensions", false);
			}
		}
	}
}
