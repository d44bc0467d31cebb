/*
 * Holds the method codes for the link administration and relationship screens as static strings.
 */
namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for MethodNames.
	/// </summary>
	internal class MethodNames
	{
		public MethodNames()
		{
		}

		/// <summary>
		/// Stored values differ from the field names; RunAdminRelatedEntityLinkList holds
		/// RunREALinkList, so matching uses the value.
		/// </summary>
		public static string RunAdminRelatedEntityLinkList = "RunREALinkList";  
		public static string RunAdminRelatedEntityLinkNew = "RunREALinkNew";    
		public static string RunAdminRelatedEntityLinkEdit = "RunREALinkEdit";   
		public static string RunAdminRelatedEntityLinkDelete = "RunREALinkDelete";
		public static string RunAdminRelatedEntityLinkView = "RunREALinkView";  

		public static string RunRelatedEntityRelationshipList = "RunREList";  
		public static string RunRelatedEntityRelationshipNew = "RunRENew";    
		/// <summary>
		/// The two maintenance entries carry distinct values, RunREEdit and RunREEdit2.
		/// </summary>
		public static string RunRelatedEntityRelationshipMaintenance = "RunREEdit";   
		public static string RunRelatedEntityRelationshipMaintenance2 = "RunREEdit2";  

	}
}
