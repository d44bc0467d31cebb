using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Controls;

namespace RelatedEntities.Common
{
	/// <summary>
	/// QueryFieldNames for Web tbx fields
	///  and use as quick ref in code
	/// </summary>
	internal class QueryFieldNames
	{
		public QueryFieldNames()
		{
		}

		/// <summary>
		/// Names of request and query-string parameters passed between the add-on's pages.
		/// </summary>
		public static string RelationshipType = "RelationshipType";
		public static string EntityLinkId = "EntityLinkId";
		public static string Entity1Id = "Entity1Id";
		public static string LISTrend_delete = "LISTrend_delete";
	}
}
