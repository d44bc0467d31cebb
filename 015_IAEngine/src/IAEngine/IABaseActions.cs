/*
 * Reads the Actions schema rowset for the session's catalog and cube, restricted to the given
 * tuple MDX and two fixed numeric values. Each row goes to byMethod as an eight-slot array. A row
 * that raises ArgumentException, such as from a missing column, is skipped. Any other row failure
 * is wrapped and rethrown, which stops the loop and reaches the outer handler, where IAReport.__e
 * reports it.
 */
using System;
using Microsoft.AnalysisServices.AdomdClient;
using System.Resources;
using ValmeVex.AdomdProxy;


namespace IAEngine
{

	internal class IABaseActions:IABaseActionsInterface
	{
		internal static void Load( IABaseSession aSession,string tupleMDX ,IABase.LoadDelegate byMethod )
		{
			
			System.Data.DataSet dsActions;

			BIConnection objConnection = null;

			try
			{
				
				objConnection = aSession.baseConnection.getConnection( aSession.SessionID );

				dsActions = objConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, new object[] { aSession.catalogName, null, aSession.cubeName, null, 256, tupleMDX, 6 });

				System.Data.DataTable dtActions = dsActions.Tables[0];
		

				foreach (System.Data.DataRow dr in dtActions.Rows)
				{
					try
					{
						// Slot order is the contract with byMethod: name, caption, coordinate,
						// coordinate type, action type, content, application, invocation.
						object[] args = new object[8];
        				args[0] = dr["ACTION_NAME"];
        				args[1] =  dr["ACTION_CAPTION"];
        				args[2] =  dr["COORDINATE"];
        				args[3] =  dr["COORDINATE_TYPE"];
        				args[4] =  dr["ACTION_TYPE"];
        				args[5] =  dr["CONTENT"];
        				args[6] =  dr["APPLICATION"];
        				args[7] =  dr["INVOCATION"];
						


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

				// Skipped when an exception escapes the loop.
				dsActions.Dispose();
			}
			catch (ArgumentException a)
			{
				IAReport.Log(a.Message);
			}
			catch(Exception e)
			{
				IAReport.__e(e  ,
							null  ,
							IAEngineEnum.IAExceptionCodes.IA_TXT_EX_READSTORE ,
							"Base - Actions",
							"Getting Actions" ,
							true
							);
			}

		}
	}
}
