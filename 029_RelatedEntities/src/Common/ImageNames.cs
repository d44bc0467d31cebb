/*
 * Gives the image file names for the relationship screen actions. The names keep their own case:
 * newparent.gif is lower case, while MaintainRelationship.gif is mixed case.
 */
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for ImageNames.
	/// </summary>
	internal class ImageNames
	{
		public ImageNames()
		{
		}

		public static string NewParent = "newparent.gif";
		public static string NewSibling = "newsibling.gif";
		public static string NewChild = "newchild.gif";
		public static string MaintainRelationship = "MaintainRelationship.gif";
		public static string ListView = "RelationshipListView.gif";
		public static string BoxView = "RelationshipBoxView.gif";
	}
}
