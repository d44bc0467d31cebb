using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.ComponentModel;
using System.Reflection;
using System.Text;
using Microsoft.AnalysisServices;
using System.Xml;
using Sage.Accounting.Database.SQL;
using Sage.MMSAdmin.DBEngine.SQL;

namespace ValmeVex.Database.SQL
{
	/// <summary>
	/// Creates and upgrades the warehouse from scripts embedded in this assembly. DatabaseName has
	/// to be set before CreateNew is called.
	/// </summary>
	public class DBSetup:DBBuilder, IDatabaseUpdate
	{
		private const string MESSAGE_BOX_TITLE = "Sage 200 BI";
		private const string DATABASENAME_PLACEHOLDER = "{whouse_name}";
		private const string ANALYSISDATABASENAME_PLACEHOLDER = "{db_name}";

		#region Members

		string _strDatabaseName = "DEFAULTNAME";

		#endregion

		#region Constructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public DBSetup()
		{
		}

		#endregion

		#region Sql Scripts Enum

		/// <summary>
		/// An enumeration defining all the MMS SQL scripts executed by this builder
		/// </summary>
		public enum BISqlScriptsEnum
		{
			[UserDescription("Building BI Database Schema...")]
			[FileName("CreateWarehouse.sql")]
			CreateWarehouse = 0,
			[UserDescription("Configuring BI Database...")]
			[FileName("ConfigureWarehouse.sql")]
			ConfigureWarehouse = 1,
	
			[UserDescription("Data Warehouse Work In Progress Script...")]
			[FileName("WorkInProgress.sql")]
			UpdateDataWarehouseWorkInProgress = 3,

			[FileName("CreateAnalysisDatabase.xmla")]
			[UserDescription("Building BI Analysis Database Schema...")]
			CreateAnalysisDatabase = 7,

			[FileName("DefaultSettings.sql")]
			[UserDescription("Inserting Default Settings In Database Schema...")]
			InsertDefaultSettings = 8,

			[UserDescription("Upgrade from 5.1 Script...")]
			[FileName("Upgrade DWH 12.1 to 13.0.sql")]
			UpdateDWH51 = 9
		}
		
		#endregion

		#region Public Methods

		/// <summary>
		/// Two connections are used: master to create the database, then the new database to
		/// configure it. The database named in strDatabase should match DatabaseName, which the
		/// create script uses.
		/// </summary>
		public void CreateNew(string strServer, string strDatabase, string strUser, string strPassword)
		{
			try
			{				
				DBConnectionData dbMasterConnection = new DBConnectionData(strServer, "master", strUser,strPassword);

				DBConnectionData dbConnection = new DBConnectionData(strServer, strDatabase, strUser,strPassword);

				// This creates the actual database
				using (SqlConnection sqlMasterConnection = DBAuth.NewConnection(dbMasterConnection))
				{
					CreateDatabase(sqlMasterConnection);
				}
				// This runs the scripts and creates the setup.
				using (SqlConnection sqlDatabaseConnection = DBAuth.NewConnection(dbConnection))
				{
					Create(sqlDatabaseConnection);
				}
			}
			catch(Exception ex)
			{
				WriteToTrace("Error in creating database" + ex.Message);
				throw;
			}
		}

		protected internal void CreateDatabase(IDbConnection databaseConnection)
		{
			
			try
			{
				WriteToTrace("Creating database :" + databaseConnection.ConnectionString);
				SqlConnection oConnection = (SqlConnection) databaseConnection;
				
				if (oConnection.State == ConnectionState.Open)
				{
					bool returnValue = true;
					SqlCommand sqlCommand = oConnection.CreateCommand();
					
					sqlCommand.CommandType = CommandType.Text;
					if (returnValue)
					{
						// Runs on the master connection. The script's warehouse-name placeholder
						// is replaced with DatabaseName, so DatabaseName must be set before
						// CreateNew is called.
						returnValue = RunMmsSqlScript(BISqlScriptsEnum.CreateWarehouse,sqlCommand, DATABASENAME_PLACEHOLDER, DatabaseName);
					}
				}	
			}
			catch(Exception ex)
			{
				WriteToTrace("Error in creating database" + ex.Message);
				throw;
			}
		}

