using Microsoft.Win32;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
    {
    /// <summary>
    /// Where the CRM server is and how to log on to it, kept under HKCU in the given key.
    /// Authenticate is turned on (and saved) when the server refuses an anonymous request.
    /// </summary>
    public class CrmServerSettings
        {
        private string fRegistryKeyName;
        public bool HTTPS = false;
        public string ServerName = "localhost";
        public int Port = 0;
        public string InstallName = "crm";
        public string UserName = "";
        public string Password = "";
        public bool Authenticate = false;
        public int InternetReadFileDelay = 0;

        public CrmServerSettings(string aRegistryKeyName)
            {
            fRegistryKeyName = aRegistryKeyName;
            }

        public void SaveRegistrySettings()
            {
            SageSafeRegistry lReg = new SageSafeRegistry(Registry.CurrentUser, fRegistryKeyName, true);
            lReg.SetBoolValue("HTTPS", HTTPS);
            lReg.SetStringValue("ServerName", ServerName);
            lReg.SetIntValue("Port", Port);
            lReg.SetStringValue("InstallName", InstallName);
            lReg.SetStringValue("UserName", UserName);
            lReg.SetStringValue("Password", Password);
            lReg.SetBoolValue("Authenticate", Authenticate);
            lReg.SetIntValue("InternetReadFileDelay", InternetReadFileDelay);
            }

        public void LoadRegistrySettings()
            {
            SageSafeRegistry lReg = new SageSafeRegistry(Registry.CurrentUser, fRegistryKeyName, false);
            HTTPS = lReg.GetBoolValue("HTTPS", HTTPS);
            ServerName = lReg.GetStringValue("ServerName", ServerName);
            Port = lReg.GetIntValue("Port", Port);
            InstallName = lReg.GetStringValue("InstallName", InstallName);
            UserName = lReg.GetStringValue("UserName", UserName);
            Password = lReg.GetStringValue("Password", Password);
            Authenticate = lReg.GetBoolValue("Authenticate", Authenticate);
            InternetReadFileDelay = lReg.GetIntValue("InternetReadFileDelay", InternetReadFileDelay);
            }
        }
    }
