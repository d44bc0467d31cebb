/*
 * Loads branding settings once, in the static constructor, from named fields of the IABranding
 * type in the IABranding assembly through AssemblyManager. It keeps them in public static fields
 * that the rest of the program reads.
 */
using ValmeVex.Utility;
using System.Reflection;


namespace ValmeVex.Branding
{
    /// <summary>
    /// Manager class to handle branding
    /// </summary>
    public static class BrandingManager
    {       
       public static string IAProductName;
       public static string company;       
       public static string mainMenu;
       public static string mainToolbar;
       public static string sliceToolbar;
       public static string rowColToolbar;
       public static string copyRight;
       public static string portalName;
       public static string helpUser;
       public static bool isIABranding; 
       public static bool menus;
        /// <summary>
        /// Runs once, before the first access to any member, so every field is already filled when
        /// it is read.
        /// </summary>
        static BrandingManager()
        {
            // The "as string" cast gives null for any field whose value is missing or not a
            // string.
            IAProductName = AssemblyManager.GetFieldValue("IABranding", "IABranding", "IAProductName") as string;
            company = AssemblyManager.GetFieldValue("IABranding", "IABranding", "company") as string;
            mainMenu = AssemblyManager.GetFieldValue("IABranding", "IABranding", "mainMenu") as string;
            mainToolbar = AssemblyManager.GetFieldValue("IABranding", "IABranding", "mainToolbar") as string;
            sliceToolbar = AssemblyManager.GetFieldValue("IABranding", "IABranding", "sliceToolbar") as string;
            rowColToolbar = AssemblyManager.GetFieldValue("IABranding", "IABranding", "rowColToolbar") as string;
            copyRight = AssemblyManager.GetFieldValue("IABranding", "IABranding", "copyRight") as string;
            portalName = AssemblyManager.GetFieldValue("IABranding", "IABranding", "portalName") as string;
            helpUser = AssemblyManager.GetFieldValue("IABranding", "IABranding", "helpUser") as string;
            // A direct bool cast throws on a null or non-bool value, and the class then fails with
            // TypeInitializationException on every access.
            isIABranding = (bool)AssemblyManager.GetFieldValue("IABranding", "IABranding", "isIABranding");
            menus = (bool)AssemblyManager.GetFieldValue("IABranding", "IABranding", "menus");
            
       }
       /// <summary>
       /// Uses the same assembly name as the field lookups above.
       /// </summary>
       public static Assembly GetBrandingAssembly()
       {
           return AssemblyManager.GetAssembly("IABranding");
       }
    }
}
