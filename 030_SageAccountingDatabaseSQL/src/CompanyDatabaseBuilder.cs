using System;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Sage.Accounting.Database.SQL.Extensions;
using Sage.MMSAdmin.DBEngine.SQL;

namespace Sage.Accounting.Database.SQL
{
	/// <summary>
	/// Creates, tests and updates a company database. The admin service finds it by reflection and
	/// creates it with the site's root folder, where the setup scripts (SQLScripts\&lt;file name&gt;.sql,
	/// named by MMSSQLScriptsEnum) and the add-on extension scripts (AddInSQLScripts) are kept.
	/// </summary>
	public class CompanyDatabaseBuilder : DBBuilder, IDatabaseMaintenance
	{
		private const string SCRIPTS_RELATIVE_PATH = "SQLScripts";

		public CompanyDatabaseBuilder(string rootPath)
		{
			RootPath = rootPath;
		}

		/// <summary>
		/// Creates the database, runs the setup scripts in their order (each script can read the
		/// first period as the parameters @CurrentYear and @CurrentMonth), then the add-on extensions.
		/// </summary>
		void IDatabaseMaintenance.CreateDatabase(DBConnectionData connectData, DatabaseCreateArgs createArgs)
		{
			CyraliaDatabaseCreateArgs args = createArgs as CyraliaDatabaseCreateArgs
				?? new CyraliaDatabaseCreateArgs(DateTime.Today.Year, DateTime.Today.Month);

			DBUtils.CreateDatabase(connectData);
			using (SqlConnection conn = DBAuth.NewConnection(connectData))
			using (SqlCommand cmd = conn.CreateCommand())
			{
				cmd.Parameters.AddWithValue("@CurrentYear", args.CurrentYear);
				cmd.Parameters.AddWithValue("@CurrentMonth", args.CurrentMonth);
				foreach (MMSSQLScriptsEnum script in Enum.GetValues(typeof(MMSSQLScriptsEnum)))
				{
					Trace.WriteLine(Describe<UserDescriptionAttribute>(script));
					DBUtils.RunSQLScript(cmd, ReadScript(Describe<FileNameAttribute>(script)));
				}
			}
			RunExtensions(connectData);
		}

		/// <summary>
		/// Runs the add-on extension scripts not yet applied and gives the database version.
		/// </summary>
		string IDatabaseMaintenance.UpdateDatabase(DBConnectionData connectData)
		{
			RunExtensions(connectData);
			return ((IDatabaseMaintenance)this).GetDBVersion(connectData);
		}

		string IDatabaseMaintenance.TestDatabase(DBConnectionData connectData)
		{
			if (!DBUtils.CheckDbExists(connectData))
				throw new DBSetupException(string.Format("The company database {0} does not exist.", connectData.Database));
			return ((IDatabaseMaintenance)this).GetDBVersion(connectData);
		}

		/// <summary>
		/// The version the "sql definition" script records, as "major.minor.build".
		/// </summary>
		string IDatabaseMaintenance.GetDBVersion(DBConnectionData connectData)
		{
			using (SqlConnection conn = DBAuth.NewConnection(connectData))
			using (SqlCommand cmd = conn.CreateCommand())
			{
				cmd.CommandText = "SELECT MajorVersion, MinorVersion, BuildVersion FROM DatabaseVersion";
				using (SqlDataReader reader = cmd.ExecuteReader())
				{
					if (!reader.Read())
						throw new DBSetupException("The company database has no version.");
					return string.Format("{0}.{1}.{2}", Convert.ToInt32(reader[0]), Convert.ToInt32(reader[1]), Convert.ToInt32(reader[2]));
				}
			}
		}

		private void RunExtensions(DBConnectionData connectData)
		{
			ThirdPartyExtensionRunner.CreateNew(this, connectData.Server, connectData.Database, connectData.User, connectData.Password).Run();
		}

		private string ReadScript(string fileName)
		{
			string path = Path.Combine(Path.Combine(RootPath, SCRIPTS_RELATIVE_PATH), fileName + ".sql");
			if (!File.Exists(path))
				throw new DBSetupException("Setup script not found: " + path);
			return File.ReadAllText(path);
		}

		private static string Describe<T>(MMSSQLScriptsEnum script) where T : DescriptionAttribute
		{
			FieldInfo field = typeof(MMSSQLScriptsEnum).GetField(script.ToString());
			T attribute = (T)Attribute.GetCustomAttribute(field, typeof(T));
			return attribute == null ? script.ToString() : attribute.Description;
		}
	}
}
