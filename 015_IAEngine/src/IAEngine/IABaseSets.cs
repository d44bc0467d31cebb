using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace IAEngine
{
	/// <summary>
	/// Named sets of the session's cube: name, caption, unique name, description, scope,
	/// expression, dimensions, persistence id.
	/// </summary>
	internal class IABaseSets
	{
		internal static void Load(IABaseSession aSession, IABase.LoadDelegate byMethod)
		{
			try
			{
				DataTable t = aSession.baseConnection.getConnection(aSession.SessionID).GetSchemaDataSet(AdomdSchemaGuid.Sets, new object[] { null, null, aSession.cubeName }).Tables[0];
				foreach (DataRow r in t.Rows)
				{
					object caption = t.Columns.Contains("SET_CAPTION") ? r["SET_CAPTION"] : r["SET_NAME"];
					byMethod(new object[] { r["SET_NAME"], Convert.IsDBNull(caption) ? r["SET_NAME"] : caption, r["SET_NAME"], r["DESCRIPTION"],
						Convert.IsDBNull(r["SCOPE"]) ? (object)DBNull.Value : Convert.ToInt32(r["SCOPE"]), r["EXPRESSION"], r["DIMENSIONS"], "" });
				}
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_SET, "Base - sets", "Getting named sets", false);
			}
		}
	}
}
