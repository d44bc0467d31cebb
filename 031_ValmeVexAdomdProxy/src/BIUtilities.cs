/*
 * Holds helpers shared across the proxy layer: a late-bound property reader, a mapping from
 * provider name to access type, and the installed AdomdClient assembly version together with the
 * MSOLAP provider name derived from it. It also declares a timing helper and the enums that pick
 * which proxy family each BI wrapper builds.
 */
using System;
using System.Reflection;
using ValmeVex.AdomdProxy;
using ValmeVex.Utility;
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Summary description for Utilities.
    /// </summary>
    public static class Utilities
    {
        #region INTERNAL_METHODS

        #region INTERNAL_STATIC_METHODS

        /// <summary>
        /// Reads a property by name through reflection on the object's runtime type; a null oObject
        /// throws before the lookup.
        /// </summary>
        internal static object GetProperty(object oObject, string strPropertyName)
        {
            Type oType = oObject.GetType();
            return oType.InvokeMember(strPropertyName, BindingFlags.GetProperty, null, oObject, null);
        }

        #endregion
       
        #endregion
       
        #region PUBLIC_METHODS

        #region PUBLIC_STATIC_METHODS

        public static AdomdTypeEnum GetADOMDTypeFromProvider(string strProvider)
        {
            AdomdTypeEnum? eAdomdEnum = null;
            // Upper-casing makes the match case-insensitive: "msolap.3" becomes "MSOLAP.3" and
            // maps to AdomdClientV9. A null strProvider throws here.
            strProvider = strProvider.ToUpper();
            switch (strProvider)
            {
                case "MSOLAP.1":  // Fall through
                case "MSOLAP.2": eAdomdEnum = AdomdTypeEnum.ADOMDDBV8; break;
                case "MSOLAP.3":  // Fall through
                case "MSOLAP.4": eAdomdEnum = AdomdTypeEnum.AdomdClientV9; break;
                case "MONDRIAN": eAdomdEnum = AdomdTypeEnum.Mondrian; break;
            }

            // An unmatched provider leaves the nullable empty, and casting it throws
            // InvalidOperationException instead of returning a default.
            return (AdomdTypeEnum)eAdomdEnum;
        }

        /// <summary>
        /// The version of the loaded assembly that defines AdomdConnection is read again on every
        /// access.
        /// </summary>
        public static Version MSAdomdClientVersion
        {
            get
            {
                System.Reflection.Assembly oAssembly = System.Reflection.Assembly.GetAssembly(typeof(Microsoft.AnalysisServices.AdomdClient.AdomdConnection));
                return oAssembly.GetName().Version;
            }
        }

        public static string MSAdomdClientProvider
        {
            get
            {
                string strProvider = string.Empty;
                // Major version 9 maps to MSOLAP.3 and 10 or later (the 19.x client) maps to
                // MSOLAP.4; any older version returns an empty string.
                switch (MSAdomdClientVersion.Major)
                {
                    case 9: strProvider = "MSOLAP.3"; break;
                    case 10: strProvider = "MSOLAP.4"; break;
                    default: if (MSAdomdClientVersion.Major > 10) strProvider = "MSOLAP.4"; break;
                }
                return strProvider;
            }
        }
        #endregion

        #endregion

        #region DEVELOPER_DEBUG_CODE

        /// <summary>
        /// Measures elapsed time from construction, and GetTimeStamp may be called any number of
        /// times. Dispose does nothing, so a using block neither stops nor records the timing.
        /// </summary>
        public class TimeCheck : IDisposable
        {
            private DateTime _oStartTime;
            private string _strTimeCheckName;

            public TimeCheck(string strTimeCheckName)
            {
                this._oStartTime = DateTime.Now;
                this._strTimeCheckName = strTimeCheckName; 
            }

            public TimeSpan GetTimeStamp()
            {
                // The elapsed time uses local DateTime.Now, so a clock change between the two
                // readings alters the result.
                return DateTime.Now - this._oStartTime;
            }

            #region IDisposable Members

            void IDisposable.Dispose()
            {
            }
            #endregion
        }

        #endregion
    }

    #region INTERNAL_ENUMS
   
    /// <summary>
    /// The names match the OLE DB cube schema rowset columns, and their order gives their integer
    /// values from 0 (CATALOG_NAME) to 8 (DATA_UPDATED_BY).
    /// </summary>
    internal enum CubeDefPropertiesEnum
    {
        CATALOG_NAME, 
        DESCRIPTION, 
        CUBE_NAME, 
        CUBE_TYPE, 
        CREATED_ON, 
        LAST_SCHEMA_UPDATE, 
        SCHEMA_UPDATED_BY, 
        LAST_DATA_UPDATE, 
        DATA_UPDATED_BY
    }
    
    #endregion 

    #region PUBLIC_ENUMS

    /// <summary>
    /// Each BI wrapper's constructor switches on this value to choose its proxy class.
    /// GetADOMDTypeFromProvider produces it from a provider name.
    /// </summary>
    public enum AdomdTypeEnum
    {
        AdomdClientV9,
        ADOMDDBV8,
        Mondrian // added so all property and method info that was similar to the V9 Connection and Cube could reside in 1 class
    }

    #endregion
}
