/*
 * Holds branding text and two flags in public static fields; none is readonly or const, so any
 * code can read or overwrite them at run time.
 */
namespace IABranding 
{
	public static class IABranding
	{
		public static string IAProductName = "Contoso BI For Contoso 200";
        public static string company = "Contoso Ltd";
		public static string mainMenu   = "Contoso &BI";
		public static string mainToolbar    =   "Contoso BI Main";
		public static string sliceToolbar = 	"Contoso BI Pages";
		public static string rowColToolbar  =   "Contoso BI Rows and Columns";
		public static string copyRight  =   "Copyright © 1999-2009 All rights reserved. Contoso Ltd";
		public static string portalName  =   "Contoso BI Portal";
		public static string helpUser  =   "";
		/// <summary>
		/// Both flags start false and nothing here sets them, so they change only when other code
		/// assigns them.
		/// </summary>
		public static bool isIABranding = false;
		public static bool menus = false;
    }
}
