namespace Sage.MMSAdmin.SAA.Database.SQL.Properties
{
	/// <summary>
	/// The messages of Resources.resx.
	/// </summary>
	internal class Resources
	{
		private static global::System.Resources.ResourceManager resourceMan;

		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if (resourceMan == null)
					resourceMan = new global::System.Resources.ResourceManager("Sage.MMSAdmin.SAA.Database.SQL.Properties.Resources", typeof(Resources).Assembly);
				return resourceMan;
			}
		}

		internal static string DBCreationFailed => ResourceManager.GetString("DBCreationFailed");

		internal static string DBUpdateFailed => ResourceManager.GetString("DBUpdateFailed");

		internal static string DBDoesntExist => ResourceManager.GetString("DBDoesntExist");

		internal static string DBExistenceCheckErr => ResourceManager.GetString("DBExistenceCheckErr");

		internal static string DBVerCheckErr => ResourceManager.GetString("DBVerCheckErr");
	}
}
