/*
 * Keeps one plugin object, created by Initialize and returned by Instance, and exposes the Outlook
 * application, namespace, folders, explorer list and DelphiPlugin through static properties for
 * the rest of the add-in. InitialiseSyncEngine gives the shared logger to the sync classes and
 * loads the settings and both item mappers from the user app-data folder. It then hooks the
 * Outlook events and starts the auto-sync timer. Login calls read the synchronization settings
 * from DelphiPlugin properties, and the button handlers file selected mails, start a sync or reset
 * sync info. The URL helpers build server addresses for browsing and uploads, and message boxes
 * are shown through DelphiPlugin.
 */
using System;
using System.Windows.Forms;
using Sage.StandaloneUtilities;
using Sage.Translations;
using TorviZo;
using OutlookCrmGlobalSettings = OutlookAddIn.CrmGlobalSettings;
using SageConflictResolvingModes = TorviZo.SageConflictResolvingModes;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookAddIn
{
    partial class CrmOutlookPlugin
    {
        public static Outlook.MAPIFolder CalendarFolder
        {get{return FCalendarFolder;}}

        public static Outlook.MAPIFolder TasksFolder
        { get { return FTasksFolder; } }

        public static Outlook.Application OtlApp
        {get{return fOtlApp;}}

        public static Outlook.NameSpace MapiNamespace
        { get { return fMapiNamespace; } }

        public static crmoutlookplugin.IOutlookCRMPlugin DelphiPlugin
        { get { return fDelphiPlugin; } }

        public static CrmExplorersList Explorers
        {get{return fExplorers;}}

        public static OutlookVersion OutlookVersion
        {get{return fOutlookVersion;}}

        /// <summary>
        /// Goes through Instance(), so reading Logger before Initialize throws the MJ836 exception
        /// rather than returning null; the other static properties just return their fields.
        /// </summary>
        public static SageLogger Logger
        {get{return Instance().fLogger;}}

        /// <summary>
        /// Created only at the end of InitialiseSyncEngine; SyncButtonClick calls DoSync on it.
        /// </summary>
        private CrmAutoSyncTimer fAutoSyncTimer;

        private static Outlook.MAPIFolder FCalendarFolder = null;
        private static Outlook.MAPIFolder FTasksFolder = null;
        /// <summary>
        /// Set once by Initialize, which refuses a second call.
        /// </summary>
        private static CrmOutlookPlugin fCrmOutlookAddin = null;
        private static Outlook.Application fOtlApp = null;
        private static Outlook.NameSpace fMapiNamespace;
        private static crmoutlookplugin.IOutlookCRMPlugin fDelphiPlugin = null;
      
        private static CrmExplorersList fExplorers = null;
        private SageLogger fLogger;
        private static OutlookVersion fOutlookVersion;

        /// <summary>
        /// Looks up an existing wrapper for this Outlook explorer before creating one. A retry from
        /// OnNewExplorer after a failed Initialize therefore reuses the wrapper already added to
        /// Explorers instead of adding a duplicate. Initialize runs on the found or new wrapper
        /// alike.
        /// </summary>
        private void InitializeNewExplorer(Outlook.Explorer aExplorer)
        {
            Logger.Log("MJ834", "Initializing new explorer");
         
            CrmExplorer lExplorer = null;
            lExplorer = Explorers.GetCrmExplorer(aExplorer);
            if (lExplorer == null)
            {
                lExplorer = new CrmExplorer(aExplorer);
                Explorers.Add(lExplorer);
            }
         
            lExplorer.Initialize();

        }

        private void OnNewExplorer(Outlook.Explorer aExplorer)
        {
            try
            {
                // Runs on a separate thread so the Outlook event handler returns at once; each
                // pass waits one second before trying to initialize the explorer.
                System.Threading.Thread lIniThread = new System.Threading.Thread(delegate()
                {
                    // i takes 1, 2 and 3, giving three attempts in total; the return ends the
                    // thread on the first success, and if all three throw, each failure is logged
                    // under MJ822 and nothing further is tried.
                    for (int i = 1; i < 4; i++)
                    {//try to create it 3 times
                        try
                        {
                            System.Threading.Thread.Sleep(1000);
                            this.InitializeNewExplorer(aExplorer);
                            return;
                        }
                        catch (Exception e)
                        {
                            fLogger.HandleException("MJ822", e);
                        }
                    }
                });

                lIniThread.Start();

            }
            catch (Exception e)
            {
                // Only catches failures in creating or starting the thread; errors inside the
                // thread are handled by the inner catch.
                fLogger.HandleException("MJ821", e);
            }
        
        }

        /// <summary>
        /// Order matters: the loggers are assigned before any Load so loading can log. Both mappers
        /// are loaded before SOSF_OutlookEvents is created, and it receives whatever
        /// FCalendarFolder and FTasksFolder hold at that point.
        /// </summary>
        private void InitialiseSyncEngine()
        {
            //initialise the sync engine
            //set logger
            ValroTo.Logger = fLogger;

            SageSynchronizationSettings.Logger = fLogger;//the logger is static. It may be used internally by any Sage thread (even created by Outlook Events)

            SageSynchronizationSettings.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf.set"));
            fLogger.Log("MJ1046", "Synchronization settings loaded");

            //declined meeting mapper
            OutlookDeclinedItemMapper lDeclinedMapper = OutlookDeclinedItemMapper.Instance();
            // Double-checked lock on the mapper singleton. The outer test skips locking once
            // loaded, and the inner test stops a thread that waited on the lock from loading a
            // second time. Initialised is set only after Load returns, so if Load throws the flag
            // stays false and a later call retries the load.
            if (!lDeclinedMapper.Initialised)
            {
                lock (lDeclinedMapper)
                {
                    if (!lDeclinedMapper.Initialised)
                    {
                        lDeclinedMapper.Logger = fLogger;
                        lDeclinedMapper.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf_dm.map")); //set logger to mapper and do load
                        lDeclinedMapper.Initialised = true;
                    }
                }
            }
            fLogger.Log("MJ789", "Declined items mapper initialized");
            
            //item id mapper
            OutlookIntegratorIDMapper lMapper = OutlookIntegratorIDMapper.Instance();
            // Same double-checked pattern for the item id mapper, which reads sosf.map.
            if (!lMapper.Initialised)
            {
                lock (lMapper)
                {
                    if (!lMapper.Initialised)
                    {
                        lMapper.Logger = fLogger;
                        lMapper.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf.map")); //set logger to mapper and do load
                        lMapper.Initialised = true;
                    }
                }
            }
            fLogger.Log("MJ784", "Synchronized items mapper initialized");


            //connect to the Outlook events
            SageSingletoneList.Instance().Add( new SOSF_OutlookEvents(OtlApp, fLogger,
                                    FCalendarFolder, FTasksFolder));
            fLogger.LogF("MJ814", "Outlook events connected");

            //set auto sync
            fAutoSyncTimer = new CrmAutoSyncTimer();
            fLogger.LogF("MJ1005", "Autosync set");
        }   

        /// <summary>
        /// Creates the plugin object on the first call; any later call throws MJ835, so the static
        /// state is set up only once.
        /// </summary>
        public static void Initialize( OutlookVersion aOutlookVersion, Outlook.Application aOtlApp)
        {
            if (fCrmOutlookAddin == null)
            {
                fCrmOutlookAddin = new CrmOutlookPlugin(aOutlookVersion, aOtlApp);
            }
            else
            {
                throw new SageAdvException("CrmOutlookAddin is already initialised",
                        "MJ835",
                        Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMajorError,
                        false);
            }
        }
        
        /// <summary>
        /// Throws MJ836 until Initialize has run, which also makes the Logger property throw before
        /// then.
        /// </summary>
        public static CrmOutlookPlugin Instance()
        {
            if (fCrmOutlookAddin != null)
            {
                return fCrmOutlookAddin;
            }
            else
            {
                throw new SageAdvException("Call Initialize(...) first",
                        "MJ836",
                        Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMajorError,
                        false);
            }
        }

        /// <summary>
        /// Maps single-letter property values, upper-cased first, onto enums, so a lower-case "o"
        /// is treated as "O".
        /// </summary>
        private void ReadCrmSynchronizationSettings()
        {
            // N, O and Y select cmOutlookWins, cmOrganizerWins and cmSageServerWins; any other
            // value leaves the previously stored mode unchanged.
            String s = fDelphiPlugin.GetProperty("ConflictResolvingMode").ToUpper();
            if (s == "N")
                CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode = 
                  SageConflictResolvingModes.cmOutlookWins;
            else
                if(s == "O")
                    CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode = 
                      SageConflictResolvingModes.cmOrganizerWins;
                else
                    if(s == "Y")
            CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode =
                      SageConflictResolvingModes.cmSageServerWins;


            // The address is trimmed and lower-cased, so " User@Mail " is stored as "user@mail".
            CrmGlobalSettings.SynchronizationSettings.CrmUserEmailAddress = fDelphiPlugin.GetProperty("CurrentUserEMail").Trim().ToLower();
            //synchronized direction
            s = fDelphiPlugin.GetProperty("SyncDirection").ToUpper();
            // Y, O and N give sdFromSageToOTL, sdFromOTLToCRM and sdBoth; unlike the conflict
            // mode, any other value resets the direction to sdNone.
            if (s == "Y")
                CrmGlobalSettings.SynchronizationSettings.SyncDirection = 
                  TorviZo.SageSyncDirections.sdFromSageToOTL;
            else
                if(s == "O")
                  CrmGlobalSettings.SynchronizationSettings.SyncDirection = 
                    TorviZo.SageSyncDirections.sdFromOTLToCRM;
                else
                    if(s == "N")
                      CrmGlobalSettings.SynchronizationSettings.SyncDirection =  
                        TorviZo.SageSyncDirections.sdBoth;

                    else
                        CrmGlobalSettings.SynchronizationSettings.SyncDirection =  SageSyncDirections.sdNone;

            // SyncObjectTypes is parsed as an integer, falling back to 0, and cast directly to
            // SageSyncObjectTypes; SyncDeletions goes through StringToBool.
            CrmGlobalSettings.SynchronizationSettings.SyncObjectTypes = (SageSyncObjectTypes) SageUtilities.StringToInt( fDelphiPlugin.GetProperty("SyncObjectTypes"),  0 );
            CrmGlobalSettings.SynchronizationSettings.SyncDeletions = SageUtilities.StringToBool( fDelphiPlugin.GetProperty("SyncDeletions") );


        }


        #region CRM methods calls
        
        /// <summary>
        /// A null SID from DelphiPlugin becomes an empty string and skips reading settings. Any
        /// non-null result, even an empty one, runs ReadCrmSynchronizationSettings, so each login
        /// refreshes CrmGlobalSettings.SynchronizationSettings.
        /// </summary>
        public String GetSessionID()
        {
            String lResult = DelphiPlugin.GetSID();

            if (lResult == null)
                lResult = "";
            else
            {//logged in - reading the synchronimzation settings
                ReadCrmSynchronizationSettings();
            }
            return lResult;

        }

        /// <summary>
        /// Same as GetSessionID, but asks DelphiPlugin for a new SID.
        /// </summary>
        public String GetNewSession()
        {
            String lResult = DelphiPlugin.GetNewSID();

            if (lResult == null)
                lResult = "";
            else
            {//logged in - reading the synchronimzation settings
                ReadCrmSynchronizationSettings();
            }

            return lResult;

        }



        public void NavigateNew(String aURL)
        {
            DelphiPlugin.NavigateNew(aURL);

        }

        /// <summary>
        /// Collects only MailItem entries from the active explorer's selection, logging and
        /// skipping other items under MJ839. Nothing is sent when no mail is selected, and any
        /// exception, including one from filing, is logged under MJ819 rather than passed back to
        /// Office.
        /// </summary>
        public void FileEmailButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            try
            {
                fLogger.Log("MJ837", "Initializing");
                CrmFileEmailsList lEmailsList = new CrmFileEmailsList();
                Outlook.Selection lSelection = OtlApp.ActiveExplorer().Selection;
                fLogger.Log("MJ838", "Getting list of selected emails");
            
                foreach(Object lSelectedEmail in lSelection)
                {
                    if(lSelectedEmail is Outlook.MailItem)
                    {
                        lEmailsList.Add( new CrmFileEmail(lSelectedEmail as Outlook.MailItem) );
                    }
                    else
                    {
                        fLogger.Log("MJ839", String.Format("Selected object {0} is not a mail item", lSelectedEmail));
                    }
                }

                fLogger.Log("MJ840", String.Format("Email(s) to file: {0}", lEmailsList.Count));
                if (lEmailsList.Count > 0)
                {
                    lEmailsList.FileEmailsToServer();
                }
            }
            catch (Exception e)
            {
                fLogger.HandleException("MJ819", e);
            }

        }

        /// <summary>
        /// Any exception from the sync is logged under MJ1052 instead of reaching Office.
        /// </summary>
        public void SyncButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            try
            {
                fAutoSyncTimer.DoSync(false);
            }
            catch (Exception e)
            {
                fLogger.HandleException("MJ1052", e);
            }
        }

        public void SyncInfoResetButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            try
            {
                // The confirmation defaults to No; only an explicit Yes continues.
                if (MessageDlg(BelneNia.GetTrans("PluginResetWarning"), CrmMsgDlgType.mtConfirmation, CrmMsgDlgButtons.mbYesNo, CrmModalResult.mrNo) == CrmModalResult.mrYes)
                {
                    // Stops with a notice if a sync is already running, before AllowSync is
                    // touched.
                    if (ValroTo.SyncInProgress)
                    {
                        MessageDlg(BelneNia.GetTrans("syncinprogresstryagain"),
                            CrmMsgDlgType.mtInformation); 
                        return;//exit
                    }
                    // AllowSync is cleared before the second SyncInProgress test, so a sync that
                    // started between the first test and this line is still caught by that test.
                    ValroTo.AllowSync = false;
                    
                    try
                    {
                        //need to check once more
                        if (ValroTo.SyncInProgress)
                        {
                            MessageDlg(BelneNia.GetTrans("syncinprogresstryagain"),
                                CrmMsgDlgType.mtInformation);
                            return;//exit
                        }

                        fLogger.LogF("MJ1048", "Sync info reset menu item clicked - sync info reset confirmed");
                        ValroTo.SyncInfoReset();

                    }
                    finally
                    {//finally - allow sync
                        // Runs on the early return as well, so AllowSync is restored whenever it
                        // was cleared.
                        ValroTo.AllowSync = true;
                    }
                }
            }
            catch (Exception e)
            {
                fLogger.HandleException("MJ1039", e);
            }
     
         }
        #endregion

        /// <summary>
        /// Builds "&lt;base&gt;/valberen.dll/&lt;servlet&gt;?", followed by "SID=&lt;id&gt;" when a
        /// session ID is given. An unknown servlet type maps to "/do?". A null aSessionID throws
        /// here.
        /// </summary>
        public System.Text.StringBuilder ComposeStandardCrmUrl(CrmServletType aServlet, String aSessionID)
        {
            System.Text.StringBuilder l_StringBuilder =
                SageUtilities.CompileFullWebAddress(
                CrmGlobalSettings.ServerSettings.HTTPS,
                CrmGlobalSettings.ServerSettings.ServerName,
                CrmGlobalSettings.ServerSettings.Port,
                CrmGlobalSettings.ServerSettings.InstallName);

            l_StringBuilder.Append("/valberen.dll");
            switch (aServlet)
            {
                case CrmServletType.stGo:
                    l_StringBuilder.Append("/go?");
                    break;
                case CrmServletType.stOtl:
                    l_StringBuilder.Append("/Outlook?");
                    break;
                case CrmServletType.stLogout:
                    l_StringBuilder.Append("/logout?");
                    break;
                case CrmServletType.stContactDump:
                    l_StringBuilder.Append("/contactdump?");
                    break;
                default:
                    l_StringBuilder.Append("/do?");
                    break;
            }

            //append SID if it was passed
            if(!aSessionID.Equals(""))
            {
                l_StringBuilder.Append("SID=" + aSessionID);
            }

            return l_StringBuilder;
        }

        /// <summary>
        /// Appends aQueryContent to the standard URL, adding "&amp;" only when the URL no longer
        /// ends in "?", which happens when a SID was appended. Example: stGo, SID "abc" and query
        /// "x=1" give ".../go?SID=abc&amp;x=1"; with an empty SID the result is ".../go?x=1". An
        /// empty query leaves the URL as built. BrowseUrl's string result is returned.
        /// </summary>
        public String BrowseCrm(CrmServletType aServlet, String aQueryContent, String aData, String aSessionID)
        {
            System.Text.StringBuilder l_StringBuilder = ComposeStandardCrmUrl(aServlet, aSessionID);
            if (!aQueryContent.Equals(""))
            {
                if (!l_StringBuilder.ToString().EndsWith("?"))
                {
                    l_StringBuilder.Append("&");
                }
                l_StringBuilder.Append(aQueryContent);
            }

            
            return SageUtilities.BrowseUrl(l_StringBuilder.ToString(), aData, CrmGlobalSettings.InternetReadFileDelay);
        }

        /// <summary>
        /// Builds the URL exactly as BrowseCrm does, then sends aFileName to it with
        /// SendFileToServer.
        /// </summary>
        public String UploadFileToCrm(CrmServletType aServlet, String aQueryContent, String aFileName, String aSessionID)
        {
            System.Text.StringBuilder l_StringBuilder = ComposeStandardCrmUrl(aServlet, aSessionID);
            if (!aQueryContent.Equals(""))
            {
                if (!l_StringBuilder.ToString().EndsWith("?"))
                {
                    l_StringBuilder.Append("&");
                }
                l_StringBuilder.Append(aQueryContent);
            }

            return SageUtilities.SendFileToServer(l_StringBuilder.ToString(), aFileName);
        }


        /// <summary>
        /// Casts the enum arguments to int for DelphiPlugin.ShowMessage and casts its int result
        /// back to CrmModalResult.
        /// </summary>
        public static CrmModalResult MessageDlg(String aMsg, CrmMsgDlgType aDlgType, CrmMsgDlgButtons aButtons, CrmModalResult aDefaultButton)
        {
            return (CrmModalResult)fDelphiPlugin.ShowMessage(aMsg, (int)aDlgType, (int)aButtons, (int)aDefaultButton);
        }

        /// <summary>
        /// Passes fixed button and default-button codes and discards the dialog result.
        /// </summary>
        public static void MessageDlg(String aMsg, CrmMsgDlgType aDlgType)
        {
            fDelphiPlugin.ShowMessage(aMsg, (int)aDlgType, 3, 1);
        }

        /// <summary>
        /// Clears the shared singleton list, which includes the SOSF_OutlookEvents object added in
        /// InitialiseSyncEngine.
        /// </summary>
        ~CrmOutlookPlugin()
        {
            SageSingletoneList.Instance().Clear();
        }

    }


}
