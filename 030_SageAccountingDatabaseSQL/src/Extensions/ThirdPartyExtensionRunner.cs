using System;
using System.IO;
using System.Data.SqlClient;
using System.Data;
using Sage.MMSAdmin.DBEngine.SQL;
using Sage.MMSAdmin.DBEngine.SQL.Extensions;

namespace Sage.Accounting.Database.SQL.Extensions
{
		/// <summary>
		/// Implements the extension runner callbacks over one SQL connection and one transaction
		/// held in fields, so BeginTransaction must be called before reading or writing versions,
		/// and each commit or rollback closes the connection.
		/// </summary>
		public class ThirdPartyExtensionRunner : IExtensionScriptRunner
		{
				/// <summary>
				/// The Extensions.xml file name.
				/// </summary>
				private static string XMLFILENAME = "Extensions.xml";

				/// <summary>
				/// Location of the third-party scripts (and Extensions.xml file).
				/// </summary>
				private static string ADDINSCRIPTS_RELATIVE_PATH = "AddInSQLScripts";

				#region Parameter names
				/// <summary>
				/// Name of the name field in the GET_EXTENSION_COMMAND.
				/// </summary>
				private static string NAME_PARAM_NAME = "@nameparam";

				/// <summary>
				/// Name of the version field in the UPDATE_EXTENSION_COMMAND and INSERT_EXTENSION_COMMAND.
				/// </summary>
				private static string VERSION_PARAM_NAME = "@versionparam";
				#endregion

				/// <summary>
				/// The get extension query string.
				/// </summary>
				private static string GET_EXTENSION_COMMAND = "SELECT [Name], [Version] FROM [{0}].[dbo].[ExtensionVersion] WITH(updlock) WHERE [Name] = " + NAME_PARAM_NAME;

				/// <summary>
				/// The update extension query string.
				/// </summary>
				private static string UPDATE_EXTENSION_COMMAND = "UPDATE [{0}].[dbo].[ExtensionVersion] SET [Version] = " + VERSION_PARAM_NAME + " WHERE [Name] = " + NAME_PARAM_NAME;

				/// <summary>
				/// The insert extension query string.
				/// </summary>
				private static string INSERT_EXTENSION_COMMAND = "INSERT INTO [{0}].[dbo].[ExtensionVersion] ([Name], [Version]) VALUES(" + NAME_PARAM_NAME + "," + VERSION_PARAM_NAME + ")";

				/// <summary>
				/// The database builder object received from in our constructor
				/// </summary>
				private readonly DBBuilder _oDatabaseBuilder;

				/// <summary>
				/// Server for the target database
				/// </summary>
				private string _strTargetServer;

				/// <summary>
				/// Username for the target database
				/// </summary>
				private string _strUser;

				/// <summary>
				/// Password for the target database
				/// </summary>
				private string _strPassword;

				/// <summary>
				/// Name of the target database
				/// </summary>
				private string _strDatabase;

				/// <summary>
				/// Current SQL connection
				/// </summary>
				private SqlConnection _oCurrentConnection;

				/// <summary>
				/// The current transaction
				/// </summary>
				private SqlTransaction _oCurrentTransaction;

				/// <summary>
				/// The current version record, if applicable
				/// </summary>
				private IExtensionRecord _oCurrentRecord;

				/// <summary>
				/// Cache for the full script path for Extensions.xml
				/// </summary>
				private string _strXmlFileLocationCache;

				/// <summary>
				/// Factory constructor
				/// </summary>
				public static ThirdPartyExtensionRunner CreateNew(
										DBBuilder builder,
										string strTargetServer,
										string strDatabase,
										string strUser,
										string strPassword
						)
				{
						return new ThirdPartyExtensionRunner(
										builder, strTargetServer, strDatabase, strUser, strPassword
						);
				}


				/// <summary>
				/// Constructor.  Pass in a database builder, target server, target database, target username, and target password
				/// </summary>
				protected ThirdPartyExtensionRunner(
								DBBuilder builder,
								string strTargetServer,
								string strDatabase,
								string strUser,
								string strPassword
								)
				{
						_oDatabaseBuilder = builder;
						_strTargetServer = strTargetServer;
						_strDatabase = strDatabase;
						_strUser = strUser;
						_strPassword = strPassword;
				}

