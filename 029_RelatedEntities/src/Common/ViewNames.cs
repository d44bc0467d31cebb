namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for ViewNames.
	/// </summary>
	internal class ViewNames
	{
		public ViewNames()
		{
		}
		/// <summary>
		/// Both views are queried by name in raw SQL, so the names must match the views in the
		/// database.
		/// </summary>
		public static string SelectRelatedEntityLinks = "vSelectRelatedEntityLinks";   
		public static string ListRelatedEntityData = "vListRelatedEntityData";   
	}
}
