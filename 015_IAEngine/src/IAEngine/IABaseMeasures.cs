/*
 * Reads measure rows from the session cube's measures schema rowset and passes each row, as a
 * twelve-slot object array, to the caller's LoadDelegate. A null name loads every measure; a name
 * starting with "[" is sent as the unique-name restriction, and any other name as the plain-name
 * restriction.
 */
using System;
using System.Data;

using Microsoft.AnalysisServices.AdomdClient;
using c___ADOMD = ValmeVex.AdomdProxy;

using static IAEngine.IAReport;
using IAEngine.IAEngineEnum;

namespace IAEngine
{
	internal class IABaseMeasures : IABaseMeasuresInterface
	{
		public IABaseMeasures() { }
		/* retrieve all measures on cube or a single measure */
		internal static void Load(IABaseSession aSession, string aMeasureName, IABase.LoadDelegate byMethod)
		{
			c___ADOMD.BIConnection c = null;
			try
			{
				c = aSession.baseConnection.getConnection(aSession.SessionID);

				DataSet dSet = c.GetSchemaDataSet(AdomdSchemaGuid.Measures, new object[] { null, null, aSession.cubeName,
									aMeasureName == null ? null : ( aMeasureName.StartsWith("[") ? null : aMeasureName) ,
									aMeasureName == null ? null : ( aMeasureName.StartsWith("[") ? aMeasureName : null)  });
				DataTable tbl = dSet.Tables[0];

				foreach (DataRow r in tbl.Rows)
				{
					try
					{
						Object[] callback = 
							{
								r["MEASURE_NAME"],
								r["MEASURE_CAPTION"],
								r["MEASURE_UNIQUE_NAME"],
								r["DESCRIPTION"],
								r["MEASURE_AGGREGATOR"],
								r["DATA_TYPE"],
								r["NUMERIC_PRECISION"],
								r["NUMERIC_SCALE"],
								r["MEASURE_UNITS"],
								r["EXPRESSION"],
								null, 
								null
							};
						// MEASUREGROUP_NAME and MEASURE_DISPLAY_FOLDER may be missing from the
						// rowset. Indexing a missing column throws ArgumentException, so slots 10
						// and 11 fall back to "" and the row is still delivered.
						try
						{
							callback[10] = r["MEASUREGROUP_NAME"];
						}
						catch (ArgumentException) { callback[10] = ""; }
						try
						{
							callback[11] = r["MEASURE_DISPLAY_FOLDER"];
						}
						catch (ArgumentException) { callback[11] = ""; }
						byMethod(callback);
					}
					catch (ArgumentException) {}
					catch (Exception ex)
					{
						// An ArgumentException, including one thrown by the delegate, skips just
						// that row. Any other failure is rewrapped here and ends in the outer
						// catch.
						throw new Exception("Fails access to column in measures DataSet " + ex.Message);
					}
				}
				dSet.Dispose();
			}
			catch (Exception ex)
			{
				object[] X = { ex, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - measures", "Getting Measures", true };			
				__e(X);
			}
		}
	}
}
