using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using ValmeVex.AdomdProxy;

namespace IAEngine
{
	/// <summary>
	/// Lists the catalogs (databases) of the connection's server, one row per catalog: name,
	/// caption, unique name, description, date modified.
	/// </summary>
	internal class IABaseCatalogs
	{
		internal static void Load(IABaseConnection aConnection, IABase.LoadDelegate byMethod)
		{
			try
			{
				BIConnection c = aConnection.getConnection("");
				DataSet dSet = c.GetSchemaDataSet(AdomdSchemaGuid.Catalogs, new object[] { null });
				foreach (DataRow r in dSet.Tables[0].Rows)
				{
					byMethod(new object[] { r["CATALOG_NAME"], r["CATALOG_NAME"], r["CATALOG_NAME"], r["DESCRIPTION"], r["DATE_MODIFIED"] });
				}
				dSet.Dispose();
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CATS, "Base - catalogs", "Getting catalogs", true);
			}
		}
	}
}