		/// <summary>
		/// Actions performed when creating a DB
		/// </summary>
		/// <param name="databaseConnection">The connection to the database</param>
		public void Create(IDbConnection databaseConnection)
		{
			try
			{
				WriteToTrace("Creating database :" + databaseConnection.ConnectionString);
				SqlConnection oConnection = (SqlConnection) databaseConnection;

				// A closed connection is skipped silently, with no scripts run and no error.
				if (oConnection.State == ConnectionState.Open)
				{
					bool returnValue = true;
					SqlCommand sqlCommand = oConnection.CreateCommand();

					sqlCommand.CommandType = CommandType.Text;
					if (returnValue)
					{
						// Configuration, default settings and then the version row, in that order.
						// Each step runs only if the one before it succeeded, and a failure is
						// reported only through the trace.
						returnValue = RunMmsSqlScript(BISqlScriptsEnum.ConfigureWarehouse,sqlCommand);
					}
					if (returnValue)
					{
                        returnValue = RunMmsSqlScript(BISqlScriptsEnum.InsertDefaultSettings, sqlCommand);
					}
					if (returnValue)
					{
						// Update the database version
						returnValue = UpdateDatabaseVersion(databaseConnection, sqlCommand);
					}
				}	
			}
			catch(Exception ex)
			{
				WriteToTrace("Error in creating database" + ex.Message);
				throw;
			}
		}

		/// <summary>
		/// Actions performed when updating a database (applying all change scripts incrementaly to the DB)
		/// </summary>
		/// <param name="databaseConnection">The connection to the database</param>
		public void Update(IDbConnection databaseConnection)
		{
            Update(databaseConnection, null, null);
		}

		/// <summary>
		/// CreateOrUpdateAnalysisServicesDB
		/// </summary>
        /// <param name="analysisServer">analysisServer</param>
        /// <param name="connectionString">The connection string to the analysis services database</param>
		public void CreateOrUpdateAnalysisServicesDB(Server analysisServer, string connectionString, string analysisDBName)
		{
			string createXMLA = ReadMmsCreateBIScript(connectionString, analysisDBName);
			if (createXMLA != "")
			{
				analysisServer.Execute(createXMLA);
			}
		}