				/// <summary>
				/// Runs all third-party extension scripts
				/// </summary>
				public void Run()
				{
						StreamReader oReader = null;
						try
						{
								string strPath = Path.Combine(
												XmlFileLocation,
												XMLFILENAME
								);
								// A missing folder or missing manifest is not an error; oReader
								// stays null and Run does nothing.
								oReader = File.OpenText(strPath);
						}
						catch (DirectoryNotFoundException)
						{
								// Ignore this case - no extensions installed
						}
						catch (FileNotFoundException)
						{
								// Ignore this case, too
						}
						catch (Exception ex)
						{
								// Any other failure while opening the manifest is wrapped so
								// callers see a single exception type.
								throw new ExtensionsScriptException(
												"Error reading Extensions.xml file: " +
															 ex.Message, ex
								);
						}

						// If we have an Extensions XML file, run the extension
						if (oReader != null)
						{
								Sage.MMSAdmin.DBEngine.SQL.Extensions.Extensions oExtensions = null;
								try
								{
										oExtensions = ExtensionReader.Read(oReader);
								}
								catch (Exception ex)
								{
										throw new ExtensionsScriptException(
														"Error in Extensions.xml file: " + ex.Message, ex
										);
								}

								// Make sure we got something real out of it
								if (oExtensions == null)
								{
										// A read that returns null without throwing is treated as
										// a failure rather than as an empty manifest.
										throw new ExtensionsScriptException(
														"Could not read Extensions.xml file at " + XmlFileLocation
										);
								}

								// Close out the file
								if (oReader != null)
								{
										// The file is closed before any script runs, so it is not
										// held open during the database work.
										oReader.Close();
										oReader.Dispose();
										oReader = null;
								}

								// Create a strategy object, and run it
								IExtensionStrategy oStrategy =
												                ExtensionStrategy.CreateNew();
								// Note: it's Execute's responsibility to write the data back out
								oStrategy.Execute(oExtensions, this);
						}
				}

				#region Properties
				/// <summary>
				/// Path to the location of the third-party XML file and scripts.
				/// </summary>
				private string XmlFileLocation	
				{
						get
						{
								// Built on first use and cached; RootPath is read once, so later
								// changes to the builder's root path are not picked up.
								return _strXmlFileLocationCache 
														?? 
												(_strXmlFileLocationCache
														= Path.Combine(_oDatabaseBuilder.RootPath, ADDINSCRIPTS_RELATIVE_PATH)
												);
						}
				}
				#endregion

				#region IExtensionScriptRunner Implementation

				void IExtensionScriptRunner.RunScript(string scriptName)
				{
						// Script names are resolved relative to the add-in scripts folder, next to
						// the manifest.
						string strPath = Path.Combine(XmlFileLocation, scriptName);
						string strScriptBody = string.Empty;
						
						using (StreamReader oReader = File.OpenText(strPath))
						{							
								if (oReader == null)
								{
										throw new ExtensionsScriptException
												("Could not read " + scriptName + " file at " + XmlFileLocation);
								}

								strScriptBody = 	oReader.ReadToEnd();
						}

						// Run the script via SQL
						SqlCommand oCommand = _oCurrentConnection.CreateCommand();
						oCommand.Transaction = _oCurrentTransaction;
						DBUtils.RunSQLScript(
										oCommand,
										strScriptBody);
				}

				/// <summary>
				/// Updates the extension version number for the given record
				/// </summary>
				void IExtensionScriptRunner.UpdateExtensionVersion(IExtensionRecord record)
				{
						string strVersionCommand;

						// Relies on GetExtensionRecord having been called for this add-in first,
						// because that call sets _oCurrentRecord; a null record means no row
						// exists and one is inserted.
						if (_oCurrentRecord != null)
						{
								// Update
								if (record.VersionNumber <= _oCurrentRecord.VersionNumber)
								{
										// Equal or lower versions are rejected, so rerunning an
										// add-in at its recorded version never rewrites the row.
										throw new ArgumentException("Version number must increase");
								}

								strVersionCommand = UPDATE_EXTENSION_COMMAND;

						}
						else
						{
								// Insert
								strVersionCommand = INSERT_EXTENSION_COMMAND;
						}

						AssertADOObjects();

						// Now run the actual command
						SqlCommand oCommand = _oCurrentConnection.CreateCommand();
						// The database name is placed inside brackets with the closing bracket
						// doubled, while name and version go in as parameters.
						oCommand.CommandText = string.Format(
								strVersionCommand,
								QuotedDatabaseName
						);
						oCommand.Transaction = _oCurrentTransaction;
						SqlParameter oNameParameter = oCommand.CreateParameter();
						oNameParameter.ParameterName = NAME_PARAM_NAME;
						oNameParameter.Value = record.Name;
						SqlParameter oVersionParameter = oCommand.CreateParameter();
						oVersionParameter.ParameterName = VERSION_PARAM_NAME;
						oVersionParameter.Value = record.VersionNumber;
						oCommand.Parameters.Add(oNameParameter);
						oCommand.Parameters.Add(oVersionParameter);
						oCommand.ExecuteNonQuery();

						// Caches the written record so a second update in the same run is checked
						// against the new version.
						_oCurrentRecord = record;
				}

