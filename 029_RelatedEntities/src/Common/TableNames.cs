/*
 * Holds the names of the two relationship tables, one for link definitions and one for data rows.
 */
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for TableNames.
	/// </summary>
	internal class TableNames
	{
		public TableNames()
		{

		}
		public static string RelatedEntityLinks = "RelatedEntityLinks";   
		public static string RelatedEntityData = "RelatedEntityData";
	}
}