        public void Update(IDbConnection databaseConnection, Server oAnalysisServer, string cubeDatabaseName)
		{

			SqlConnection oConnection = (SqlConnection) databaseConnection;
			SqlCommand oMainCommand = oConnection.CreateCommand();			
			bool returnValue = true;

			try
			{				
				WriteToTrace("Updating database :" + databaseConnection.ConnectionString);

				// Get the current database version from the database
				if (oConnection.State == ConnectionState.Open)
				{
					WriteToTrace("Connection is open");
					int iDataBaseVersion = GetDatabaseVersion(oConnection);
                    
					// Version 0 marks a database that has a Globals table but no readable
					// DWHSetting row. It gets the upgrade script first, then every numbered
					// script, because all script numbers are >= 0.
					if (iDataBaseVersion == 0) // 5.1
					{
						SqlCommand cmd = oConnection.CreateCommand();
						cmd.CommandType = CommandType.Text;
						Update51Version(cmd);
					}

					// If we don't have a version something has gone horribly wrong so create
					if (iDataBaseVersion == -1)
					{
						WriteToTrace("Have to create a new database");
						Create(databaseConnection);
						return;
					}					
					
					Assembly assembly = this.GetType().Assembly; 

                    //Get The Script Name
                    string sFileName = assembly.GetName().Name + ".UpdateScripts";

                    //Get the resources available in an assembly
                    string[] strResources = assembly.GetManifestResourceNames();

                    string[] arrGetScripts = new string[strResources.Length];
                    int j = 0;

                    //Filter Scripts that are String using the expression
                    foreach (string _sScriptName in strResources)
                    {
                        // The work-in-progress and 5.1 upgrade scripts live under UpdateScripts
                        // too but are run separately, so they are excluded here. Their names have
                        // no numeric version and would break GetScriptNumber during sorting.
                        if (_sScriptName.StartsWith(sFileName) && !_sScriptName.Contains("WorkInProgress") && !_sScriptName.Contains("Upgrade DWH 12.1 to 13.0"))
                        {
                            arrGetScripts[j] = _sScriptName;
                            ++j;
                        }
                    }

                    //Set the Arry with the number of scripts found.
                    string[] arrStringScripts = new string[j];

                    //Copy the actual scripts found in to new Arry.
                    Array.Copy(arrGetScripts, 0, arrStringScripts, 0, j);

                    //Sort the Names of the files in the arry using the Implements in the IComparer class
                    Array.Sort(arrStringScripts, new DBSetup.NumericCompare());
					int iScriptCommand = 0;
					foreach(string strScriptName in arrStringScripts)
					{
						++iScriptCommand;
						WriteToTrace("Found script :" + strScriptName);
						// Run only update scripts that are newer than the MMS database.
						int iScriptVersion = GetScriptNumber(strScriptName);

						// Uses >= rather than >, so the script whose number equals the stored
						// version runs again on every update. Scripts must therefore be safe to
						// re-run.
						if (iScriptVersion >= iDataBaseVersion)
						{
							WriteToTrace("Running script :" + strScriptName);

							// Each script and its version stamp share one transaction, so a failed
							// script leaves the stored version at the last script that succeeded
							// and the next run resumes from there.
							SqlTransaction oTransaction = oConnection.BeginTransaction();
							oMainCommand.Transaction = oTransaction;

							returnValue = RunMmsSqlScript(oMainCommand, strScriptName);

							//update the databaseversion
							if (returnValue)
							{
								// Splits the script number into two-digit parts, e.g. 130001 gives
								// major 13, minor 0, build 1. This mirrors GetDatabaseVersion, so
								// the stored version reads back as the same number on the next
								// run.
								int iMajorVersion = (iScriptVersion % 1000000) / 10000;
								int iMinorVersion = (iScriptVersion % 10000) / 100;
								int iBuildVersion = iScriptVersion % 100 ;


                                StringBuilder strSql = new StringBuilder(500,1000);
                                strSql.Append("UPDATE DWHSetting SET MajorVersion = ");
                                strSql.Append(iMajorVersion.ToString());
                                strSql.Append(" ,MinorVersion = ");
                                strSql.Append(iMinorVersion.ToString());
                                strSql.Append(" ,BuildVersion = ");
                                strSql.Append(iBuildVersion.ToString());
								// The trailing GO is kept because the statement goes through the
								// batch runner used for full scripts.
								strSql.Append("\r\nGO\r\n");
								
								returnValue = RunSQLScript(oMainCommand, strSql.ToString());
							}

							// commit or rollback the transaction
							if (returnValue)
							{								
								if (oTransaction != null)
								{
									oTransaction.Commit();
								}
							}
							else
							{
								if (oTransaction != null)
								{
									oTransaction.Rollback();
								}
							}
						}
						// Stops at the first failure so later scripts never run against a schema
						// missing an earlier step. Execution still falls through to the
						// work-in-progress script below, but the version stamp is skipped.
						if (returnValue == false)
						{
							break;
						}
					}

					//always update the analysis services DB and the warehouse WorkInProgress even if the
					//database version matches the script as we don't know if it was created correctly in the first place.

					SqlCommand oCommandWip = oConnection.CreateCommand();
					oCommandWip.CommandType = CommandType.Text;
					UpdateWorkInProgress(oCommandWip, oAnalysisServer, cubeDatabaseName);

					// Update the database version, before using UpdateDatabaseVersion,
					// which is used for a normal build.
					if (returnValue)
					{
						returnValue = UpdateDatabaseVersion(databaseConnection, oCommandWip);
					}

					WriteToTrace("Updated database version before running standard scripts");
			
					// The cube is only built when both a server and a name are supplied. The
					// parameterless Update overload passes nulls and so never touches Analysis
					// Services.
					if (oAnalysisServer != null && cubeDatabaseName != null)
					{
						// The cube's data source reads from the warehouse on the connection's
						// current database. It uses Windows authentication against the server
						// of that connection.
						string connectionString = "Provider=SQLOLEDB.1;Integrated Security=SSPI;";
						connectionString += "Data Source=" + oConnection.DataSource;
						connectionString += ";Initial Catalog='" + oConnection.Database + "'";

						CreateOrUpdateAnalysisServicesDB(oAnalysisServer, connectionString, cubeDatabaseName);
					}					
				}	
			}
			catch(Exception _exp)
			{
				WriteToTrace("Error returned whilst running scripts :" + _exp.Message);
				throw;
			}
		}

