using System;
using System.Collections;

namespace Sage.MMSAdmin.SAA.Database.SQL
{
	/// <summary>
	/// Version-number helpers of the config-database builder.
	/// </summary>
	internal static class Internals
	{
		/// <summary>
		/// Turns a six-digit database version (two digits each for major, minor and build, as
		/// GetDatabaseVersion builds it) into "major.minor.build"; 120307 gives "12.3.7".
		/// </summary>
		internal static string VersionInt2String(int version)
		{
			if (version < 0)
				version = 0;
			return string.Format("{0}.{1}.{2}", version / 10000, version % 10000 / 100, version % 100);
		}

		/// <summary>
		/// The number between the last two dots of a script resource name:
		/// "….UpdateScriptsConfig.120307.sql" gives 120307.
		/// </summary>
		internal static int GetScriptNumber(string fullScriptName)
		{
			int dot2 = fullScriptName.LastIndexOf(".");
			int dot1 = fullScriptName.LastIndexOf(".", dot2 - 1);
			return Convert.ToInt32(fullScriptName.Substring(dot1 + 1, dot2 - dot1 - 1));
		}
	}

	/// <summary>
	/// Orders script resource names by their number rather than their text.
	/// </summary>
	internal class NumericCompare : IComparer
	{
		int IComparer.Compare(object x, object y)
		{
			return Internals.GetScriptNumber((string)x).CompareTo(Internals.GetScriptNumber((string)y));
		}
	}
}
