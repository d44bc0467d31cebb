using System;
using System.Linq;
using ValmeVex.Utility;

namespace ValmeVex.Client.Environment
{
    /// <summary>
    /// Per-user terminology switch, stored in HKCU under the Reporter key.
    /// </summary>
    public static class Terminology
    {
        /// <summary>
        /// Whether or not the application terminology defaults are enabled (from Registry)
        /// </summary>
        public static bool TerminologyEnabled
        {
            get
            {
                // Starts as an empty string so a missing value falls into the default branch
                // below.
                object oTerminologyEnabled = string.Empty;
                WinRegistryHelper.fReadValue("HKCU", Registry.ReporterTopRegKey, "TerminologyEnabled", "", ref oTerminologyEnabled);

                // If no Terminology Enabled registry value found, default to true and 
                // also save it in the registry for future use

                if (string.IsNullOrEmpty(oTerminologyEnabled as string))
                {
                    oTerminologyEnabled = "True";
                    // The default is written as a bool, which the helper is assumed to store as
                    // "True", so later reads parse the same way.
                    SetTerminologyEnabledRegistry(true);
                }

                // Boolean.Parse accepts only "True" or "False", ignoring case and surrounding
                // spaces. Any other stored text, such as "1", throws FormatException.
                return Boolean.Parse(oTerminologyEnabled as string);
            }

            set
            {
                // Comparing first skips a registry write when the value is unchanged, though the
                // read may still save the default.
                if (TerminologyEnabled != value)
                    SetTerminologyEnabledRegistry(value);
            }
        }

        /// <summary>
        /// Sets the registry value for Terminology Enabled
        /// </summary>
        private static void SetTerminologyEnabledRegistry(bool bTerminologyEnabled)
        {
            object oTerminologyEnabled = bTerminologyEnabled;

            WinRegistryHelper.fWriteValue("HKCU", Registry.ReporterTopRegKey, "TerminologyEnabled", ref oTerminologyEnabled);
        }
    }

    /// <summary>
    /// The classic, non-configurable constants
    /// </summary>
    public static class Registry
    {
        /// <summary>
        /// The top level registry key under which all of Reporter's application
        /// settings are stored
        /// </summary>
        public static string ReporterTopRegKey
        {
            get
            {
                // Registry paths are not case-sensitive, so "Software" and "SOFTWARE" in these
                // keys refer to the same hive branch.
                return "Software\\BridaTix\\Excel Edition\\4.0";
            }
        }

        public static string CalcViewerTopRegKey
        {
            get
            {
                return "SOFTWARE\\BridaTix\\Calculation Viewer\\4.0";
            }
        }

        public static string DataEntryTopRegKey
        {
            get
            {
                return "SOFTWARE\\BridaTix\\Data Entry\\4.0";
            }
        }
    }
}