		#endregion

		#region Private Methods

		private void Update51Version(SqlCommand command)
		{
			RunMmsSqlScript(BISqlScriptsEnum.UpdateDWH51,command);
		}

		/// <summary>
		/// Update work in progress
		/// </summary>
		/// <param name="command"></param>
		/// <param name="oAnalysisServer"></param>
		/// <param name="cubeDatabaseName"></param>
		private void UpdateWorkInProgress(SqlCommand command, Server oAnalysisServer, string cubeDatabaseName)
		{
			RunMmsSqlScript(BISqlScriptsEnum.UpdateDataWarehouseWorkInProgress, command);
		}

		/// <summary>
		/// Update analysis services
		/// </summary>
		/// <param name="oAnalysisServer"></param>
		/// <param name="arrUpdateScripts"></param>
		/// <param name="cubeDatabaseName"></param>
		private void UpdateAnalysisServicesDB(Server oAnalysisServer,
			string[] arrUpdateScripts, string cubeDatabaseName)
		{
			foreach (string strScriptName in arrUpdateScripts)
			{
				oAnalysisServer.Execute(
					ReadMmsUpdateBIScript(strScriptName, cubeDatabaseName));
			}
		}

		private void WriteToTrace(string record)
		{
			System.Diagnostics.Trace.WriteLine(record);			
		}		
		/// <summary>
		/// Extracts the script version number from the script name
		/// </summary>
		/// <param name="fullScriptName">The script <b>full</b> (including assembly namespaces) name</param>
		/// <returns></returns>
		private static int GetScriptNumber(string fullScriptName)
		{
			int iScriptVersion = -1;

			int dot2 = fullScriptName.LastIndexOf(".");
			int dot1 = fullScriptName.LastIndexOf(".", dot2 - 1);

			// if it is successfully found decrement then increment the dot1 location by 1
			int scriptVersionLength = dot2 - dot1 - 1;
			dot1++; // move along 1 character
			iScriptVersion = Convert.ToInt32(fullScriptName.Substring(dot1, scriptVersionLength));

			return iScriptVersion;
		}

