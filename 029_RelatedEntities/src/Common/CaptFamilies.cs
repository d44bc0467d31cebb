/*
 * Names the translation families the module reads or fills: RelatedEntityLink for relationship
 * captions, RelatedEntities for Helper's entity list, and SS_RelViewFields for per-entity grid
 * columns.
 */
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for CaptFamilies.
	/// </summary>
	internal class CaptFamilies
	{
		public CaptFamilies()
		{
		}

		public static string RelatedEntityLink = "RelatedEntityLink";
		public static string RelatedEntityRelationship = "RelatedEntityRelationship";
		public static string RelatedEntities = "RelatedEntities";
        public static string SS_RelViewFields = "SS_RelViewFields"; 
	}
}
