/*
 * Lists lower-case column names for the relationship tables and views. renl_ columns describe a
 * link between two entity types, and rend_ columns describe one stored relationship between two
 * record ids. vListRelatedEntityData exposes both sets, so one WHERE clause can filter on renl_
 * and rend_ columns together.
 */
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for FieldNames.
	/// </summary>
	internal class FieldNames
	{
		public FieldNames()
		{
		}
		public static string REnL_RelatedEntityLinkId = "renl_relatedentitylinkid";
		public static string REnL_Type = "renl_type";
		public static string REnL_Entity1 = "renl_entity1";
		public static string REnL_Entity2 = "renl_entity2";
		public static string REnL_Relationship = "renl_relationship";
		public static string REnL_Reciprocal = "renl_reciprocal";
		public static string REnL_Description = "renl_description";
		public static string REnL_Color = "renl_color";

		/// <summary>
		/// rend_relatedentitylinkid ties a data row to its link row; OpenBoxRelatedEntityDataQuery
		/// filters on the link id of that view.
		/// </summary>
		public static string REnD_RelatedEntityDataId = "rend_relatedentitydataid";
		public static string REnD_RelatedEntityLinkId = "rend_relatedentitylinkid";
		public static string REnD_Entity1Id = "rend_entity1id";
		public static string REnD_Entity2Id = "rend_entity2id";
		public static string REnD_Type = "rend_type";
		public static string REnD_Deleted = "rend_deleted";
		public static string REnD_Notes = "rend_notes";
		public static string REnD_Relationship = "rend_relationship";
		public static string REnD_Entity2 = "rend_entity2";
	}
}
