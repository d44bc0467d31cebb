namespace Sage.MMSAdmin.SAA.Database.SQL
{
	/// <summary>
	/// Provides resource ids for database-creation scripts.
	/// </summary>
	class MMSSQLScripts
	{
		/// <summary> Script for CONFIG DB; to create the tables.</summary>
		public const string ConfigDBCreateTables = "ConfigDBCreateTables";
		/// <summary> Script for CONFIG DB; to insert roles and email-processor settings.</summary>
		public const string ConfigDBInsertStatements = "ConfigDBInsertStatements";
		/// <summary> Script for CONFIG DB; to create the relations and constraints.</summary>
		public const string ConfigDBRelationsAndConstraints = "ConfigDBRelationsAndConstraints";
	}
}
