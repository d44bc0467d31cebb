/*
 * Keeps caption codes as static strings in three groups: link messages, relationship messages, and
 * the labels of the relationship screen's actions and views.
 */
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for Captions.
	/// </summary>
	internal class Captions
	{
		public Captions()
		{
		}

		/// <summary>
		/// The value is shorter than the field name, so text keyed by this entry must be stored
		/// under ReciprocalNameMustBeDifferent.
		/// </summary>
		public static string ReciprocalNameMustBeDifferentToRelationshipName = "ReciprocalNameMustBeDifferent";
		public static string RelatedEntityLinkAlreadyExists = "RelatedEntityLinkAlreadyExists";
		public static string RelatedEntityLinkIsUsedInRelationship = "RelatedEntityLinkIsUsedInRelationship";
		public static string ThereAreXXRelationships = "ThereAreXXRelationships";
		/// <summary>
		/// Holds the same string as CaptFamilies.RelatedEntityLink, so both names refer to one key.
		/// </summary>
		public static string RelatedEntityLink = "RelatedEntityLink";

		public static string CreateNewRelationship = "CreateNewRelationship";
		public static string RelationshipAlreadyExists = "RelationshipAlreadyExists";
		public static string Relationships = "Relationships";
		public static string DeleteSelectedRelationships = "DeleteSelectedRelationships";
		public static string NoRelationshipSelected = "NoRelationshipSelected";
		public static string RelationshipRecurrent = "RelationshipRecurrent";

		/// <summary>
		/// NewParent, NewSibling, NewChild, MaintainRelationship, ListView and BoxView reuse the
		/// field names found in ImageNames, which holds the image file names.
		/// </summary>
		public static string NewParent = "NewParent";
		public static string NewSibling = "NewSibling";
		public static string NewChild = "NewChild";
		public static string ParentOf = "ParentOf";
		public static string SiblingOf = "SiblingOf";
		public static string ChildOf = "ChildOf";
		public static string MaintainRelationship = "MaintainRelationship";
		public static string BoxView = "BoxView";
		public static string ListView = "ListView";
		public static string RelationshipMaintenance = "RelationshipMaintenance";


	}
}
