using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace IAEngine
{
	/// <summary>
	/// MDX functions the server offers: name, caption, unique name, description, interface,
	/// object, return type, parameter list.
	/// </summary>
	internal class IABaseFunctions
	{
		static object Column(DataRow r, string aName)
		{
			return r.Table.Columns.Contains(aName) ? r[aName] : DBNull.Value;
		}

		internal static void Load(IABaseConnection aConnection, IABase.LoadDelegate byMethod)
		{
			try
			{
				DataTable t = aConnection.getConnection("").GetSchemaDataSet(AdomdSchemaGuid.Functions, new object[] { null }).Tables[0];
				foreach (DataRow r in t.Rows)
				{
					object caption = Column(r, "CAPTION");
					byMethod(new object[] { r["FUNCTION_NAME"], Convert.IsDBNull(caption) ? r["FUNCTION_NAME"] : caption, r["FUNCTION_NAME"], r["DESCRIPTION"],
						r["INTERFACE_NAME"], Column(r, "OBJECT"), r["RETURN_TYPE"], r["PARAMETER_LIST"] });
				}
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_MDXFNS, "Base - functions", "Getting MDX functions", false);
			}
		}
	}
}
