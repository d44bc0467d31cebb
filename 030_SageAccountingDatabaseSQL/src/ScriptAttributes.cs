using System.ComponentModel;

namespace Sage.Accounting.Database.SQL
{
	/// <summary>
	/// The file name (without extension) of a setup script.
	/// </summary>
	public class FileNameAttribute : DescriptionAttribute
	{
		public FileNameAttribute(string strFileName)
			: base(strFileName)
		{
		}
	}

	/// <summary>
	/// The progress text shown while a setup script runs.
	/// </summary>
	public class UserDescriptionAttribute : DescriptionAttribute
	{
		public UserDescriptionAttribute(string strDescription)
			: base(strDescription)
		{
		}
	}
}
