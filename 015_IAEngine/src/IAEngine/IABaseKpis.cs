using System;
using System.Data;
using System.Resources;
using Microsoft.AnalysisServices.AdomdClient;
using ValmeVex.AdomdProxy;

namespace IAEngine
{
	internal class IABaseKpis: IABaseKpisInterface
	{
		/// <summary>
		/// Lists KPIs of the session's cube and hands each one to byMethod as a 20-slot array; a
		/// name is passed as the KPI name restriction, and null lists all KPIs.
		/// </summary>
		internal static void Load( IABaseSession aSession ,string aKpiName, IABase.LoadDelegate byMethod)
		{
			
			System.Data.DataSet dsKpis;

			BIConnection objConnection = null;

			try
			{
				
				objConnection = aSession.baseConnection.getConnection( aSession.SessionID );

				// Return all KPIs in the current cube that match the specified name
				dsKpis = objConnection.GetSchemaDataSet(AdomdSchemaGuid.Kpis, new object[] { null, null, aSession.cubeName, null, aKpiName });

				DataTable dtKpis = dsKpis.Tables[0];
		

				foreach (System.Data.DataRow dr in dtKpis.Rows)
				{
					// An ArgumentException in a row skips only that row; any other failure is
					// rethrown and ends the whole load through the outer handler.
					try
					{
						object[] args = new object[20];
        				args[0] = dr["KPI_NAME"];
        				args[1] =  dr["KPI_CAPTION"];
						args[2] = dr["KPI_NAME"];
						args[3] = dr["KPI_DESCRIPTION"];

						args[4] = null;
						args[5] =   null   ;
						args[6] =   null   ;
						args[7] =   null   ;
						args[8] =   null   ;

						// Slots 9 to 11 are fixed for every KPI, so consumers see KPIs as members
						// of the measures hierarchy.
						args[9] =  "[Measures]"    ;
						args[10] = "[Measures]"    ;
						args[11] =  3    ;

						args[12] = dr["KPI_VALUE"];
						args[13] = dr["KPI_GOAL"];
						args[14] = dr["KPI_STATUS"];
						args[15] = dr["KPI_STATUS_GRAPHIC"];
						args[16] = dr["KPI_TREND"];
						args[17] = dr["KPI_TREND_GRAPHIC"];

						// These statements are necesary to check if users are on a later version of 2008
						// If they do not contain these statements, it does not cause an error, but causes
						// unsightly text to be added where the user expects no text should be.
						try
						{
							// Older servers lack this column, so the ArgumentException falls back
							// to an empty string instead of dropping the row.
							args[18] = dr["MEASUREGROUP_NAME"];
						}
						catch (ArgumentException)
						{
							args[18] = "";
						}
						try
						{
							args[19] = dr["KPI_DISPLAY_FOLDER"];
						}
						catch (ArgumentException)
						{
							args[19] = "";
						}
						

						byMethod(args);
					}
					catch (ArgumentException a)
					{
					}
					catch (Exception e)
					{
						throw new Exception("Fails access to column in measures DataSet " + e.Message);
					}

				}

				dsKpis.Dispose();

			}
			catch (ArgumentException a)
			{
				IAReport.Log(a.Message);
			}
			catch(Exception e)
			{
				IAReport.__e(e  ,
							null  ,
							IAEngineEnum.IAExceptionCodes.IA_TXT_EX_MEMBS ,
							"Base - Kpis",
							"Getting KPIs" ,
							true
							);
			}

		}
	}
}
