using System;
using System.Linq;
using System.Net.Mail;
using ValmeVex.Utility;

namespace ValmeVex.Client.Environment
{
    /// <summary>
    /// Per-user mail server setting, stored under the Reporter registry key in HKCU.
    /// </summary>
    public static class SMTP
    {
        /// <summary>
        /// The name of the SMTP server used for sending emails (from Registry)
        /// </summary>
        public static string SMTPServerName
        {
            get
            {
                // Starts as an empty string so a missing value falls into the default branch
                // below.
                object oSMTPServerName = string.Empty;
                WinRegistryHelper.fReadValue("HKCU", Registry.ReporterTopRegKey, "SMTPServer", "", ref oSMTPServerName);

                // If no SMTP Server Name registry value found, use current computer name as
                // default; also save it in the registry for future use

                if (string.IsNullOrEmpty(oSMTPServerName as string))
                {
                    oSMTPServerName = System.Environment.MachineName;
                    SetSMTPServerNameRegistry(oSMTPServerName as string);
                }

                return oSMTPServerName as string;
            }

            set
            {
                // Reading the getter first may itself write the machine-name default, so a write
                // only happens when the value differs.
                if (!SMTPServerName.Equals(value))
                    SetSMTPServerNameRegistry(value);
            }
        }

        /// <summary>
        /// Sets the registry value for SMTP Server name
        /// </summary>
        private static void SetSMTPServerNameRegistry(string strSMTPServerName)
        {
            // The registry helper takes the value by reference as an object, so the string is
            // boxed into a local first.
            object oSMTPServerName = strSMTPServerName;
            
            WinRegistryHelper.fWriteValue("HKCU", Registry.ReporterTopRegKey, "SMTPServer", ref oSMTPServerName);
        }
    }
}