		/// <summary>
		/// Gets the database version number from the database (a concantenation of Major Minor and build numbers eg "517000")
		/// </summary>
		/// <param name="sqlConnection">An open sql connection to the database to check</param>
		/// <returns>The database version number, 
		/// 0 = Scripts that don't have a version number AND the Database which has a Globals table (ie 5.1)
		/// -1 if no version information is found and they aren't any create table data globals</returns>
		private int GetDatabaseVersion(SqlConnection sqlConnection)
		{
            int iDatabaseVersion = -1;

			try 
			{
				SqlCommand sqlGetConfigVersion = sqlConnection.CreateCommand();
				sqlGetConfigVersion.CommandType = CommandType.Text;

				sqlGetConfigVersion.CommandText = "SELECT MajorVersion,MinorVersion,BuildVersion FROM DWHSetting";
				// Throws when DWHSetting does not exist, which the catch below treats as a
				// pre-versioned database. If the table exists but has no rows, -1 is returned.
				SqlDataReader sqlConfigReader = sqlGetConfigVersion.ExecuteReader();
				if (sqlConfigReader.Read())
				{
					// Each part is zero-padded to two digits, e.g. 13, 0, 1 gives "130001". A part
					// of 100 or more would widen the number and break ordering against script
					// numbers.
					string sDBVersion = string.Format("{0:00}{1:00}{2:00}",
						Convert.ToInt32(sqlConfigReader["MajorVersion"]),
						Convert.ToInt32(sqlConfigReader["MinorVersion"]),
						Convert.ToInt32(sqlConfigReader["BuildVersion"]));
					iDatabaseVersion = Convert.ToInt32(sDBVersion);
				}
				sqlConfigReader.Close();
			}
			catch
			{
				
				// if it is a 5.1 environment and it has the globals table...
				// give it a 0 (hopefully this will only be temporary)
				SqlCommand sqlGetGlobalsCount = sqlConnection.CreateCommand();
				sqlGetGlobalsCount.CommandType = CommandType.Text;

				sqlGetGlobalsCount.CommandText = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'Globals'";
				// This query is not guarded, so an error here propagates out of
				// GetDatabaseVersion.
				int iGlobalsCount = (int) sqlGetGlobalsCount.ExecuteScalar();
				if (iGlobalsCount != 0)
				{
					iDatabaseVersion = 0;
				};
			}

			return iDatabaseVersion;
		}

		/// <summary>
		/// Runs a ADO.NET build statement, (does not capture any return values either)
		/// </summary>
		/// <param name="cmd">An open Sql Command</param>
		/// <param name="sql">The SQL (dos not support multiple Go statements</param>
		/// <returns>true on success, false on failure</returns>
		private bool RunSQLScript(SqlCommand cmd, string sql)
		{			
			try
			{
				DBUtils.RunSQLScript(cmd, sql);
			}
			catch (Exception _exp)
			{
				WriteToTrace("Error running SQL Script :" + _exp.Message);				
				WriteToTrace("Error running SQL Script :" + sql);				
				return false;
			}

			return true;
		}

		private bool RunMmsSqlScript(SqlCommand command, string resourceName)
		{
			string sqlScript = ReadMmsSqlScript(resourceName);
			return RunSQLScript(command, sqlScript);
		}

		private bool RunMmsSqlScript(BISqlScriptsEnum eSqlScript, SqlCommand command)
		{
			string sqlScript = ReadMmsSqlScript(eSqlScript);
			return RunSQLScript(command, sqlScript);
		}

		private bool RunMmsSqlScript(BISqlScriptsEnum eSqlScript, SqlCommand command, string strPlaceholder,
			string strPlaceolderValue)
		{
			string sqlScript = ReadMmsSqlScript(eSqlScript);
			sqlScript = sqlScript.Replace(strPlaceholder, strPlaceolderValue);
			return RunSQLScript(command, sqlScript);
		}

		private string ReadMmsSqlScript(string resourceName)
		{
            Assembly assembly = this.GetType().Assembly;
			string returnScript = string.Empty;
			// A null stream here makes the StreamReader constructor throw, so a missing update
			// script is reported as an error.
			using (Stream stream = assembly.GetManifestResourceStream(resourceName))
			{
				try
				{
					//Fix the issue with using Special characters in the SQL Script
					using (StreamReader sr = new StreamReader(stream, System.Text.Encoding.Default))
					{
						returnScript = sr.ReadToEnd();
					}
				}
				catch(Exception _exp)
				{
					WriteToTrace("Error reading mms script :" + _exp.Message);				
					System.Diagnostics.Trace.WriteLine(_exp.Message);
					throw _exp;
				}
			}
			return returnScript;
		}


