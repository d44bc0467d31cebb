/*
 * Names the module's screen objects; RelationshipGridList builds its entity grid under EntityList,
 * and the two data-entry names differ only by the trailing 2.
 */
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for ScreenObjNames.
	/// </summary>
	internal class ScreenObjNames
	{
		public ScreenObjNames()
		{
		}

		public static string RelatedEntityLinksList = "RelatedEntityLinksList";
		public static string RelatedEntityLinksFilterBox  = "RelatedEntityLinksFilterBox";
		public static string RelatedEntityLinkEntry  = "RelatedEntityLinkEntry";
		public static string RelatedEntityDataEntry  = "RelatedEntityDataEntry";
		public static string MaintenanceList  = "MaintenanceList";
		public static string EntityList = "EntityList";
		public static string RelatedEntityDataEntry2  = "RelatedEntityDataEntry2";
	}
}
