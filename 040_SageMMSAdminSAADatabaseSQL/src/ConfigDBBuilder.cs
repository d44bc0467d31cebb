/*
 * Creates, upgrades and checks a SQL Server configuration database through the
 * IDatabaseMaintenance interface. Creation runs three embedded scripts in a fixed order (tables,
 * inserted rows, then relations and constraints) and stamps version 12.0.0 into regVersionInfo.
 * Updating gathers embedded update scripts numbered no higher than the product file version and
 * sorts them. It runs each script newer than the stored version in its own transaction, records
 * that script's version, and finally writes the product file version. Versions are handled as
 * integers of the form MMmmbb, read from regVersionInfo, with -1 when no row is found.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;
using System.Text;
using Sage.MMSAdmin.SAA.Database.SQL.Properties;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.DBEngine.SQL;

namespace Sage.MMSAdmin.SAA.Database.SQL
{
	public class ConfigDBBuilder : IDatabaseMaintenance
	{
		#region IDbEngine Members

		void IDatabaseMaintenance.CreateDatabase(DBConnectionData connectData, DatabaseCreateArgs createArgs)
		{
			// The database is created outside the try block, so a failure here is not wrapped in
			// DBSetupException.
			DBUtils.CreateDatabase(connectData);

			// Run the Scripts
			try
			{
				var assembly = typeof(ConfigDBBuilder).Assembly;
				//Script for CONFIG DB; to create the tables.
				string sqlScript = DBUtils.ReadSQLScriptFromResource(assembly, MMSSQLScripts.ConfigDBCreateTables, CreateScriptResPath);
				DBUtils.RunSQLScript(connectData, sqlScript);

				// Script for CONFIG DB; to insert roles and email-processor settings.
				sqlScript = DBUtils.ReadSQLScriptFromResource(assembly, MMSSQLScripts.ConfigDBInsertStatements, CreateScriptResPath);
				DBUtils.RunSQLScript(connectData, sqlScript);

				// Script for CONFIG DB; to create the relations and constraints.
				sqlScript = DBUtils.ReadSQLScriptFromResource(assembly, MMSSQLScripts.ConfigDBRelationsAndConstraints, CreateScriptResPath);
				// Relations and constraints are added only after the tables exist and the rows are
				// inserted.
				DBUtils.RunSQLScript(connectData, sqlScript);

				// Update DB Version
				string sqlVer = CreateDBVersionUpdateSQL(12, 0, 00);
				// Read back by GetDatabaseVersion, 12, 0, 0 becomes 120000.
				DBUtils.RunSQLScript(connectData, sqlVer);
			}
			catch (Exception x)
			{
				// The database created above is left in place when a script fails.
				throw new DBSetupException(Resources.DBCreationFailed, x);
			}
		}

		string IDatabaseMaintenance.UpdateDatabase(DBConnectionData connectData)
		{
			try
			{
				UpdateDatabasePrivate(connectData);
				// The version returned is read after the final stamp written by
				// UpdateDatabaseVersion.
				return ((IDatabaseMaintenance) this).GetDBVersion(connectData);
			}
			catch (Exception x)
			{
				throw new DBSetupException(Resources.DBUpdateFailed, x);
			}
		}

		string IDatabaseMaintenance.TestDatabase(DBConnectionData connectData)
		{
			try
			{
				bool exists = DBUtils.CheckDbExists(connectData);
				if (!exists)
					throw new DBSetupException(string.Format(Resources.DBDoesntExist, connectData.Database));
			}
			catch (DBSetupException)
			{
				// Rethrown as is, so the "doesn't exist" message is not rewrapped by the general
				// catch below.
				throw;
			}
			catch (Exception x)
			{
				throw new DBSetupException(Resources.DBExistenceCheckErr, x);
			}
			return ((IDatabaseMaintenance) this).GetDBVersion(connectData);
		}

		string IDatabaseMaintenance.GetDBVersion(DBConnectionData connectData)
		{
			try
			{
				var version = GetDatabaseVersion(connectData);
				return Internals.VersionInt2String(version);
			}
			catch (Exception x)
			{
				throw new DBSetupException(Resources.DBVerCheckErr, x);
			}
		}

		#endregion

		/// <summary>
		/// Embedded resource names are the namespace plus folder plus file name, so this prefix
		/// selects the creation scripts.
		/// </summary>
		private static string CreateScriptResPath => typeof(ConfigDBBuilder).Namespace + ".SqlScriptsConfig.";

		private static string UpdateScriptResPath => typeof(ConfigDBBuilder).Namespace + ".UpdateScriptsConfig.";

		#region IDBManagement Members

		private void UpdateDatabasePrivate(DBConnectionData dbcData)
		{
			Assembly assembly = typeof(ConfigDBBuilder).Assembly;
			// The list is already filtered against the product version and sorted oldest first.
			string[] updScripts = ConfigDBBuilder.GetUpdateScripts(assembly, UpdateScriptResPath);

			using (SqlConnection conn = DBAuth.NewConnection(dbcData))
			{
				//now loop thru scripts from version+1 to assembly version
				int dbversion = ConfigDBBuilder.GetDatabaseVersion(dbcData);
				// One command is reused for every script, and its Transaction is reassigned for
				// each script.
				SqlCommand cmd = conn.CreateCommand();
				foreach (string resid in updScripts)
				{
					int scriptversion = Internals.GetScriptNumber(resid);
					// For example, 120305 / 10000 gives 12.
					int scriptversionProduct = scriptversion / 10000; //only consider first 4 digits

					// The stored version is read once before the loop, so every script above the
					// starting version runs, and all of them run when it is -1.
					if (scriptversion > dbversion)
					{
						using (SqlTransaction transaction = conn.BeginTransaction())
						{
							cmd.Transaction = transaction;
							string script = DBUtils.ReadSQLScriptFromResource(assembly, resid);
							DBUtils.RunSQLScript(cmd, script);
							transaction.Commit();
						}
						// The code step is named after the script number, e.g. Update_120305, and
						// runs after the SQL commit, outside its transaction.
						Util.CodeDBUpdateHelper.ExecuteUpdate($"Update_{scriptversion}");

						// For 120305, minor is 3 and build is 5.
						int minor = scriptversion % 10000 / 100;
						int build = scriptversion % 100;
						string sqlVer = ConfigDBBuilder.CreateDBVersionUpdateSQL(scriptversionProduct, minor, build);

						DBUtils.RunSQLScript(cmd, sqlVer);
					}
				}
			}
			// The product file version is stamped even when no script ran.
			ConfigDBBuilder.UpdateDatabaseVersion(dbcData);
		}

		private static int GetDatabaseVersion(DBConnectionData connectData)
		{
			//version to return
			int version = -1;
			using (SqlConnection conn = DBAuth.NewConnection(connectData))
			{
				// Create the command
				using (SqlCommand cmd = conn.CreateCommand())
				{
					cmd.CommandType = System.Data.CommandType.Text;
					cmd.CommandText = @"
SELECT
	VersionInfoMajorVersion,
	VersionInfoMinorVersion,
	VersionInfoBuildVersion
FROM regVersionInfo
";

					//and execute it
					using (var reader = cmd.ExecuteReader())
					{
						if (reader.Read())
						{
							// For example, 12, 3 and 5 give "120305", which is 120305; a part
							// above 99 adds digits.
							string nvers = string.Format("{0:00}{1:00}{2:00}", Convert.ToInt32(reader["VersionInfoMajorVersion"]), Convert.ToInt32(reader["VersionInfoMinorVersion"]), Convert.ToInt32(reader["VersionInfoBuildVersion"]));
							version = Convert.ToInt32(nvers);
						}

						//cleanup
						reader.Close();
					}
				}

				//cleanup
				conn.Close();
			}
			return version;
		}

		[DebuggerStepThrough]
		private static string CreateDBVersionUpdateSQL(int major, int minor, int build)
		{
			// Maximum capacity 1000; appending past it throws ArgumentOutOfRangeException.
			StringBuilder sb = new StringBuilder(500, 1000);
			sb.Append("UPDATE regVersionInfo SET VersionInfoMajorVersion = ");
			sb.Append(major.ToString());
			sb.Append(", VersionInfoMinorVersion = ");
			sb.Append(minor.ToString());
			sb.Append(", VersionInfoBuildVersion = ");
			sb.Append(build.ToString());
			sb.Append(", VersionInfoLastUpdate = CONVERT(datetime, '");
			// Invariant culture keeps the literal in one fixed format; the time is local.
			sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
			sb.Append("')\r\nGO\r\n");
			return sb.ToString();
		}

		private static string[] GetUpdateScripts(Assembly a, string updateScriptResPath)
		{
			string[] resids = a.GetManifestResourceNames();
			// Sized for every resource, but only the first workc slots are filled.
			string[] work = new string[resids.Length];
			int assemblyV = GetAssemblyVersion(a);
			int workc = 0;
			//loop thru all res-ids
			foreach (string resid in resids)
			{
				//skip those that aren't update-scripts
				if (!resid.StartsWith(updateScriptResPath)) continue;

				//if script version is greater than assembly version, ignore
				int scriptV = Internals.GetScriptNumber(resid);
				// Scripts for versions newer than the running product are skipped.
				if (scriptV > assemblyV) continue;

				//else looks good
				work[workc++] = resid;
			}

			//resize array
			string[] toret = new string[workc];
			Array.Copy(work, 0, toret, 0, workc);

			//sort it so updates are run in "correct" (oldest) to newest order.
			Array.Sort(toret, new NumericCompare());
			return toret;
		}

		[DebuggerStepThrough]
		private static int GetAssemblyVersion(Assembly a)
		{
			//get the assembly version
			Version v = ProductVersion.CallerFileVersion();
			//convert it to an int: major.minor.build (2 digits each)
			string V = string.Format("{0:00}{1:00}{2:00}", v.Major, v.Minor, v.Build);
			// File version 12.3.5 becomes "120305", which parses to 120305.
			int V2 = int.Parse(V);

			return V2;
		}

		private static void UpdateDatabaseVersion(DBConnectionData connectData)
		{
			Assembly assembly = typeof(ConfigDBBuilder).Assembly;
			// Same version source as GetAssemblyVersion, so the stamp matches the highest script
			// that was allowed to run.
			Version newVersion = ProductVersion.CallerFileVersion();

			//now update version
			string sqlVer = CreateDBVersionUpdateSQL(newVersion.Major, newVersion.Minor, newVersion.Build);
			DBUtils.RunSQLScript(connectData, sqlVer);
		}

		#endregion
	}
}
