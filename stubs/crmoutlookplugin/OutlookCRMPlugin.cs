// Stand-in for the CRM's own Outlook plugin COM object (crmoutlookplugin.OutlookCRMPluginClass), the
// companion that holds the CRM session, the settings, a browser window, message boxes and the
// translations. Here: the settings are kept in memory, a log on asks the CRM endpoint for a session,
// the "browser" fetches the page, and a message box records the text and answers with the button
// the user (the host program or a test) chose, else the default button. Only the called members.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;

namespace crmoutlookplugin
{
    public interface IOutlookCRMPlugin
    {
        bool OK();
        string GetProperty(string aName);
        void SetProperty(string aName, string aValue);
        void ShowProgress(string aCurrentStage, int aStageProgress, bool aShowWindow);
        string GetSID();
        string GetNewSIDForSync();
        void NavigateNew(string aURL);
        void FlagCrmEmails(double aStartDateTime);
        string AddConflictDetails(string aConflictID, string aFieldName, string aOutlookValue, string aSageValue);
        string CreateConflictHeader(int aItemType, int aConflictType, double aSageModificationDate, double aOTLModificationDate,
            string aModifiedBy, string aSageID, string aOTLID, string aDescription, int aConflictResolvingMode);
        void SyncInfoReset();
        int ShowMessage(string aMsg, int aDlgType, int aButtons, int aDefaultButton);
        string Translate(string aCaptCode);
    }

    public class OutlookCRMPluginClass : IOutlookCRMPlugin
    {
        /// <summary>The plugin's settings (ServerName as host[:port], InstallationName, UserName, Password, sync options).</summary>
        public static readonly Dictionary<string, string> Properties = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Texts for Translate; a code with no text comes back as itself.</summary>
        public static readonly Dictionary<string, string> Translations = new Dictionary<string, string>();
        /// <summary>Every message box shown, and every page opened in the browser window, in order.</summary>
        public static readonly List<string> Messages = new List<string>();
        public static readonly List<string> Pages = new List<string>();
        /// <summary>The button the user will press in the next message box (VCL modal result); 0 = the default button.</summary>
        public static int NextAnswer;
        public static string LastProgress = "";
        private static string fSID;

        public bool OK() { return true; }

        public string GetProperty(string aName)
        {
            string lValue;
            return Properties.TryGetValue(aName, out lValue) ? lValue : null;
        }

        public void SetProperty(string aName, string aValue) { Properties[aName] = aValue; }

        public void ShowProgress(string aCurrentStage, int aStageProgress, bool aShowWindow) { LastProgress = aCurrentStage + " " + aStageProgress; }

        /// <summary>The session of the logged-on user; logs on to the CRM first when there is none (null if the log on fails).</summary>
        public string GetSID()
        {
            if (fSID == null) fSID = LogOn();
            return fSID;
        }

        /// <summary>A session of its own for a synchronisation (the add-in logs it out at the end).</summary>
        public string GetNewSIDForSync()
        {
            return LogOn();
        }

        private string BaseAddress()
        {
            return "http://" + GetProperty("ServerName") + "/" + GetProperty("InstallationName") + "/valberen.dll/";
        }

        /// <summary>A web client that logs on as the plugin's user when the server asks for it.</summary>
        private WebClient NewClient()
        {
            return new WebClient { Credentials = new NetworkCredential(GetProperty("UserName") ?? "", GetProperty("Password") ?? "") };
        }

        private string LogOn()
        {
            try
            {
                using (WebClient lClient = NewClient())
                {
                    string lSID = lClient.DownloadString(BaseAddress() + "logon?user=" + Uri.EscapeDataString(GetProperty("UserName") ?? "")
                        + "&pwd=" + Uri.EscapeDataString(GetProperty("Password") ?? "")).Trim();
                    return lSID == "" ? null : lSID;
                }
            }
            catch (WebException)
            {
                return null;
            }
        }

        /// <summary>Opens the address in the browser window: the page is fetched and kept.</summary>
        public void NavigateNew(string aURL)
        {
            using (WebClient lClient = NewClient())
            {
                string lPage;
                try { lPage = lClient.DownloadString(aURL); }
                catch (WebException lException) { lPage = lException.Message; }
                lock (Pages) Pages.Add(aURL + "\n" + lPage);
            }
        }

        public void FlagCrmEmails(double aStartDateTime) { }

        public string AddConflictDetails(string aConflictID, string aFieldName, string aOutlookValue, string aSageValue)
        {
            Messages.Add("conflict " + aConflictID + ": " + aFieldName + " '" + aOutlookValue + "' / '" + aSageValue + "'");
            return aConflictID;
        }

        public string CreateConflictHeader(int aItemType, int aConflictType, double aSageModificationDate, double aOTLModificationDate,
            string aModifiedBy, string aSageID, string aOTLID, string aDescription, int aConflictResolvingMode)
        {
            return aSageID + "/" + aOTLID;
        }

        public void SyncInfoReset() { }

        public int ShowMessage(string aMsg, int aDlgType, int aButtons, int aDefaultButton)
        {
            lock (Messages) Messages.Add(aMsg);
            int lAnswer = NextAnswer == 0 ? aDefaultButton : NextAnswer;
            NextAnswer = 0;
            return lAnswer;
        }

        public string Translate(string aCaptCode)
        {
            string lText;
            return Translations.TryGetValue(aCaptCode, out lText) ? lText : aCaptCode;
        }
    }
}
