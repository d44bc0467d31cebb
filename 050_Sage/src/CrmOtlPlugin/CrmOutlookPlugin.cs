/*
 * Connects Outlook to the CRM server through one shared instance: Initialize creates it, Instance
 * returns it, and static properties give the rest of the add-in the Outlook application, the MAPI
 * namespace, three folders, a Delphi-side plugin object and the explorers list. Toolbar handlers
 * read the active explorer's selection, get a session ID from the Delphi plugin (which also
 * refreshes the sync settings) and then either post data with BrowseCrm or open a server page with
 * NavigateNew. Every server call is built by ComposeStandardCrmUrl and sent by the private
 * BrowseCrm, which retries once with authentication after a 401 and saves that choice.
 * InitialiseSyncEngine loads the sync framework's settings and map files from the user's app data
 * folder, hooks Outlook events and creates the auto-sync timer that the sync, add-contact and
 * SyncContact paths later drive.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.IO;
using System.Diagnostics;
using Microsoft.Office.Interop.Outlook;
using Office = Microsoft.Office.Core;
using Sage.Utilities;
using Sage.Utilities.Localization;
using Sage.ExceptionHandling;
using Sage.OtlSyncFramework;
using PriteVia;
using Exception = System.Exception;

namespace Sage.CrmOtlPlugin
{
    public partial class CrmOutlookPlugin
    {
        /// <summary>
        /// These folders are static and start as null; InitialiseSyncEngine passes all three to
        /// SOSF_OutlookEvents, and SyncContact uses ContactsFolder.StoreID, so they need to be
        /// assigned before either runs.
        /// </summary>
        private static MAPIFolder FCalendarFolder = null;
        private static MAPIFolder FTasksFolder = null;
        private static MAPIFolder FContactsFolder = null;

        
        /// <summary>
        /// Holds the single instance. Initialize sets it and Instance throws while it is null;
        /// Logger goes through Instance, so any logging before Initialize also throws.
        /// </summary>
        private static CrmOutlookPlugin fCrmOutlookAddin = null;
        private static Application fOtlApp = null;
        private static CrmDelphiPlugin fDelphiPlugin = null;
        private static CrmExplorersList fExplorers = null;
        /// <summary>
        /// Created at the end of InitialiseSyncEngine. SyncButtonClick, AddContactButtonClick and
        /// SyncContact all call into it, so that method has to have run before them.
        /// </summary>
        private CrmAutoSyncTimer fAutoSyncTimer;
        /// <summary>
        /// Lazily filled cache mapping field names to maximum lengths. GetCRMFieldsLenghts asks the
        /// server again while this is null or empty.
        /// </summary>
        private Dictionary<string, int> fCRMFieldsLenghts;
        

        #region Properties
        public static MAPIFolder CalendarFolder
        {
            get { return FCalendarFolder; }
        }

        public static MAPIFolder TasksFolder
        {
            get { return FTasksFolder; }
        }

        public static MAPIFolder ContactsFolder
        {
            get { return FContactsFolder; }
        }

        public static Application OtlApp
        {
            get { return fOtlApp; }
        }
        
        /// <summary>
        /// Used by SyncContact to fetch a contact by entry ID.
        /// </summary>
        private static NameSpace fMapiNamespace;
        public static NameSpace MapiNamespace
        {
            get { return fMapiNamespace; }
        }

        public static CrmDelphiPlugin DelphiPlugin
        {
            get { return fDelphiPlugin; }
        }

        public static CrmExplorersList Explorers
        {
            get { return fExplorers; }
        }
        #endregion 

        /// <summary>
        /// Reuses the wrapper already in Explorers for this Outlook explorer, or creates one and
        /// adds it. Initialize runs in both cases, so a second call for the same explorer
        /// initializes the existing wrapper again instead of adding a duplicate.
        /// </summary>
        private void InitializeNewExplorer(Explorer aExplorer)
        {
            Logger.Log("MJ834", "Initializing new explorer");
            CrmExplorer FExplorer = null;
            FExplorer = Explorers.GetCrmExplorer(aExplorer);
            if (FExplorer == null)
            {
                FExplorer = new CrmExplorer(aExplorer);
                Explorers.Add(FExplorer);
            }
            FExplorer.Initialize();

        }

        /// <summary>
        /// Returns at once and does the work on a new thread. The thread waits one second before
        /// each attempt and makes at most three attempts (i = 1, 2, 3), stopping at the first one
        /// that doesn't throw. Each failed attempt is logged under MJ822, so in the worst case
        /// about three seconds pass and three errors are logged. Only failures to create or start
        /// the thread reach the outer catch.
        /// </summary>
        private void OnNewExplorer(Explorer aExplorer)
        {
            try
            {
                Thread myThread = new Thread(delegate()
                {
                    int i;
                    for (i = 1; i < 4; i++)
                    {
                        try
                        {
                            System.Threading.Thread.Sleep(1000);
                            InitializeNewExplorer(aExplorer);
                            return;
                        }
                        catch (Exception mE)
                        {
                            fLogger.HandleException("MJ822", mE);
                        }
                    }

                });
                myThread.Start();
            }
            catch (Exception mE)
            {
                fLogger.HandleException("MJ821", mE);
            }            
        }

        private SageLogger fLogger;
        /// <summary>
        /// Static access to the instance logger. It calls Instance(), so it throws until Initialize
        /// has run.
        /// </summary>
        public static SageLogger Logger
        {
            get { return CrmOutlookPlugin.Instance().fLogger; }
        }

        /// <summary>
        /// Order matters here: each framework object gets the logger before its Load call, the
        /// settings and maps are loaded before the Outlook events are connected, and the timer is
        /// created last. The files are read from CrmGlobalSettings.UserAppData.
        /// </summary>
        private void InitialiseSyncEngine()
        {
            //assign the logger
            SOSF_OutlookIntegrator.Logger = fLogger;
            //assign the logger to the static
            SOSF_SynchronizationSettings.Logger = fLogger;
            //load the synchronization settings
            SOSF_SynchronizationSettings.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf.set"));
            fLogger.Log("MJ1046", "Synchronization settings loaded");

            //initialise the declined mapper
            SOSF_OutlookDeclinedItemMapper mapper = SOSF_OutlookDeclinedItemMapper.Instance();
            // Check, lock, check again. Two threads that both see Initialised as false take the
            // lock one at a time, and the second finds the flag already set and skips the load, so
            // the map file is read only once.
            if (!mapper.Initialised)
                lock (mapper)
                {
                    if (!mapper.Initialised)
                    {
                        mapper.Logger = fLogger;
                        mapper.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf_dm.map"));
                        // The flag is set only after Load returns. If Load throws, it stays false
                        // and a later call tries the load again.
                        mapper.Initialised = true;
                    }
                }
            fLogger.Log("MJ789", "Declined items mapper initialized");

            //initialise the mapped items
            SOSF_MappedItemsList mappeditemslist = SOSF_MappedItemsList.Instance();
            // Same check, lock, recheck pattern as above, here for the list of synchronized item
            // mappings, which ViewContactButtonClick later searches.
            if (!mappeditemslist.Initialised)
                lock (mappeditemslist)
                {
                    if (!mappeditemslist.Initialised)
                    {
                        mappeditemslist.Logger = fLogger;
                        mappeditemslist.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf.map"));
                        mappeditemslist.Initialised = true;
                    }
                }
            fLogger.Log("MJ784", "Synchronized items mapper initialized");

            //load the conflict headers
            SOSF_ConflictHeadersList conflictheaders = SOSF_ConflictHeadersList.Instance();
            // Same pattern again, this time loading the conflict headers from sosf.cts with the
            // shared logger.
            if (!conflictheaders.Initialised)
                lock (conflictheaders)
                {
                    if (!conflictheaders.Initialised)
                    {
                        conflictheaders.Logger = fLogger;
                        conflictheaders.Load(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "sosf.cts"));
                    }
                }
            fLogger.Log("MJ1236", "Conflicts headers loaded");

            //add the outlook events
            SageSingletoneList.Instance().Add(
                new SOSF_OutlookEvents(
                    CrmOutlookPlugin.OtlApp,
                    fLogger,
                    CrmOutlookPlugin.FCalendarFolder,
                    CrmOutlookPlugin.FTasksFolder,
                    CrmOutlookPlugin.FContactsFolder));
            // The SOSF_OutlookEvents object is built with the static folders as they are at this
            // moment and is kept in SageSingletoneList, which the finalizer clears.
            fLogger.LogF("MJ814", "Outlook events connected");

            //initialise the timer
            fAutoSyncTimer = new CrmAutoSyncTimer();
            fLogger.LogF("MJ1005", "Autosync set");

        }
        
        /// <summary>
        /// used on startup of the application
        /// </summary>
        /// <param name="aOutlookVersion">The version of the outlook client</param>
        public static void Initialize(SageOtlVersion aOutlookVersion, Application aOtlApp)
        {
            // A second call throws MJ835 instead of replacing the instance. There is no locking,
            // so the null check assumes calls are not made concurrently.
            if (fCrmOutlookAddin == null)
            {
                fCrmOutlookAddin = new CrmOutlookPlugin(aOutlookVersion, aOtlApp);
            }
            else
                throw new SageAdvException("CrmOutlookAddin is already initialised", "MJ835", SageExceptionImportanceLevel.ilMajorError, false);

        }

        /// <summary>
        /// Throws MJ836 until Initialize has stored an instance.
        /// </summary>
        public static CrmOutlookPlugin Instance()
        {
            if (fCrmOutlookAddin != null)            
                return fCrmOutlookAddin;
            else
                throw new SageAdvException("Call Initialize(...) first", "MJ836", SageExceptionImportanceLevel.ilMajorError, false);
        }

        

        private static SageOtlVersion fOutlookVersion;
        public static SageOtlVersion OutlookVersion
        {
            get { return fOutlookVersion; }
        }

        // Get a sampling of the properties from the delphi file
        private void ReadCrmSynchronizationSettings()
        {
            // Pulls values from the Delphi plugin into the global synchronization settings. Each
            // code is upper-cased before comparison, so "n" and "N" are treated the same.
            CrmGlobalSettings.SynchronizationSettings.UseOutlookPlugin = SageUtilities.StringToBool(fDelphiPlugin.GetSafeProperty("UseOutlookPlugin"));

            // "N" maps to cmOutlookWins, "O" to cmOrganizerWins and "Y" to cmSageServerWins. Any
            // other value leaves the previous mode unchanged, unlike SyncDirection below, which
            // falls back to sdNone.
            string strConflictResolvingMode = fDelphiPlugin.GetSafeProperty("ConflictResolvingMode").ToUpper();
            if (strConflictResolvingMode == "N")
                CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode = SOSF_ConflictResolvingModes.cmOutlookWins;
            else if (strConflictResolvingMode == "O")
                CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode = SOSF_ConflictResolvingModes.cmOrganizerWins;
            else if (strConflictResolvingMode == "Y")
                CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode = SOSF_ConflictResolvingModes.cmSageServerWins;

            // The address is trimmed and lower-cased so that later comparisons do not depend on
            // case or surrounding spaces.
            CrmGlobalSettings.SynchronizationSettings.CrmUserEmailAddress = fDelphiPlugin.GetSafeProperty("CurrentUserEMail").Trim().ToLower();

            // "Y" maps to sdFromCrmToOTL, "O" to sdFromOTLToCRM and "N" to sdBoth. Anything else,
            // including an empty value, sets sdNone.
            string strSyncDirection = fDelphiPlugin.GetSafeProperty("SyncDirection").ToUpper();
            if (strSyncDirection == "Y")
                CrmGlobalSettings.SynchronizationSettings.SyncDirection = SOSF_SyncDirections.sdFromCrmToOTL;
            else if (strSyncDirection == "O")
                CrmGlobalSettings.SynchronizationSettings.SyncDirection = SOSF_SyncDirections.sdFromOTLToCRM;
            else if (strSyncDirection == "N")
                CrmGlobalSettings.SynchronizationSettings.SyncDirection = SOSF_SyncDirections.sdBoth;
            else
                CrmGlobalSettings.SynchronizationSettings.SyncDirection = SOSF_SyncDirections.sdNone;

            // The integer is cast straight to SOSF_SyncObjectTypes, so whatever number comes back
            // is kept even if it matches no named member.
            CrmGlobalSettings.SynchronizationSettings.SyncObjectTypes = (SOSF_SyncObjectTypes)SageUtilities.StringToInt(fDelphiPlugin.GetSafeProperty("SyncObjectTypes"), 0);
            CrmGlobalSettings.SynchronizationSettings.SyncDeletions = SageUtilities.StringToBool(fDelphiPlugin.GetSafeProperty("SyncDeletions"));
            CrmGlobalSettings.SynchronizationSettings.UseDeduplication = SageUtilities.StringToBool(fDelphiPlugin.GetSafeProperty("UseDeduplication"));

        }

        /// <summary>
        /// Retrieve the session ID
        /// </summary>
        public string GetSessionID()
        {
            // A null SID becomes "" and the settings are not reread. Callers treat "" as "no
            // session" and stop. A non-null SID rereads all synchronization settings on every
            // call, and AddContactButtonClick calls this several times.
            string mRes = DelphiPlugin.GetSID();
            if (mRes == null)
                mRes = "";
            else
                ReadCrmSynchronizationSettings();
            return mRes;
        }

        /// <summary>
        /// Retrieve the session ID and automatically set settings for synchronisation
        /// </summary>
        public string GetNewSessionForSynchronization()
        {
            // Same null-to-empty rule as GetSessionID, but asks the Delphi plugin for a new
            // session meant for synchronization.
            string mRes = DelphiPlugin.GetNewSIDForSynchronization();
            if (mRes == null)
                mRes = "";
            else
                ReadCrmSynchronizationSettings();
            return mRes;
        }

        /// <summary>
        /// Method for opening a URL in a New window 
        /// </summary>
        /// <param name="aURL">string containing the URL</param>
        public void NavigateNew(string aURL)
        {
            // The Delphi plugin opens the URL. Callers pass a full address built with
            // ComposeStandardCrmUrl.
            DelphiPlugin.NavigateNew(aURL);
        }

        /// <summary>
        /// Filing emails selected in the outlook explorer
        /// </summary>
        /// <param name="Ctrl">Menu item with the Click event</param>
        public void FileEmailButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            // Collects every MailItem in the active explorer's selection and logs and skips
            // anything else. The server is called only when at least one mail was found. Errors
            // are logged under MJ819 and not rethrown, so the click itself never fails.
            try
            {
                fLogger.Log("MJ837", "Initializing");
                CrmFileEmailsList mEmailsList = new CrmFileEmailsList();
                Microsoft.Office.Interop.Outlook.Selection mSelectedItemsCollection = ((Microsoft.Office.Interop.Outlook._Explorer)((Microsoft.Office.Interop.Outlook._Application)OtlApp).ActiveExplorer()).Selection;
                fLogger.Log("MJ838", "Getting list of selected emails");

                foreach (Object mSelectedItem in mSelectedItemsCollection)
                {
                    if (mSelectedItem is MailItem)
                    {
                        mEmailsList.Add(new CrmFileEmail(mSelectedItem as MailItem));                        
                    }
                    else
                    {
                        fLogger.Log("MJ839", string.Format("Selected object {0} is not a mail item", mSelectedItem));
                    }
                }
                fLogger.Log("MJ840", string.Format("Email(s) to file: {0}", mEmailsList.Count));

                if (mEmailsList.Count > 0)
                {
                    mEmailsList.FileEmailsToServer();
                }

            }
            catch (Exception mE)
            {
                fLogger.HandleException("MJ819", mE);
            }
        }

        /// <summary>
        /// Starts a sync through the auto-sync timer. Exceptions are logged under MJ1052 rather
        /// than passed back to Outlook.
        /// </summary>
        public void SyncButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            try
            {
                fAutoSyncTimer.DoSync(false);
            }
            catch (Exception mE)
            {
                fLogger.HandleException("MJ1052", mE);
            }
        }
        
        /// <summary>
        /// Method to retrieve the maximum field lengths from the CRM server
        /// </summary>
        /// <returns>dictionary of field names and their maximum lengths</returns> 
        /// <comment>string='field_name=max_length(field_name)'</comment>
        protected Dictionary<string, int> GetCRMFieldsLenghts()
        {
            // Sends every listed field name with "=0" and expects a comma-separated reply in the
            // same name=length form. For example, "pers_firstname=30,comp_name=60" gives
            // {pers_firstname: 30, comp_name: 60}. A null reply leaves the cache null and an empty
            // reply leaves it empty, so both cases ask again on the next call.
            try
            {
                if (fCRMFieldsLenghts == null || fCRMFieldsLenghts.Count <= 0)
                {
                    string mList = "pers_firstname=0,pers_middlename=0,pers_lastname=0,pers_department=0,pers_salutation=0,pers_title=0,emai_emailaddress=0,phon_countrycodefax=0,phon_areacodefax=0,phon_numberfax=0,phon_countrycodebusiness=0,phon_areacodebusiness=0,phon_numberbusiness=0,phon_countrycodehome=0,phon_areacodehome=0,phon_numberhome=0,phon_countrycodemobile=0,phon_areacodemobile=0,phon_numbermobile=0,addr_address1=0,addr_address2=0,addr_address3=0,addr_address4=0,addr_city=0,addr_postcode=0,addr_state=0,addr_country=0,comp_name=0," +
                        "pers_suffix=0,pers_website=0";
                    // The field list is sent as the request body. GetSessionID may return "", in
                    // which case no SID is added to the URL.
                    string mRes = BrowseCrm(CrmServletType.stDo, "Act=1901", mList, GetSessionID());
                    if (mRes != null)
                    {
                        fCRMFieldsLenghts = new Dictionary<string, int>();
                        string[] mLT = mRes.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                        foreach (string mS in mLT)
                        {
                            // Empty pieces are dropped, so "a==5" still splits into two parts and
                            // is accepted. Pieces without exactly two parts are skipped silently.
                            string[] mST = mS.Split(new char[] { '=' }, StringSplitOptions.RemoveEmptyEntries);
                            // A duplicate name or a non-numeric length throws here. The catch
                            // below logs it as a minor error, and the entries added before that
                            // point stay in the cache; because Count is then above zero, there is
                            // no later retry.
                            if (mST.Length == 2)
                                fCRMFieldsLenghts.Add(mST[0], Convert.ToInt32(mST[1]));
                        }
                    }
                }
            }
            catch (Exception mE)
            {
                fLogger.HandleException("MML120", mE, SageExceptionImportanceLevel.ilMinorError);
            }
            return fCRMFieldsLenghts;
        }

        public Dictionary<string, int> CRMFieldsLenghts
        {
            get { return GetCRMFieldsLenghts(); }
        }

        /// <summary>
        /// Returns 0 when the cache is null or has no entry for the name, since both throw inside
        /// the try and are logged as minor errors. AddField treats 0 as "no limit".
        /// </summary>
        protected int GetCrmFieldLength(string AFieldName)
        {
            int nMaxLength = 0;
            try
            {
                nMaxLength = CRMFieldsLenghts[AFieldName];
            }
            catch (Exception mE)
            {
                fLogger.HandleException("MML121", mE, SageExceptionImportanceLevel.ilMinorError);
            }
            return nMaxLength;

        }

        /// <summary>
        /// AFieldName is both the key written to the request and the key passed to
        /// BelneNia.GetTrans. APrysicalFieldName is used only to look up the length limit, which
        /// lets several request fields share one limit.
        /// </summary>
        protected void AddField(string AFieldName, string APrysicalFieldName, string AFieldValue, ref StringBuilder AFieldList, ref StringBuilder AErrorLog)
        {
            int nMaxLength = GetCrmFieldLength(APrysicalFieldName);
            // A null value, or a limit of 0, always passes. Only a value strictly longer than the
            // limit is rejected: with a limit of 30, a 30-character value is sent and a
            // 31-character value is not.
            if ((nMaxLength > 0) && (AFieldValue != null) && (AFieldValue.Length > nMaxLength))
            {
                // Rejected fields are joined with ", " and the value is left out of the field
                // list. One entry reads like "<name> (<MaxAbbr> 30 <CharsAbbr> )", with each part
                // taken from BelneNia.GetTrans.
                if (AErrorLog.Length > 0) AErrorLog.Append(", ");
                AErrorLog.Append(BelneNia.GetTrans(AFieldName));
                AErrorLog.Append(" (");
                AErrorLog.Append(BelneNia.GetTrans("MaxAbbr"));
                AErrorLog.Append(" ");
                AErrorLog.Append(Convert.ToString(nMaxLength));
                AErrorLog.Append(" ");
                AErrorLog.Append(BelneNia.GetTrans("CharsAbbr"));
                AErrorLog.Append(" )");
            }
            else
                AFieldList.AppendLine(AFieldName + "=" + SageUtilities.StringToUTF8Hex(AFieldValue));
        }


        /// <summary>
        /// Send the selected Contact(s) to CRM
        /// </summary>
        /// <param name="Ctrl">Menu item with the Click event</param>

        public void AddContactButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            // Acts only when exactly one item is selected and it is a ContactItem; otherwise it
            // does nothing. Outlook collections are 1-based, which is why the item is read as
            // Selection[1]. Any exception, including the MJ1229 thrown below, is logged under
            // MML119.
            try
            {
                Microsoft.Office.Interop.Outlook.Explorer oexpl = ((Microsoft.Office.Interop.Outlook._Application)fOtlApp).ActiveExplorer();
                if (oexpl != null)
                {
                    if (((Microsoft.Office.Interop.Outlook._Explorer)oexpl).Selection.Count == 1 &&
                        ((Microsoft.Office.Interop.Outlook._Explorer)oexpl).Selection[1] is Microsoft.Office.Interop.Outlook.ContactItem)
                    {

                        string mSID = GetSessionID();
                        // An empty SID means the Delphi plugin returned no session, so nothing is
                        // sent.
                        if (mSID.Equals(""))
                            return;

                        Microsoft.Office.Interop.Outlook.ContactItem oci = (Microsoft.Office.Interop.Outlook.ContactItem)((Microsoft.Office.Interop.Outlook._Explorer)oexpl).Selection[1];

                        SOSF_IntegratedContact mContact = new SOSF_IntegratedContact();
                        mContact.ReadFromContactItem(oci);

                        StringBuilder mCorrectedValues = new StringBuilder();
                        StringBuilder mErrorLog = new StringBuilder();
                        // Every field is checked against the server's length limits before
                        // anything is sent, so one over-long value stops the whole contact.
                        AddField("pers_lastname", "pers_lastname", mContact.LastName, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_firstname", "pers_firstname", mContact.FirstName, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_middlename", "pers_middlename", mContact.MiddleName, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_suffix", "pers_suffix", mContact.Suffix, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_department", "pers_department", mContact.Department, ref mCorrectedValues, ref mErrorLog);
                        // The primary address is sent under two request names, and both are
                        // checked against the emai_emailaddress limit.
                        AddField("emai_emailaddressbusiness", "emai_emailaddress", mContact.EmailAddressPrimary, ref mCorrectedValues, ref mErrorLog);
                        AddField("persEmai_EmailAddressBusiness", "emai_emailaddress", mContact.EmailAddressPrimary, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_salutation", "pers_salutation", mContact.Title, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_title", "pers_title", mContact.JobTitle, ref mCorrectedValues, ref mErrorLog);
                        AddField("pers_website", "pers_website", mContact.WebPage, ref mCorrectedValues, ref mErrorLog);
                        AddField("comp_name", "comp_name", mContact.CompanyName, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_address1", "addr_address1", mContact.BusinessAddress.Street1, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_address2", "addr_address2", mContact.BusinessAddress.Street2, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_address3", "addr_address3", mContact.BusinessAddress.Street3, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_address4", "addr_address4", mContact.BusinessAddress.Street4, ref mCorrectedValues, ref mErrorLog);                        
                        AddField("addr_city", "addr_city", mContact.BusinessAddress.City, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_state", "addr_state", mContact.BusinessAddress.Province, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_postcode", "addr_postcode", mContact.BusinessAddress.PostCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("addr_country", "addr_country", mContact.BusinessAddress.Country, ref mCorrectedValues, ref mErrorLog);
                        // AdLi_TypeBusiness is not in the list sent to GetCRMFieldsLenghts, so its
                        // limit lookup returns 0 and the value is never length-checked.
                        AddField("AdLi_TypeBusiness", "AdLi_TypeBusiness", "1", ref mCorrectedValues, ref mErrorLog);

                        AddField("phon_countrycodebusiness", "phon_countrycodebusiness", mContact.BusinessTelephoneNumber.CountryCode, ref mCorrectedValues, ref mErrorLog );
                        AddField("phon_areacodebusiness", "phon_areacodebusiness", mContact.BusinessTelephoneNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_numberbusiness", "phon_numberbusiness", mContact.BusinessTelephoneNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_countrycodehome", "phon_countrycodehome", mContact.HomeTelephoneNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_areacodehome", "phon_areacodehome", mContact.HomeTelephoneNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_numberhome", "phon_numberhome", mContact.HomeTelephoneNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_countrycodefax", "phon_countrycodefax", mContact.BusinessFaxNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_areacodefax", "phon_areacodefax", mContact.BusinessFaxNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_numberfax", "phon_numberfax", mContact.BusinessFaxNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_countrycodemobile", "phon_countrycodemobile", mContact.MobileTelephoneNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_areacodemobile", "phon_areacodemobile", mContact.MobileTelephoneNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("phon_numbermobile", "phon_numbermobile", mContact.MobileTelephoneNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);

                        // Repeats the phone values under persphon_ names. Each is checked against
                        // the matching phon_ limit, so an over-long number appears twice in the
                        // error message.
                        AddField("persphon_countrycodebusiness", "phon_countrycodebusiness", mContact.BusinessTelephoneNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_areacodebusiness", "phon_areacodebusiness", mContact.BusinessTelephoneNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_numberbusiness", "phon_numberbusiness", mContact.BusinessTelephoneNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_countrycodehome", "phon_countrycodehome", mContact.HomeTelephoneNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_areacodehome", "phon_areacodehome", mContact.HomeTelephoneNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_numberhome", "phon_numberhome", mContact.HomeTelephoneNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_countrycodefax", "phon_countrycodefax", mContact.BusinessFaxNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_areacodefax", "phon_areacodefax", mContact.BusinessFaxNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_numberfax", "phon_numberfax", mContact.BusinessFaxNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_countrycodemobile", "phon_countrycodemobile", mContact.MobileTelephoneNumber.CountryCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_areacodemobile", "phon_areacodemobile", mContact.MobileTelephoneNumber.AreaCode, ref mCorrectedValues, ref mErrorLog);
                        AddField("persphon_numbermobile", "phon_numbermobile", mContact.MobileTelephoneNumber.LocalNumber, ref mCorrectedValues, ref mErrorLog);
                        
                        // Appended directly rather than through AddField, so the unique ID is
                        // never length-checked.
                        mCorrectedValues.AppendLine("contact_OutlookUniqueID=" + SageUtilities.StringToUTF8Hex(mContact.OutlookUniqueID.ToString()));

                        // All over-long fields are reported in one dialog, and the method returns
                        // before any server call is made.
                        if (mErrorLog.Length > 0)
                        {
                            MessageDlg(
                                String.Format( BelneNia.GetTrans("TooLongFields"), mErrorLog.ToString() ),
                                CrmMsgDlgType.mtError, CrmMsgDlgButtons.mbOK, CrmModalResult.mrOk);
                            return;
                        }

                        // Trim removes the trailing newline left by the last AppendLine. The
                        // server must answer with an integer; any other reply, including null,
                        // makes TryParse fail and raises MJ1229.
                        string mRes = BrowseCrm(CrmServletType.stDo, "Act=1348", mCorrectedValues.ToString().Trim(), GetSessionID());

                        int nRes = 0;
                        if (!int.TryParse(mRes, out nRes))
                        {
                            throw new SageAdvException("Problem sending contact details to the server, response:'"+mRes+"'", "MJ1229", SageExceptionImportanceLevel.ilMajorError, false);
                        }

                        string mScreen = "0";
                        bool mUseDeduplication = CrmGlobalSettings.SynchronizationSettings.UseDeduplication;
                        //1) Simple add contact move 
                        if (mUseDeduplication)
                        {
                            if (mContact.CompanyName != null && mContact.CompanyName != "")
                                mScreen = "1200";
                            else
                                mScreen = "1201";
                        }
                        else
                        {
                            if (mContact.CompanyName != null && mContact.CompanyName != "")
                                mScreen = "140";
                            else
                                mScreen = "141";

                        }
                        //2) Dedupe Check
                        mRes = BrowseCrm(CrmServletType.stDo, "Act=1913&ActionToCheck="+mScreen.ToString()+"&ModeToCheck=1", "", GetSessionID());

                        // Any non-empty reply from this check is shown to the user as an error and
                        // stops the add. An empty reply lets it go on.
                        if (mRes != "")
                        {
                            MessageDlg(mRes, CrmMsgDlgType.mtError, CrmMsgDlgButtons.mbOK, CrmModalResult.mrOk);
                            return;
                        }

                        StringBuilder mCrmUrl = new StringBuilder();
                        // These values are assembled as a nested query string. Below it is escaped
                        // as a whole and becomes the value of ExtraQuery.
                        mCrmUrl.Append("OTL_AddMissingData=Y&_HIDDEN_BEENTHERE="+mScreen.ToString());
                        mCrmUrl.Append("&adli_typebusiness=Y");
                        mCrmUrl.Append("&contact_entryid=").Append(mContact.OutlookEntryID);
                        mCrmUrl.Append("&contact_OutlookUniqueID=").Append(mContact.OutlookUniqueID);

                        StringBuilder mRequest = new StringBuilder();
                        mRequest.Append(ComposeStandardCrmUrl(CrmServletType.stOtl, mSID));
                        mRequest.Append("&Act=" + mScreen.ToString() + "&ForceCalendarListMode=N&ActionFromOutlook=Y&OutlookInitContact=Y&FromPersonDedupe=N&FromCompanyDedupe=N&T=new");

                        // EscapeDataString encodes the inner "&" and "=", so the nested query
                        // stays a single ExtraQuery value and does not split into top-level
                        // parameters.
                        mRequest.Append("&ExtraQuery=" + Uri.EscapeDataString(mCrmUrl.ToString()));

                        NavigateNew(mRequest.ToString());

                        // Disables the button that was clicked and changes the auto-sync interval
                        // for the contact-add case. Nothing in this method enables the button
                        // again.
                        aCtrl.Enabled = false;
                        fAutoSyncTimer.ChangeInterval(CrmAutoSyncTimerInterval.ctiContactAdd);

                    }
                }
            }
            catch (Exception mE)
            {

                fLogger.HandleException("MML119", mE);
            }
        }

        /// <summary>
        /// Shows the conflicts form. Errors are logged under MJ1196.
        /// </summary>
        public void ViewConflictsLog(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            try
            {
                CrmSOSF_ViewConflictsForm.Execute();
            }
            catch (Exception mE)
            {

                fLogger.HandleException("MJ1196", mE);
            }

        }

        /// <summary>
        /// Opens the CRM record corresponding to the selected Contact in Outlook
        /// </summary>
        /// <param name="Ctrl">Menu item with the Click event</param>
        public void ViewContactButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            // Same single-ContactItem selection rule and empty-SID exit as AddContactButtonClick.
            // The record opens only when the contact has a non-zero Outlook unique ID, the mapped
            // items list is initialised, and it maps that ID to a server ID above 0. In every
            // other case the click does nothing, without a message.
            try
            {
                Microsoft.Office.Interop.Outlook.Explorer oexpl = ((Microsoft.Office.Interop.Outlook._Application)fOtlApp).ActiveExplorer();
                if (oexpl != null)
                {
                    if (((Microsoft.Office.Interop.Outlook._Explorer)oexpl).Selection.Count == 1 &&
                        ((Microsoft.Office.Interop.Outlook._Explorer)oexpl).Selection[1] is Microsoft.Office.Interop.Outlook.ContactItem)
                    {
                        string mSID = GetSessionID();
                        if (mSID.Equals(""))
                            return;

                        Microsoft.Office.Interop.Outlook.ContactItem oci = (Microsoft.Office.Interop.Outlook.ContactItem)((Microsoft.Office.Interop.Outlook._Explorer)oexpl).Selection[1];

                        uint mUniqueID = SOSF_IntegratedContact.ReadOutlookUniqueIdFromContactItem(oci);
                        SOSF_MappedItem mi = null;
                        if (mUniqueID != 0)
                        {
                            SOSF_MappedItemsList mMappedItemsList = SOSF_MappedItemsList.Instance();
                            if (mMappedItemsList.Initialised)
                                mi = mMappedItemsList.FindUsingOutlookUniqueID(mUniqueID);
                        }

                        if (mi != null && mi.SageServerID > 0)
                        {
                            StringBuilder mRequest = new StringBuilder();
                            mRequest.Append(ComposeStandardCrmUrl(CrmServletType.stOtl, mSID));
                            mRequest.Append("&Act=" + "220" + "&ForceCalendarListMode=N&ActionFromOutlook=N");
                            // The keys and the server ID are escaped together so they reach the
                            // page as the single ExtraQuery value.
                            mRequest.Append("&ExtraQuery=" + Uri.EscapeDataString("Key0=2&Key2=" + mi.SageServerID));

                            NavigateNew(mRequest.ToString());
                            aCtrl.Enabled = false;
                        }

                    }
                }
            }
            catch (Exception mE)
            {
                fLogger.HandleException("MML123", mE);
            }
        }

        public void ViewSkippedItemsButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
           // Opens the log in Notepad only when the file exists and is not empty; otherwise shows
           // an information message. The path is wrapped in quotes so a folder name with spaces
           // stays one argument.
           FileInfo mLogFile = new FileInfo(SageUtilities.DirCat(CrmGlobalSettings.UserAppData, "skippeditems.log"));
           if (mLogFile.Exists && mLogFile.Length > 0)
           {
               Process mProcess = new Process();
               mProcess.StartInfo.FileName = "notepad.exe";
               mProcess.StartInfo.Arguments = "\"" + mLogFile.FullName + "\"";
               mProcess.Start();
           }
           else
           {
               MessageDlg(BelneNia.GetTrans("noskippeditems"), CrmMsgDlgType.mtInformation);
           }

        }

        /// <summary>
        /// Reset the FensaTec Plugin for Outlook
        /// </summary>
        /// <param name="Ctrl">Menu item with the Click event</param>
        public void SyncInfoResetButtonClick(Microsoft.Office.Core.CommandBarButton aCtrl, ref bool aCancelDefault)
        {
            // The confirmation dialog defaults to No. A reset happens only after the user answers
            // Yes.
            try
            {
                if( MessageDlg(BelneNia.GetTrans("PluginResetWarning"),
                    CrmMsgDlgType.mtConfirmation,
                    CrmMsgDlgButtons.mbYesNo,
                    CrmModalResult.mrNo) == CrmModalResult.mrYes )
                {
                    // Checked before anything is changed, so a running sync leaves AllowSync
                    // untouched.
                    if (SOSF_OutlookIntegrator.SyncInProgress)
                    {
                        MessageDlg(BelneNia.GetTrans("syncinprogresstryagain"), CrmMsgDlgType.mtInformation);
                        return;
                    }
                    // Sync is blocked first and SyncInProgress is checked again, which catches a
                    // sync that started between the first check and this line. The finally block
                    // turns AllowSync back on whether the method returns early, finishes the reset
                    // or throws.
                    SOSF_OutlookIntegrator.AllowSync = false;
                    try
                    {
                        if (SOSF_OutlookIntegrator.SyncInProgress)
                        {
                            MessageDlg(BelneNia.GetTrans("syncinprogresstryagain"), CrmMsgDlgType.mtInformation);
                            return;
                        }
                        fLogger.LogF("MJ1048", "Sync info reset menu item clicked - sync info reset confirmed");
                        SOSF_OutlookIntegrator.SyncInfoReset();
                    }
                    finally
                    {
                        SOSF_OutlookIntegrator.AllowSync = true;
                    }
                }
            }
            catch (Exception mE)
            {
                fLogger.HandleException("MJ1039", mE);
            }
        }

        /// <summary>
        /// Builds the server base address, adds "/valberen.dll" and one servlet path ending in "?".
        /// Any type not listed, including stDo, gets "/do?". A non-empty SID is appended directly,
        /// so stDo with SID "X" gives ".../valberen.dll/do?SID=X", while an empty SID leaves the
        /// address ending in "?".
        /// </summary>
        public StringBuilder ComposeStandardCrmUrl(CrmServletType aServlet, string aSessionID)
        {
            StringBuilder mFullWebAddress = SageUtilities.CompileFullWebAddress(CrmGlobalSettings.ServerSettings.HTTPS, CrmGlobalSettings.ServerSettings.ServerName, CrmGlobalSettings.ServerSettings.Port, CrmGlobalSettings.ServerSettings.InstallName);
            mFullWebAddress.Append("/valberen.dll");
            switch (aServlet)
            {
                case CrmServletType.stGo : 
                    mFullWebAddress.Append("/go?");
                    break;
                case CrmServletType.stOtl : 
                    mFullWebAddress.Append("/Outlook?");
                    break;
                case CrmServletType.stLogout :
                    mFullWebAddress.Append("/logout?");
                    break;
                case CrmServletType.stContactDump:
                    mFullWebAddress.Append("/contactdump?");
                    break;
                default :
                    mFullWebAddress.Append("/do?");
                    break;
            }
            if (!aSessionID.Equals(""))
            {
                mFullWebAddress.Append("SID=" + aSessionID);
            }
            return mFullWebAddress;
        }

        /// <summary>
        /// Send a request to the CRM server
        /// </summary>
        /// <param name="aServlet">Servlet to address</param>
        /// <param name="aQueryContent">Query string to append</param>
        /// <param name="aData">Data to send</param>
        /// <param name="aSessionID">Session ID</param>
        /// <returns>Server response</returns>
        public string BrowseCrm(CrmServletType aServlet, string aQueryContent, string aData, string aSessionID)
        {

            StringBuilder mUrl = ComposeStandardCrmUrl(aServlet, aSessionID);
            // "&" is added only when the address doesn't already end in "?". With a SID the result
            // is "...do?SID=X&Act=1901"; without one it is "...do?Act=1901". An empty query leaves
            // the address unchanged.
            if (!aQueryContent.Equals(""))
            {
                if (!mUrl.ToString().EndsWith("?"))
                {
                    mUrl.Append("&");
                }
                mUrl.Append(aQueryContent);
            }
            // Calls the private overload with the data as the body and no file.
            return BrowseCrm(mUrl.ToString(), aData, null);
        }        
        
        /// <summary>
        /// Upload a file to the CRM server
        /// </summary>
        /// <param name="aServlet">Servlet to address</param>
        /// <param name="aQueryContent">Query string to append</param>
        /// <param name="aFileName">File to upload</param>
        /// <param name="aSessionID">Session ID</param>
        /// <returns>Server response</returns>
        public string UploadFileToCrm(CrmServletType aServlet, string aQueryContent, string aFileName, string aSessionID)
        {

            // Builds the address the same way as BrowseCrm, then sends the file with no body data.
            StringBuilder mUrl = ComposeStandardCrmUrl(aServlet, aSessionID);
            if (!aQueryContent.Equals(""))
            {
                if (!mUrl.ToString().EndsWith("?"))
                {
                    mUrl.Append("&");
                }
                mUrl.Append(aQueryContent);
            }
            return BrowseCrm(mUrl.ToString(), null, aFileName);
        }        
        
        /// <summary>
        /// Send a request to the given CRM address
        /// </summary>
        /// <param name="aURL">Web address of the request</param>
        /// <param name="aData">Data to send</param>
        /// <param name="aFileName">File to upload</param>
        /// <returns>Server response</returns>
        private string BrowseCrm(string aURL, string aData, string aFileName)
        {
            // Configures SageHTTP from the server settings and sends the request, at most twice.
            // Any final status other than 200 throws MJ1250 with the status and response text, so
            // callers never get a reply from a failed request.
            fLogger.Log("MJ1253", "Entered browse url");
            string mResult = "";
            SageHTTP mX = new SageHTTP(aURL);

            mX.Data = aData;
            mX.FileName = aFileName;

            mX.ResponseReadDelay = CrmGlobalSettings.ServerSettings.InternetReadFileDelay;
            mX.Authenticate = CrmGlobalSettings.ServerSettings.Authenticate;
            mX.User = CrmGlobalSettings.ServerSettings.UserName;
            mX.Password = CrmGlobalSettings.ServerSettings.Password;

            int mCount = 0;
            bool mChanged = false;
            while (true)
            {
                mCount++;
                fLogger.Log("MJ1254", "Pass no: "+mCount+"; Authenticate:" + mX.Authenticate);
                mResult = mX.SendRequest();
                fLogger.Log("MJ1255", "Status code:" + mX.StatusCode);
                // check if CRM decided that we can't anonymously pass througt it
                if ((System.Net.HttpStatusCode)mX.StatusCode == System.Net.HttpStatusCode.Unauthorized && !mX.Authenticate && mCount < 2)
                {
                    fLogger.LogF("MJ1256", "Setting authenticate to true");
                    mX.Authenticate = true;
                    mChanged = true;
                    continue;   // try again - using authentication
                }
                else
                    break;
            }

            if ((System.Net.HttpStatusCode)mX.StatusCode != System.Net.HttpStatusCode.OK)
            {
                throw new SageAdvException(string.Format("Cannot connect to CRM server, response status: '{0}', response: '{1}'", mX.StatusCode, mResult),
                    "MJ1250", SageExceptionImportanceLevel.ilMajorError, false);
            }

            // Saved only after the status check passes. If the authenticated retry also fails, the
            // exception above is thrown first and the setting is not stored. Once stored, later
            // requests authenticate on their first pass.
            if (mChanged)
            {
                fLogger.Log("MJ1257", "Saving authentication settings (true)");
                CrmGlobalSettings.ServerSettings.Authenticate = true;
                CrmGlobalSettings.ServerSettings.SaveRegistrySettings();
            }

            return mResult;
        }
        
        /// <summary>
        /// Dispaly a Delphi-based message dialog
        /// </summary>
        /// <param name="Msg">String containing the message</param>
        /// <param name="DlgType">CrmMsgDlgType value indicating the type of dialog to be displayed</param>
        /// <param name="Buttons">CrmMsgDlgButtons value indicating the set of buttons to be displayed in dialog</param>
        /// <param name="DefaultButton">CrmModalResult value indicating which button is default</param>
        /// <returns>Integer indicating which button was pressed</returns>
        public static CrmModalResult MessageDlg(string aMsg, CrmMsgDlgType aDlgType, CrmMsgDlgButtons aButtons, CrmModalResult aDefaultButton)
        {
            // The enum values are passed as plain integers, so their numbers are what ShowMessage
            // receives, and its integer result is cast back to CrmModalResult. The message is
            // logged first, through Logger, which needs Initialize to have run.
            Logger.LogF("MJ1100", "Displaying message:'" + aMsg + "'");
            return (CrmModalResult)fDelphiPlugin.ShowMessage(aMsg, (int)aDlgType, (int)aButtons, (int)aDefaultButton);
        }

        /// <summary>
        /// Dispaly a Delphi-based message dialog
        /// </summary>
        /// <param name="Msg">String containing the message</param>
        /// <param name="DlgType">CrmMsgDlgType value indicating the type of dialog to be displayed</param>
        public static void MessageDlg(string aMsg, CrmMsgDlgType aDlgType)
        {
            // Always uses a single OK button and ignores which button was pressed.
            Logger.LogF("MJ1101","Displaying message:'"+aMsg+"'");
            fDelphiPlugin.ShowMessage(aMsg, (int)aDlgType, (int)CrmMsgDlgButtons.mbOK, (int)CrmModalResult.mrOk);
        }

        /// <summary>
        /// Destructor 
        /// </summary>
        ~CrmOutlookPlugin()
        {
            // Clears the shared singleton list, which includes the SOSF_OutlookEvents object added
            // in InitialiseSyncEngine. The instance is held in a static field, so it is finalized
            // only after that reference is released.
            SageSingletoneList.Instance().Clear();
        }

        /// <summary>
        /// With an entry ID, the contact is loaded from the contacts folder's store. The CRM ID is
        /// written onto the Outlook item before syncing so that the following sync from the CRM to
        /// Outlook can match the two records. A null entry ID skips straight to the sync.
        /// </summary>
        public void SyncContact(int aContactID, string aOutlookEntryID)
        {
            try
            {
                // 0) create a contact with the outlook entry id if it exists (otherwwise we have no way to match this up later)
                ContactItem oci = null;
                if (aOutlookEntryID != null)
                {
                    // The direct cast throws if the entry ID belongs to an item that is not a
                    // contact. The exception is handled by the catch below.
                    oci = (ContactItem)MapiNamespace.GetItemFromID(aOutlookEntryID, ContactsFolder.StoreID);
                    if (oci != null)
                    {
                        SOSF_IntegratedContact cnt = new SOSF_IntegratedContact();
                        //1) read in the current version
                        cnt.ReadFromContactItem(oci);
                        //2) set the crmserverID onto the contact
                        cnt.SageServerID = aContactID;
                        //3) save the contact id into the item
                        cnt.SaveInOutlook();
                    }
                }
                // 4) and synchronise
                fAutoSyncTimer.DoSync(SOSF_SyncDirections.sdFromCrmToOTL, SOSF_SyncObjectTypes.soContacts, false);

            }
            catch (Exception mE)
            {
                // Logged as a minor error and then rethrown. Unlike the button handlers, the
                // caller sees the failure.
                fLogger.HandleException("MML124", mE, SageExceptionImportanceLevel.ilMinorError);
                throw;
            }
        }

    }
}