        /// <summary>
        /// Replaces the cube database name.
        /// </summary>
        /// <param name="strXMLA">The XMLA script.</param>
        /// <param name="cubeDatabaseName">Name of the cube database.</param>
        /// <returns></returns>
		private string ReplaceCubeName(string strXMLA, string cubeDatabaseName)
		{
			string xmlScript = "";

			// Attention NOTE the below will break the script when the db/cube versions change
			XmlDocument xdoc = new XmlDocument();
			xdoc.LoadXml(strXMLA);


			XmlNodeList DatabaseIDList =  xdoc.GetElementsByTagName("DatabaseID");
			foreach(XmlNode _node in DatabaseIDList)
			{
				// Every DatabaseID element is rewritten, so all commands in the script target the
				// named cube database.
				_node.InnerText = cubeDatabaseName;
			}

			xmlScript =  xdoc.OuterXml;

			return xmlScript; 
		}

		#endregion


		#region Cube Processing and Creation
		
		/// <summary>
		/// Reads the MMS create BI script.
		/// </summary>
		/// <param name="connectionString">The data source connection string.</param>
		/// <param name="analysisDBName">Name of the analysis database.</param>
		/// <returns></returns>
        private string ReadMmsCreateBIScript(string connectionString, string analysisDBName)
		{
			string createXMLA = ReadMmsSqlScript(BISqlScriptsEnum.CreateAnalysisDatabase);
            if (createXMLA != "")
            {
                // replace the data source connection string and the database name (which was previously cube name!!)
                return ReplaceCreateScriptDefaultEntries(createXMLA, connectionString, analysisDBName);
            }
			else
            {
				return "";
            }
						
		}
        /// <summary>
        /// Replaces the database names and the data source connection string in the create script
        /// </summary>
        /// <param name="createXMLA">The create XMLA script</param>
        /// <param name="connectionString">The data source connection string</param>
        /// <param name="analysisDBName">The analysis database name</param>
        /// <returns>The updated XMLA script</returns>
        private string ReplaceCreateScriptDefaultEntries(string createXMLA, string connectionString, string analysisDBName)
        {
            
            string xmlScript = "";

            // Attention NOTE the below will break the script when the db/cube versions change
            XmlDocument xdoc = new XmlDocument();
            xdoc.LoadXml(createXMLA);

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(xdoc.NameTable);
            nsmgr.AddNamespace("ddl", "http://schemas.microsoft.com/analysisservices/2003/engine");

            // The XPath queries only match when the XMLA uses the Analysis Services 2003 engine
            // namespace. A node that is absent is left unchanged instead of causing an error.
            XmlNode DatabaseID = xdoc.SelectSingleNode("//ddl:Object/ddl:DatabaseID",nsmgr);
            
            XmlNode DatabaseCurrentID = xdoc.SelectSingleNode("//ddl:Database/ddl:ID", nsmgr);
            XmlNode DatabaseName = xdoc.SelectSingleNode("//ddl:Database/ddl:Name", nsmgr);
            XmlNode DataSourceConnectionString = xdoc.SelectSingleNode("//ddl:DataSource/ddl:ConnectionString", nsmgr);

            if (DatabaseID != null)
            {
                DatabaseID.InnerText = analysisDBName;
            }
            if (DatabaseCurrentID != null)
            {
                DatabaseCurrentID.InnerText = analysisDBName;
            }
            if (DatabaseName != null)
            {
                DatabaseName.InnerText = analysisDBName;
            }
            if (DataSourceConnectionString != null)
            {
                DataSourceConnectionString.InnerText = connectionString;
            }

            xmlScript = xdoc.OuterXml;
            return xmlScript;
        }

