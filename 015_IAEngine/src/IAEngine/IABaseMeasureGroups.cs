/*
 * Reads the MeasureGroups schema rowset for the session's cube, optionally narrowed to one group
 * name. Each row goes to byMethod as a four-slot array: name, caption, name again, and
 * description. A row raising ArgumentException is skipped. Any other failure, including the
 * wrapped rethrow from a row, is passed to IAReport.__e with its final flag set to false.
 */
using System;
using Microsoft.AnalysisServices.AdomdClient;
using System.Resources;
using ValmeVex.AdomdProxy;


namespace IAEngine
{

	internal class IABaseMeasureGroups: IABaseMeasureGroupsInterface
	{
		internal static void Load( IABaseSession aSession,string aMeasureGroupName ,IABase.LoadDelegate byMethod)
		{
			
			System.Data.DataSet dsMeasureGroups;

			BIConnection objConnection = null;

			try
			{
				
				objConnection = aSession.baseConnection.getConnection( aSession.SessionID );

				dsMeasureGroups = objConnection.GetSchemaDataSet(AdomdSchemaGuid.MeasureGroups, new object[] { null, null, aSession.cubeName, aMeasureGroupName });

				System.Data.DataTable dtMeasureGroups = dsMeasureGroups.Tables[0];
		

				foreach (System.Data.DataRow dr in dtMeasureGroups.Rows)
				{
					try
					{
						object[] args = new object[4];
						args[0] = dr["MEASUREGROUP_NAME"];
						args[1] = dr["MEASUREGROUP_CAPTION"];
						args[2] = dr["MEASUREGROUP_NAME"];
						args[3] = dr["DESCRIPTION"];
						

						byMethod(args);
					}
					catch (ArgumentException a)
					{
					}
					catch (Exception e)
					{
						throw new Exception("Fails access to column in Measuregroup DataSet " + e.Message);
					}

				}

				dsMeasureGroups.Dispose();
			}
			catch(Exception e)
			{
				IAReport.__e(e  ,
							null  ,
							IAEngineEnum.IAExceptionCodes.IA_TXT_EX_DIMS ,
							"Base - Measuregroup",
							"Getting measuregroup details" ,
							false
							);
			}

		}
	}
}