				/// <summary>
				/// Retrieves an extension record with the given name from the database, if any; otherwise, null.
				/// </summary>
				/// <param name="name"></param>
				/// <returns></returns>
				IExtensionRecord IExtensionScriptRunner.GetExtensionRecord(string name)
				{
						AssertADOObjects();

						// set up and run the SQL command
						SqlCommand oCommand = _oCurrentConnection.CreateCommand();
						oCommand.Transaction = _oCurrentTransaction;
						// The updlock hint keeps the read row locked until the transaction ends,
						// so another session cannot change that add-in's version between this read
						// and the update.
						oCommand.CommandText = string.Format(GET_EXTENSION_COMMAND, QuotedDatabaseName);
						SqlParameter oNameParameter = oCommand.CreateParameter();
						oNameParameter.ParameterName = NAME_PARAM_NAME;
						oNameParameter.Value = name;
						oCommand.Parameters.Add(oNameParameter);

						SqlDataReader oReader = oCommand.ExecuteReader();
						// Only the first row is read; Name is expected to match at most one row.
						oReader.Read(); 

						// Retrieve the results, which we expect to be <name, version>.
						if (oReader.HasRows)
						{
								object[] results = new object[2];
								oReader.GetValues(results);

								// Note the cast
								_oCurrentRecord = new ExtensionRecord(results[0] as string, (int)results[1]);
						}
						else
						{
								_oCurrentRecord = null;
						}

						// cleanup and return
						oReader.Close();
						return _oCurrentRecord;
				}

				/// <summary>
				/// Starts a transaction.  This is where we should open our connection to the database.
				/// </summary>
				void IExtensionScriptRunner.BeginTransaction()
				{
						// make and open connection
						MakeSQLConnection();
				}
	
				/// <summary>
				/// Commits a transaction.  This is where we should close our connection to the database.
				/// </summary>
				void IExtensionScriptRunner.CommitTransaction()
				{
						AssertADOObjects();
						// Commit happens before the connection closes; if Commit throws, the
						// connection stays open.
						_oCurrentTransaction.Commit();
						CloseConnection();
				}
	
				/// <summary>
				/// Rolls back a transaction.  This is where we should close our connection to the database.
				/// </summary>
				void IExtensionScriptRunner.RollbackTransaction()
				{
						AssertADOObjects();
						_oCurrentTransaction.Rollback();
						CloseConnection();
				}
				#endregion

				#region Private methods
				/// <summary>
				/// The target database name with closing brackets escaped for use inside [ ].
				/// </summary>
				private string QuotedDatabaseName
				{
						get
						{
								// A null database name becomes empty, which gives the invalid
								// identifier [], so the command fails at the server.
								return (_strDatabase ?? string.Empty).Replace("]", "]]");
						}
				}

				/// <summary>
				/// Sets up an SQL connection using our retained information
				/// </summary>
				private void MakeSQLConnection()
				{
						_oCurrentConnection = new SqlConnection();
						// Pooling is disabled, so closing actually ends the session. Values are
						// inserted as they are, so a semicolon in any of them changes how the
						// string is parsed.
						_oCurrentConnection.ConnectionString = 
                         string.Format(@"Data Source={0};Initial Catalog={1};Pooling=false;UID={2};Pwd={3}", 
								_strTargetServer,
								_strDatabase, _strUser, _strPassword);
						_oCurrentConnection.Open();

						// ReadCommitted plus the updlock hint on the version read serialises
						// competing runs for the same add-in.
						_oCurrentTransaction = _oCurrentConnection.BeginTransaction(IsolationLevel.ReadCommitted);
				}

				/// <summary>
				/// Closes the current connection and releases the transaction.
				/// </summary>
				private void CloseConnection()
				{
						AssertADOObjects();
						_oCurrentConnection.Close();
						_oCurrentConnection = null;
						// Clearing both fields makes any later call fail in AssertADOObjects until
						// a new transaction begins.
						_oCurrentTransaction = null;
				}

				/// <summary>
				/// Throws an ArgumentNullException if the connection or transaction
				/// have not been initialized.
				/// </summary>
				private void AssertADOObjects()
				{
						// ArgumentNullException is thrown even though no argument is null; callers
						// that catch this exception rely on the current type.
						if (_oCurrentConnection == null)
						{
								throw new ArgumentNullException("The connection must not be null");
						}
						if (_oCurrentTransaction == null)
						{
								throw new ArgumentNullException("The transaction must not be null"); 
						}
				}
				#endregion
		}
}
