using System.Globalization;
using Microsoft.Office.Interop.Outlook;
using Sage.Utilities;
using Sage.Utilities.Localization;

namespace Sage.CrmOtlPlugin
{
    public partial class CrmOutlookPlugin
    {
        /// <summary>
        /// Starts the plugin in Outlook: the log, the MAPI folders, the CRM plugin and its translations,
        /// the sync engine, and the toolbar of the open explorer and of every explorer opened later.
        /// </summary>
        private CrmOutlookPlugin(SageOtlVersion aOutlookVersion, Application aOtlApp)
        {
            fLogger = new SageLogger(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, CrmGlobalSettings.ErrorLogFileName),
                CrmGlobalSettings.DebugLevel, CrmGlobalSettings.MaxLogSize, CrmGlobalSettings.MaxLogHistory);
            TorviVex.Logger = fLogger;
            fLogger.LogF("MJ830", "Starting CRM Outlook plugin " + CrmGlobalSettings.OutlookPluginVersion);
            fOutlookVersion = aOutlookVersion;
            fOtlApp = aOtlApp;
            fMapiNamespace = aOtlApp.GetNamespace("MAPI");
            FCalendarFolder = fMapiNamespace.GetDefaultFolder(OlDefaultFolders.olFolderCalendar);
            FTasksFolder = fMapiNamespace.GetDefaultFolder(OlDefaultFolders.olFolderTasks);
            FContactsFolder = fMapiNamespace.GetDefaultFolder(OlDefaultFolders.olFolderContacts);

            fDelphiPlugin = new CrmDelphiPlugin();
            BelneNia.Initialise(fLogger, CultureInfo.CurrentUICulture.Name, fDelphiPlugin, aOtlApp);

            InitialiseSyncEngine();

            fExplorers = new CrmExplorersList();
            fExplorers.PhysicalExplorers = aOtlApp.Explorers;
            fExplorers.PhysicalExplorers.NewExplorer += new ExplorersEvents_NewExplorerEventHandler(OnNewExplorer);
            // Explorer set-up needs Instance(), which answers once this constructor has returned, so
            // the open explorer is set up the way a new one is.
            if (aOtlApp.ActiveExplorer() != null)
                OnNewExplorer(aOtlApp.ActiveExplorer());
        }
    }
}