        /// <summary>
        /// Read the MMS Update BI Script
        /// </summary>
        /// <param name="resourceName">The resourceName</param>
        /// <param name="cubeDatabaseName">The cubeDatabaseName</param>
        /// <returns>The updated XMLA script</returns>
        private string ReadMmsUpdateBIScript(string resourceName, string cubeDatabaseName)
        {


			string xmlScript = ReadMmsSqlScript(resourceName);
            if (xmlScript != "")
            {
                return ReplaceCubeName(xmlScript, cubeDatabaseName);
            }
            else
                return "";
        }

		/// <summary>
		/// Reads the MMS Update BI script.
		/// </summary>
		/// <param name="eSqlScript">The e SQL script.</param>
		/// <param name="cubeDatabaseName">Name of the cube database.</param>
		/// <returns></returns>
        private string ReadMmsUpdateBIScript(BISqlScriptsEnum eSqlScript, string cubeDatabaseName)
        {

			string xmlScript = ReadMmsSqlScript(eSqlScript);

            if (xmlScript != "")
            {
                return ReplaceCubeName(xmlScript, cubeDatabaseName);
            }
            else
                return "";
        }

		private string ReadMmsSqlScript(BISqlScriptsEnum eSqlScript)
		{
			Assembly oAssembly = this.GetType().Assembly; 
			string _strScriptPath = string.Empty;
			string returnScript = string.Empty;
			// Only the work-in-progress and 5.1 upgrade scripts are read from UpdateScripts. All
			// other enum values are read from CreateScripts.
			if (eSqlScript == BISqlScriptsEnum.UpdateDataWarehouseWorkInProgress||
				eSqlScript == BISqlScriptsEnum.UpdateDWH51)
			{
				_strScriptPath = oAssembly.GetName().Name + ".UpdateScripts." + EnumToText(eSqlScript,typeof(FileNameAttribute));
			}
			else
			{
				_strScriptPath = oAssembly.GetName().Name + ".CreateScripts." + EnumToText(eSqlScript,typeof(FileNameAttribute));
			}
			returnScript = string.Empty;
			WriteToTrace("Run script file :" + _strScriptPath);
			using (Stream myStream = oAssembly.GetManifestResourceStream(_strScriptPath))
			{
				try 
				{
					// A missing resource yields an empty string rather than an error. Callers that
					// check for "" then skip execution.
					if (myStream != null)
					{
						//Fix the issue with using Special characters in the SQL Script
						using (StreamReader sr = new StreamReader(myStream, Encoding.Default))
						{
							returnScript = sr.ReadToEnd();
						}
					}
				}
				catch (Exception _exp)
				{
					WriteToTrace("Error in reading script :" + _exp.Message);				
					System.Diagnostics.Trace.WriteLine(_exp.Message);
					throw _exp;
				}
			
				return returnScript;
			}
		}
		#endregion

		#region Control Setup and Update
        /// <summary>
        /// The Update Database Version
        /// </summary>
        /// <param name="databaseConnection"></param>
        /// <param name="command"></param>
        /// <returns></returns>
		private bool UpdateDatabaseVersion(IDbConnection databaseConnection, SqlCommand command)
		{
			bool returnValue = true;
			if (returnValue)
			{
				StringBuilder strSql = new StringBuilder(500, 1000);
                Assembly _executing = Assembly.GetExecutingAssembly();  
                AssemblyFileVersionAttribute myVersion = (AssemblyFileVersionAttribute)Attribute.GetCustomAttribute(_executing, typeof(AssemblyFileVersionAttribute));; 
				Int32 iMajorVersion =  0;
				Int32 iMinorVersion = 0;
				Int32 iBuildVersion = 0;
                if (myVersion != null)
                {
                    string s = myVersion.Version;
                    string[] versions = s.Split(new char[] { '.' });
                    // At least four dot-separated parts are needed. Otherwise all three numbers
                    // stay 0 and the stored version becomes 000000.
                    if (versions.Length >= 4)
                    {
                        iMajorVersion = Convert.ToInt32(versions[0]);
                        iMinorVersion = Convert.ToInt32(versions[1]);
                        iBuildVersion = Convert.ToInt32(versions[2]);
                    }
                }

				// INSERT is chosen when no version row can be read, so Create writes the first row
				// with DWHSettingID 1. Every later call updates the existing row instead.
				if (GetDatabaseVersion((SqlConnection) databaseConnection) == -1)
				{
					strSql.Append("INSERT INTO DWHSetting (DWHSettingID, MajorVersion, MinorVersion, BuildVersion) VALUES (1,");
					strSql.Append(iMajorVersion.ToString());
					strSql.Append(",");
					strSql.Append(iMinorVersion.ToString());
					strSql.Append(",");
					strSql.Append(iBuildVersion.ToString());
					strSql.Append(")\r\nGO\r\n");

				}
				else
				{
					strSql.Append("UPDATE DWHSetting SET MajorVersion = ");
					strSql.Append(iMajorVersion.ToString());
					strSql.Append(" ,MinorVersion = ");
					strSql.Append(iMinorVersion.ToString());
					strSql.Append(" ,BuildVersion = ");
					strSql.Append(iBuildVersion.ToString());
					strSql.Append("\r\nGO\r\n");
				}
				returnValue = RunSQLScript(command, strSql.ToString());


			}			
			return returnValue;
		}		

		#endregion

		/// <summary>
		/// Converts from an enumeration value to text via the FileName Attribute
		/// </summary>
		/// <param name="oEnum"></param>
		/// <returns></returns>
		private static string EnumToText(object oEnum, Type oAttributeType)
		{
			string returnValue = string.Empty;
			try 
			{
				Type eType = oEnum.GetType(); 
				string name = Enum.GetName( eType, oEnum );
				FieldInfo fieldInfo = eType.GetField(name); 
  
				// Retrieve the attribute from the field definition 
				object[] attrib = fieldInfo.GetCustomAttributes(oAttributeType,false); 
				if (attrib.Length > 0)
				{
					// Checks the exact attribute type because GetCustomAttributes also returns
					// subclasses. Any failure returns an empty string.
					if (attrib[0].GetType().ToString()== oAttributeType.ToString())
					{
						DescriptionAttribute attribute = (DescriptionAttribute) attrib[0]; 
						returnValue = attribute.Description; 
					}
				}
			}
			catch (Exception)
			{}

			return returnValue;
		}
		#region IDatabaseUpdate Members

		public DatabaseType SupportsDatabaseType
		{
			get
			{
				return DatabaseType.SQLServer;
			}
		}

		#endregion

		#region IDatabaseUpdate Members

		public string DatabaseName
		{
			get
			{
				return _strDatabaseName;
			}
			set
			{
				_strDatabaseName = value;
			}
		}

		#endregion

		#region Number Sorting

		/// <summary>
		/// NumericCompare class used for sorting the update scripts numerically when
		/// resources are retreived from the assembly.
		/// </summary>
		private class NumericCompare : IComparer
		{
			/// <summary>
			/// Orders by the numeric version rather than the text, so for example 90000 sorts
			/// before 130000.
			/// </summary>
			int IComparer.Compare(Object x, Object y) 
			{
				string sX = (string) x;
				string sY = (string) y;

				int x1 = GetScriptNumber(sX);
				int y1 = GetScriptNumber(sY);

				int returnValue = 0;
				if (x1 < y1)
				{
					returnValue = -1;
				} 
				else if (x1 > y1)
				{
					returnValue = 1;
				}

				return returnValue ;
			}
		}

		#endregion
	}

	#region Text Attributes
	/// <summary>
	/// FileName
	/// </summary>
	internal class FileNameAttribute:DescriptionAttribute
	{
		internal FileNameAttribute(string strFileName)
			: base(strFileName)
		{
		}
	}
	/// <summary>
	/// UserDescription
	/// </summary>
	internal class UserDescriptionAttribute:DescriptionAttribute
	{
		internal UserDescriptionAttribute(string strDescription)
			: base(strDescription)
		{
		}
	}
	#endregion 
}
