using System;
using System.Collections.Generic;
using System.Text;

using Sage.ExceptionHandling;
using Sage.Utilities;

using Microsoft.Office.Interop.Outlook;
using System.Globalization;
using System.Threading;
using Sage.OtlSyncFramework;
using Sage.CrmOtlPlugin;
using System.Runtime.CompilerServices;


namespace Sage.OtlSyncFramework
{
    public class SOSF_OutlookIntegrator
    {

        private static volatile SOSF_OutlookIntegrator fValroTo = null;
        private static Object fMutex = new Object();

        public static SageLogger Logger;

        //
        // Summary:
        //     Object that manages the mapping between Outlook item IDs and FensaTec item IDs.
        public static SOSF_MappedItemsList IDMapper;

        //
        // Summary:
        //     Global switch that turns off forms previewing actions that require user interaction
        //     (such as local conflict resolution).
        public static bool Silent;

        //
        // Summary:
        //     A string pointing to a directory used for various purposes that may require
        //     writing data on a local disk: local conflict resolving, mapping data files.
        public string WorkingDirectory;

        //
        // Summary:
        //     If TRUE, the module has been initialised.
        public bool Initialised;

        //
        // Summary:
        //     The mode used to resolve a conflict between FensaTec and Outlook items.
        public SOSF_ConflictResolvingModes ConflictResolvingMode;
        
        //
        // Summary:
        //     This integer is incremented after each update in the IDMapper mapping ID table.
        //     Read this variable after a Synchronize to see whether you should save the mapping
        //     ID to its file.
        public int MappingUpdates;

        //
        // Summary:
        //     Items from Outlook changed (deleted, new or modified).
        public SOSF_IntegratedItemsList NewModifiedDeletedOutlookItems;
        
        //
        // Summary:
        //     Items from FensaTec changed (deleted, new or modified).
        public SOSF_IntegratedItemsList NewModifiedDeletedSageItems;
        
        //
        // Summary:
        //     The object used to communicate with the FensaTec server.
        public SOSF_OutlookSender SageServerSender;

        public SOSF_SyncDirections SyncDirection;

        public SOSF_SyncObjectTypes SyncObjectTypes;

        private SageProgressEventHandler fOnProgress;

        private SOSF_AllowDeletionsEventHandler fOnAcceptDeletions;

        public static bool SyncInProgress = false;

        //
        // Summary:
        //     Event whose subscribers are notified about synchronization progress.
        public event SageProgressEventHandler OnProgress
        {
            // Synchronized accessors lock the instance while a handler is added or removed.
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            add		{ fOnProgress += value;}
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            remove	{ fOnProgress -= value;}
        }

        //
        // Summary:
        //     Event whose subscribers are informed about the pending deletions of Outlook
        //     items because of synchronization. If the subscribers return FALSE,
        //     synchronization will be aborted with an exception.
        public event SOSF_AllowDeletionsEventHandler OnAcceptDeletions
        {
           // A subscriber returning false makes the caller throw, which aborts the
           // synchronization.
           [MethodImplAttribute(MethodImplOptions.Synchronized)] 
           add { fOnAcceptDeletions += value; }
           [MethodImplAttribute(MethodImplOptions.Synchronized)] 
            remove { fOnAcceptDeletions -= value; }
        }

        //
        // Summary:
        //     If set to TRUE, deleted items will be synchronized as well.
        public bool SyncDeletions;

        public static bool AllowSync = true;

        public int SkippedItemsCount;

        private string fCurrentUserEmailAddress;
        
        public Microsoft.Office.Interop.Outlook.Application OtlApp;


        //
        // Summary:
        //     A holder for the Outlook version that is being run. Use only when
        //     Initialized is TRUE.
        public SageOtlVersion OutlookVersion;
        
        //
        // Summary:
        //     Holder for the MAPIFolder object pointing to the MAPI folder where appointments
        //     are syncronized from or saved into. Use only when Initialized is TRUE.
        public MAPIFolder CalendarFolder;

        public MAPIFolder TasksFolder;

        public MAPIFolder ContactsFolder;

        //
        // Summary:
        //     Estabilished MAPI Namespase for Outlook interop. Use only when Initialized
        //     is TRUE.
        public Microsoft.Office.Interop.Outlook.NameSpace MapiNamespace;
        static public object Mutex = new Object();
        static public DateTime LastSyncTime = DateTime.MinValue;

        private SOSF_OutlookIntegrator()
            : base()
        {
            Initialised = false;
            // IDMapper is a static shared with other code. Construction fails unless the mapper
            // was initialised beforehand.
            IDMapper = SOSF_MappedItemsList.Instance();
            if (!IDMapper.Initialised)
            {
                throw new SageAdvException("IDMapper not initialized", "MJ785", SageExceptionImportanceLevel.ilMajorError, false);
            }
            WorkingDirectory = "";
            NewModifiedDeletedOutlookItems = new SOSF_IntegratedItemsList();
            NewModifiedDeletedSageItems = new SOSF_IntegratedItemsList();
            SkippedItemsCount = 0;
            Silent = false;
            SyncInProgress = false;
        }

        /// <summary>
        /// The first call creates the instance even though Initialised is false. Every later call
        /// throws until the caller sets Initialised. If the constructor throws, fValroTo stays null
        /// and the next call tries again.
        /// </summary>
        public static SOSF_OutlookIntegrator Instance()
        {
            // This is double-checked creation. fValroTo is volatile, so the check outside the lock
            // reads the published reference.
            if (fValroTo == null)
            {
                lock(fMutex)
                {
                    if (fValroTo == null)
                    {
                        fValroTo = new SOSF_OutlookIntegrator();
                    }
                }
            }
            else
            {
                if (!fValroTo.Initialised)
                {
                    throw new Sage.ExceptionHandling.SageAdvException("Call Initialize first", "MJ1031", Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMajorError, false);
                }
            }
            return fValroTo;
        }

        /// <summary>
        /// After Release, the next Instance call builds a new object with Initialised false.
        /// </summary>
        public static void Release()
        {
            if (fValroTo != null)
            {
                lock (fValroTo)
                {
                    if (fValroTo != null)
                    {
                        if (fValroTo.SageServerSender != null)
                        {
                            Logger.Log("MJ882", "Releasing SageServerSender");
                            fValroTo.SageServerSender.Release();
                            fValroTo.SageServerSender = null;
                        }
                        Logger.Log("MJ883", "Releasing main integrator object");
                        fValroTo = null;
                    }
                }
            }
        }
        //
        // Summary:
        //     A read/write property pointing to the email address of the currently logged
        //     in Outlook user. This is read from Outlook.
        public string CurrentUserEmailAddress
        {
            get 
            { 
                // Null and empty are both treated as not cached, so the address is read from
                // Outlook again. The result stays null or empty while OtlApp is null.
                if (fCurrentUserEmailAddress == null || fCurrentUserEmailAddress.Equals(""))
                {
                    // The address is stored lower-cased and trimmed; the organizer comparison in
                    // GetConflictResolvingMode relies on this form.
                    if (OtlApp != null) fCurrentUserEmailAddress = TorviVex.GetEmailAddressForRecipient(OtlApp.Session.CurrentUser, Logger).Trim().ToLower();
                }
                return fCurrentUserEmailAddress;
            }
            set
            {
                fCurrentUserEmailAddress = value;
            }
        }

        /// <summary>
        /// Both change lists are emptied only after a successful push. After a failure they keep
        /// their contents until the next successful run.
        /// </summary>
        private void ClearAllData()
        {
                NewModifiedDeletedOutlookItems.Clear();
                NewModifiedDeletedSageItems.Clear();
        }

        //
        // Summary:
        //     Reads new, edited and deleted items from Outlook into the NewModifiedDeletedOutlookItems
        //     list.
        private void GetOutlookChanges()
        {
            FireOnProgress("ReadNewModAppFromOtl", 0, false);
            if ((SyncDirection & SOSF_SyncDirections.sdFromOTLToCRM) == SOSF_SyncDirections.sdFromOTLToCRM)
            {
                if ((SyncObjectTypes & SOSF_SyncObjectTypes.soAppointments) == SOSF_SyncObjectTypes.soAppointments)
                {
                    GetOutlookCalendarChanges();
                }
            }
            FireOnProgress("ReadNewModTasksFromOtl", 0, false);
            if ((SyncDirection & SOSF_SyncDirections.sdFromOTLToCRM) == SOSF_SyncDirections.sdFromOTLToCRM)
            {
                if ((SyncObjectTypes & SOSF_SyncObjectTypes.soTasks) == SOSF_SyncObjectTypes.soTasks)
                {
                    GetOutlookTasksChanges();
                }
            }
            FireOnProgress("ReadNewModContactsFromOtl", 0, false);
            if ((SyncDirection & SOSF_SyncDirections.sdFromOTLToCRM) == SOSF_SyncDirections.sdFromOTLToCRM)
            {
                if ((SyncObjectTypes & SOSF_SyncObjectTypes.soContacts) == SOSF_SyncObjectTypes.soContacts)
                {
                    GetOutlookContactsChanges();
                }
            }
        }

        //
        // Summary:
        //     Reads new, edited and deleted tasks from Outlook into the NewModifiedDeletedOutlookItems
        //     list.
        private void GetOutlookTasksChanges()
        {
            StringBuilder vStr = new StringBuilder();
            if (!SOSF_SynchronizationSettings.LastTaskSyncTime.Equals(DateTime.MinValue))
            {
                // Items changed up to five minutes before the last task sync are read again,
                // giving an overlap. For example, a last sync at 10:03 gives a filter from 09:58.
                // The date uses the current culture's short date pattern with 24-hour time.
                // Re-read items whose CRC32 still matches the mapper are dropped in
                // AddOutlookItemsFromRestrictedFolder.
                vStr.Append("[LastModificationTime] >= \"" + SOSF_SynchronizationSettings.LastTaskSyncTime.AddMinutes(-5).ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm") + '"' + " and ");
            }
            vStr.Append("[Sensitivity]<=2"); // We don't want to synchronize items marked confidential (3)
            Logger.Log("MJ966", "Restricting tasks forder to: '" + vStr.ToString() + "'");
            AddOutlookItemsFromRestrictedFolder(TasksFolder.Items.Restrict(vStr.ToString()), typeof(TaskItem));
            // Get deleted items
            if (SyncDeletions)
            {

                SOSF_DeletedItemsReport vDeletedItems = GetDeletedItems(SOSF_MappedItemType.itTask);
                if (!AllowDeletions(vDeletedItems.DeletedItems.Count, IDMapper.Count(SOSF_MappedItemType.itTask), SOSF_MappedItemType.itTask))
                {
                    throw new SageAdvException("Detetions not allowed", "MJ936", SageExceptionImportanceLevel.ilMajorError, false);
                }
                NewModifiedDeletedOutlookItems.AddRange(vDeletedItems.DeletedItems);
            }
            // The new task sync time is stored only if reading and the deletion check did not
            // throw. It takes effect on disk when Synchronize saves the settings.
            SOSF_SynchronizationSettings.LastTaskSyncTime = DateTime.Now;
        }

        //
        // Summary:
        //     Reads new, edited and deleted contacts from Outlook into the NewModifiedDeletedOutlookItems
        //     list, as GetOutlookTasksChanges does for tasks.
        private void GetOutlookContactsChanges()
        {
            StringBuilder vStr = new StringBuilder();
            if (!SOSF_SynchronizationSettings.LastContactSyncTime.Equals(DateTime.MinValue))
            {
                vStr.Append("[LastModificationTime] >= \"" + SOSF_SynchronizationSettings.LastContactSyncTime.AddMinutes(-5).ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm") + '"' + " and ");
            }
            vStr.Append("[Sensitivity]<=2");
            Logger.Log("MML126", "Restricting contacts folder to: '" + vStr.ToString() + "'");
            AddOutlookItemsFromRestrictedFolder(ContactsFolder.Items.Restrict(vStr.ToString()), typeof(ContactItem));
            if (SyncDeletions)
            {
                SOSF_DeletedItemsReport vDeletedItems = GetDeletedItems(SOSF_MappedItemType.itContact);
                if (!AllowDeletions(vDeletedItems.DeletedItems.Count, IDMapper.Count(SOSF_MappedItemType.itContact), SOSF_MappedItemType.itContact))
                {
                    throw new SageAdvException("Detetions not allowed", "MJ938", SageExceptionImportanceLevel.ilMajorError, false);
                }
                NewModifiedDeletedOutlookItems.AddRange(vDeletedItems.DeletedItems);
            }
            SOSF_SynchronizationSettings.LastContactSyncTime = DateTime.Now;
        }

        private void AddOutlookItemsFromRestrictedFolder(Items aRestrictedFolder, Type aOutlookItemsType)
        {
            int vCount = aRestrictedFolder.Count;
            int vProcessedCount = 0;
            Logger.Log("MJ890", "Items count: '" + vCount);

            // See Too many nested methods at http://www.outlookcode.com/threads.aspx?forumid=3
            // If a restricted item has more than 15 items as the result of a query, it is better
            // to use GetFirst/GetNext instead of Item(x) in order to avoid Outlook crashes.
            for (object vItem = aRestrictedFolder.GetFirst(); vItem != null; vItem = aRestrictedFolder.GetNext())
            {
                SOSF_IntegratedItem vIntegratedItem = null;
                try
                {
                    if (aOutlookItemsType == typeof(AppointmentItem))
                    {
                        // The progress counter is raised per item before reading, so percentages
                        // run from 0 up to just below 100.
                        FireOnProgress("ReadNewModAppFromOtl", vProcessedCount++, vCount);


                         Microsoft.Office.Interop.Outlook.AppointmentItem vAppointment = (AppointmentItem)vItem;

                        SOSF_OutlookEvents.UpdateAppointmentUserProperties(vAppointment, 0 /* For the moment forget about sync direction */);
                      
                        if (vAppointment.IsRecurring)
                        {
                            vIntegratedItem = new SOSF_IntegratedRecurringAppointment();
                        }
                        else
                        {
                            vIntegratedItem = new SOSF_IntegratedAppointment();
                        }
                        ((SOSF_IntegratedAppointment)vIntegratedItem).ReadFromAppointmentItem(vAppointment);
                    }
                    else if (aOutlookItemsType == typeof(TaskItem))
                    {
                        FireOnProgress("ReadNewModTasksFromOtl", vProcessedCount++, vCount);
                        TaskItem vTask = (TaskItem)vItem;
                        SOSF_OutlookEvents.UpdateTaskUserProperties(vTask, 0 /* For the moment forget about sync direction */); 
                        vIntegratedItem = new SOSF_IntegratedTask();  
                        ((SOSF_IntegratedTask)vIntegratedItem).ReadFromTaskItem(vTask);
                    }
                    else if (aOutlookItemsType == typeof(ContactItem))
                    {
                        FireOnProgress("ReadNewModContactsFromOtl", vProcessedCount++, vCount);
                        ContactItem vContact = (ContactItem)vItem;
                        SOSF_OutlookEvents.UpdateContactUserProperties(vContact, 0);
                        vIntegratedItem = new SOSF_IntegratedContact();
                        ((SOSF_IntegratedContact)vIntegratedItem).ReadFromContactItem(vContact);
                    }
                    else
                    {
                        throw new SageAdvException("Wrong type", "MJ891", SageExceptionImportanceLevel.ilMajorError, false);
                    }
                    if (vIntegratedItem != null)
                    {
                        if (vIntegratedItem.Mapper == null)
                        {
                            vIntegratedItem.Mapper = IDMapper.FindUsingOutlookEntryID(vIntegratedItem.OutlookEntryID);
                        }

                        /* The part below determines if the item in Outlook has been modified after the last
                         * synchronization. If the CRC32 are equal, we shouldn't synchronize it (of course
                         * there are possible overflows.)                   
                         * */
                        bool vConsiderItem = true;
                        if (vIntegratedItem.Mapper != null)
                        {
                            // A mapped item whose CRC32 equals the one recorded at the last sync
                            // is treated as unchanged and skipped. Unmapped items are always added
                            // as new.
                            vConsiderItem = !vIntegratedItem.Mapper.SageServerCRC32.Equals(vIntegratedItem.CRC32());
                        }
                        if (vConsiderItem)
                        {
                            Logger.Log("MJ1062", "Adding item");
                            NewModifiedDeletedOutlookItems.Add(vIntegratedItem);
                        }
                        else
                        {
                            Logger.Log("MJ1063", "Not adding item");
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    LogSkippedItem(vIntegratedItem, "Exception raised: " + ex.Message, "Reading from Outlook (" + aOutlookItemsType.ToString() + ")", "MJ1033");
                    HandleException("MJ892", ex, SageExceptionImportanceLevel.ilMinorError);
                }
            }
        }


        // Reads new, edited, deleted and declined appointments from Outlook into the
        // NewModifiedDeletedOutlookItems list.
        private void GetOutlookCalendarChanges()
        {
            StringBuilder vStr = new StringBuilder();

            // Only appointments ending on or after the date seven days ago are read. For example,
            // a run on the 15th includes appointments ending on the 8th or later, whatever their
            // modification time.
            vStr.Append("[End] >= \"" + DateTime.Now.AddDays(-7).ToShortDateString() + "\"");

            if (!SOSF_SynchronizationSettings.LastAppointmentSyncTime.Equals(DateTime.MinValue))
            {
                // This is the same five-minute overlap as for tasks, applied to the last
                // appointment sync time.
                vStr.Append(" and [LastModificationTime] >= \"" + SOSF_SynchronizationSettings.LastAppointmentSyncTime.AddMinutes(-5).ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm") + '"');
            }
            vStr.Append(" and [Sensitivity]<=2"); // We don't want to synchronize items marked confidential (3)
            Logger.Log("MJ893", "Restricting calendar forder to: '" + vStr.ToString() + "'");
            AddOutlookItemsFromRestrictedFolder(CalendarFolder.Items.Restrict(vStr.ToString()), typeof(AppointmentItem));

            // Get deleted items
            if (SyncDeletions)
            {
                SOSF_DeletedItemsReport vDeletedItems = GetDeletedItems(SOSF_MappedItemType.itRegularAppointment | SOSF_MappedItemType.itRecurringAppointment);
                if (!AllowDeletions(vDeletedItems.DeletedItems.Count, IDMapper.Count((SOSF_MappedItemType.itRegularAppointment | SOSF_MappedItemType.itRecurringAppointment)), SOSF_MappedItemType.itRegularAppointment | SOSF_MappedItemType.itRecurringAppointment))
                {
                    throw new SageAdvException("Detetions not allowed", "MJ937", SageExceptionImportanceLevel.ilMajorError, false);
                }
                // Find deleted items using the SOSF_OutlookDeclinedItemMapper
                int vProcessedCount = SOSF_OutlookDeclinedItemMapper.Instance().Count;
                int vItemNo = 0;
                foreach (SOSF_OutlookDeclinedItem vDeclinedItem in SOSF_OutlookDeclinedItemMapper.Instance())
                {
                    FireOnProgress("ReadDeclAppFromOtl", vItemNo++, vProcessedCount);
                    try
                    {
                        // LastAppointmentSyncTime still holds the previous run's value here,
                        // because it is updated only at the end of this method. An item is taken
                        // if it was declined at least one minute after that time. When the time is
                        // DateTime.MinValue, every declined item qualifies.
                        if ((vDeclinedItem.DeclinedAt.AddMinutes(-1)).CompareTo(SOSF_SynchronizationSettings.LastAppointmentSyncTime) >= 0)
                        {
                            SOSF_IntegratedAppointment vIntegratedItem = new SOSF_IntegratedAppointment();
                            vIntegratedItem.Declined = true;
                            // Declined items are found by meeting ID rather than entry ID. Mapper
                            // may be null when no mapping exists.
                            vIntegratedItem.Mapper = SOSF_MappedItemsList.Instance().FindUsingOutlookMeetingID(vDeclinedItem.MeetingID);
                            vIntegratedItem.OutlookMeetingID = vDeclinedItem.MeetingID;
                            // Declined items are added to the deletion report after AllowDeletions
                            // has run, so they are not counted in the number of deletions offered
                            // for approval.
                            vDeletedItems.DeletedItems.Add(vIntegratedItem);
                        }
                    }
                    catch (System.Exception ex)
                    {
                        LogSkippedItem(null, "Exception raised: " + ex.Message, "Reading declined items from Outlook", "MJ1034");
                        HandleException("MJ964", ex, SageExceptionImportanceLevel.ilMinorError);
                    }
                }
                NewModifiedDeletedOutlookItems.AddRange(vDeletedItems.DeletedItems);
            }
            // This is set only if nothing above threw. An aborted deletion check keeps the old
            // time, so the same window is read again on the next run.
            SOSF_SynchronizationSettings.LastAppointmentSyncTime = DateTime.Now;
        }

        // Creates a collection of SageIntegratedAppointments/SageIntegratedRecurringAppointments/SageIntegratedTasks/whatever
        // for whose corresponding Outlook items exist in the Mapper, but don't exist in Outlook. Called from
        // GetOutlookChanges(), so you shouldn't call it yourself.
        private SOSF_DeletedItemsReport GetDeletedItems(SOSF_MappedItemType aItemType)
        {
            // Get the folder using the type
            string vFolderID = null;
            if (((aItemType & SOSF_MappedItemType.itRegularAppointment) == SOSF_MappedItemType.itRegularAppointment) || ((aItemType & SOSF_MappedItemType.itRecurringAppointment) == SOSF_MappedItemType.itRecurringAppointment))
            {
                vFolderID = CalendarFolder.StoreID;
            }
            else if (aItemType == SOSF_MappedItemType.itTask)
            {
                vFolderID = TasksFolder.StoreID;
            }
            else if (aItemType == SOSF_MappedItemType.itContact)
            {
                vFolderID = ContactsFolder.StoreID;
            }
            else
            {
                throw new SageAdvException("Incorrect object type", "MJ894", SageExceptionImportanceLevel.ilMajorError, false);
            }
            SOSF_DeletedItemsReport vResult = new SOSF_DeletedItemsReport();
            // The total counts all mapped items, not only those of the requested type, so the
            // progress percentage covers the whole mapper.
            int vProcessedCount = IDMapper.Count();
            int vItemNo = 0;
            // Find deleted items using the mapper
            foreach (SOSF_MappedItem vMappedItem in IDMapper)
            {
                object vItem = null;
                try
                {
                    if (((aItemType & SOSF_MappedItemType.itRegularAppointment) == SOSF_MappedItemType.itRegularAppointment) || ((aItemType & SOSF_MappedItemType.itRecurringAppointment) == SOSF_MappedItemType.itRecurringAppointment))
                    {
                        FireOnProgress("ReadDelAppFromOtl", vItemNo++, vProcessedCount);
                    }
                    else if (aItemType == SOSF_MappedItemType.itTask)
                    {
                        FireOnProgress("ReadDelTasksFromOtl", vItemNo++, vProcessedCount);
                    }
                    // The mapped item's type must be fully contained in the requested flags.
                    // Passing both appointment flags selects regular and recurring appointments;
                    // only itTask selects tasks.
                    if ((vMappedItem.ItemType & aItemType) == vMappedItem.ItemType)
                    {
                        // A null result means the entry ID is no longer found in the folder's
                        // store, and the item is reported as deleted.
                        vItem = TorviVex.SafeGetItemFromId(MapiNamespace, vFolderID, vMappedItem.OutlookEntryID);
                        if (vItem == null)
                        {
                            // A deleted item
                            SOSF_IntegratedItem vIntegratedItem = null;
                            if (vMappedItem.ItemType == SOSF_MappedItemType.itRegularAppointment)
                            {
                                vIntegratedItem = new SOSF_IntegratedAppointment();
                            }
                            else if (vMappedItem.ItemType == SOSF_MappedItemType.itRecurringAppointment)
                            {
                                vIntegratedItem = new SOSF_IntegratedRecurringAppointment();
                            }
                            else if (vMappedItem.ItemType == SOSF_MappedItemType.itTask)
                            {
                                vIntegratedItem = new SOSF_IntegratedTask();
                            }
                            else if (vMappedItem.ItemType == SOSF_MappedItemType.itContact)
                            {
                                vIntegratedItem = new SOSF_IntegratedContact();
                            }
                            // A mapped type other than the three handled leaves vIntegratedItem
                            // null. The resulting exception is caught below and the entry is
                            // logged as skipped.
                            vIntegratedItem.Deleted = true;
                            vIntegratedItem.Mapper = vMappedItem;
                            vResult.DeletedItems.Add(vIntegratedItem);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    LogSkippedItem(null, "Exception raised: " + ex.Message, "Reading deleted items from Outlook", "MJ1035");
                    HandleException("MJ817", ex, SageExceptionImportanceLevel.ilMinorError);
                }
            }
            return vResult;
            
        }

        // Determines whether the Outlook or Sage item should be synchronized as a result of conflicts between
        // them. The appropriate rules can be set as a constant or by some other class method.
        private SOSF_ConflictResolvingModes GetConflictResolvingMode(SOSF_IntegratedItem lOoutlookItem, SOSF_IntegratedItem lSageItem)
        {
            // cmOrganizerWins becomes a concrete winner per item. Outlook wins only for
            // appointments whose Organizer is exactly the lower-cased, trimmed
            // CurrentUserEmailAddress; tasks always go to the server.
            if (ConflictResolvingMode == SOSF_ConflictResolvingModes.cmOutlookWins || ConflictResolvingMode == SOSF_ConflictResolvingModes.cmSageServerWins)
                return ConflictResolvingMode;
            else if (ConflictResolvingMode == SOSF_ConflictResolvingModes.cmOrganizerWins)
            {
                // Use the outlook version if the user is the organizer of the meeting
                if (lSageItem is SOSF_IntegratedAppointment
                    &&
                    (((SOSF_IntegratedAppointment)lSageItem).Organizer == CurrentUserEmailAddress)
                   )
                    return SOSF_ConflictResolvingModes.cmOutlookWins;
                else
                    return SOSF_ConflictResolvingModes.cmSageServerWins;
            }
            else
                return SOSF_ConflictResolvingModes.cmUserDecides;
        }

        // Makes Outlook and Sage lists agree, e.g. removes double edits by the same user
        // (e.g. the user edits an item in Sage and changes it in Outlook with the same results).
        // Returns the number of conflicts resolved.
        protected int ResolveConflicts()
        {
            int vConflictsResolved = 0;
            FireOnProgress("ResolvingConflicts", 0, false);
            bool vFoundAnything = false;
            int vSageIndex = 0;
            // Sage items are walked by index while Outlook items are removed in place. The index
            // moves on only when the Sage item stays in its list. When Outlook wins, the Sage item
            // is removed, so the same index already points at the next one. The loop also stops as
            // soon as no Outlook items are left, because no further match is possible.
            while (vSageIndex<NewModifiedDeletedSageItems.Count && 
                   NewModifiedDeletedOutlookItems.Count>0)
            {
                FireOnProgress("ResolvingConflicts", vSageIndex, NewModifiedDeletedSageItems.Count);
                SOSF_IntegratedItem vSageItem = NewModifiedDeletedSageItems[vSageIndex];
                int vOtlIndex=0;
                while (vOtlIndex<NewModifiedDeletedOutlookItems.Count)
                {
                    SOSF_IntegratedItem vOtlItem = NewModifiedDeletedOutlookItems[vOtlIndex];
                    // Items are paired by OutlookEntryID only. Each Sage item is matched against
                    // the first Outlook item with the same ID; the break below ends the inner
                    // search after that match.
                    vFoundAnything = vSageItem.OutlookEntryID == vOtlItem.OutlookEntryID;
                    if (vFoundAnything)
                    {
                        SOSF_ConflictResolvingModes vConflictResolvingMode = GetConflictResolvingMode(vOtlItem, vSageItem);
                        // A conflict is counted and logged only when the conflict checksums
                        // differ. Pairs with equal checksums (the same edit made on both sides)
                        // still go through the switch, so one side is dropped without being
                        // counted.
                        if (vSageItem.CRC32ForConflicts() != vOtlItem.CRC32ForConflicts())
                        {
                            // Conflict!
                            if (typeof(SOSF_IntegratedAppointment).IsInstanceOfType(vSageItem))
                                SOSF_ConflictsLogger.LogAppointmentConflict(this, (SOSF_IntegratedAppointment)vOtlItem, (SOSF_IntegratedAppointment)vSageItem, vConflictResolvingMode);
                            else if (typeof(SOSF_IntegratedTask).IsInstanceOfType(vSageItem))
                                SOSF_ConflictsLogger.LogTaskConflict(this, (SOSF_IntegratedTask)vOtlItem, (SOSF_IntegratedTask)vSageItem, vConflictResolvingMode);
                            else if (typeof(SOSF_IntegratedContact).IsInstanceOfType(vSageItem))
                                SOSF_ConflictsLogger.LogContactConflict(this, (SOSF_IntegratedContact)vOtlItem, (SOSF_IntegratedContact)vSageItem, vConflictResolvingMode);
                            vConflictsResolved++;
                        }
                       
                        // Only cmSageServerWins and cmOutlookWins are handled.
                        // GetConflictResolvingMode returns cmUserDecides for any other configured
                        // mode, and that reaches the exception below and aborts the whole
                        // synchronization.
                        switch (vConflictResolvingMode)
                        {
                            case SOSF_ConflictResolvingModes.cmSageServerWins:
                                {
                                    // The Sage item is kept, so vSageIndex is advanced here.
                                    // vOtlIndex is not used again after the break.
                                    NewModifiedDeletedOutlookItems.RemoveAt(vOtlIndex);
                                    vSageIndex++;
                                    break;
                                }
                            case SOSF_ConflictResolvingModes.cmOutlookWins:
                                {
                                    // Removing the Sage item shifts the next one into vSageIndex,
                                    // so the index is left unchanged.
                                    NewModifiedDeletedSageItems.RemoveAt(vSageIndex);
                                    break;
                                }
                            default:
                                {
                                    throw new SageAdvException("Unknown conflict resolving mode", "MML20", SageExceptionImportanceLevel.ilMajorError, false);
                                }
                        }
                        break;
                    }
                    vOtlIndex++;
                }
                // vFoundAnything holds the result of the last comparison in the inner loop. If it
                // is false, the Sage item had no Outlook match and is kept.
                if (!vFoundAnything)
                    vSageIndex++;
            }
            return vConflictsResolved;
        }

        // Saves the NewModifiedDeletedSageItems collection in Outlook. Called from Synchronize, so
        // you shouldn't call it yourself.
        protected void SaveModificationsInOutlook()
        {
           NewModifiedDeletedSageItems.SaveInOutlook();
        }

        internal static void HandleException(string aHandlePointID, System.Exception aException)
        {
            HandleException(aHandlePointID, aException, SageExceptionImportanceLevel.ilAsInSourceException);
        }

        internal static void HandleException(string aHandlePointID, System.Exception aException, SageExceptionImportanceLevel aImportanceLevel)
        {
            // In Silent mode every handled exception is downgraded to a minor error, whatever
            // importance the caller asked for.
            if (Silent)
            {
                Logger.HandleException(aHandlePointID, aException, SageExceptionImportanceLevel.ilMinorError);
            }
            else
            {
                Logger.HandleException(aHandlePointID, aException, aImportanceLevel);
            }
        }

        private void CheckFolders()
        {
            // On the first run the folder entry IDs are recorded. Later runs abort if either
            // folder differs, because the ID mapping refers to items in the recorded folders.
            if (SOSF_SynchronizationSettings.CalendarFolderID == null || SOSF_SynchronizationSettings.CalendarFolderID == "")
            {
                SOSF_SynchronizationSettings.CalendarFolderID = CalendarFolder.EntryID;
            }
            else
            {
                if (SOSF_SynchronizationSettings.CalendarFolderID != CalendarFolder.EntryID)
                {
                    throw new SageAdvException("Calendar folder has changed since last synchronization. Contact your system administrator.", "MJ1019", SageExceptionImportanceLevel.ilMajorError, true);
                }
            }
            if (SOSF_SynchronizationSettings.TasksFolderID == null || SOSF_SynchronizationSettings.TasksFolderID == "")
            {
                SOSF_SynchronizationSettings.TasksFolderID = TasksFolder.EntryID;
            }
            else
            {
                if (SOSF_SynchronizationSettings.TasksFolderID != TasksFolder.EntryID)
                {
                    throw new SageAdvException("Tasks folder has changed since last synchronization. Contact your system administrator.", "MJ1019", SageExceptionImportanceLevel.ilMajorError, true);
                }
            }
        }

        /// <summary>
        /// This clears the settings, the declined-item map and the ID mapping together. The next
        /// run then has no last sync times and no mappings, so it treats every item as new.
        /// </summary>
        public static void SyncInfoReset()
        {
            Logger.LogF("MJ1048", "Resetting sync info");
            SOSF_SynchronizationSettings.ResetData();
            SOSF_OutlookDeclinedItemMapper.Instance().ResetData();
            SOSF_MappedItemsList.Instance().ResetData();
            CrmOutlookPlugin.DelphiPlugin.SyncInfoReset();
        }

        // The main synchronization procedure
        public void Synchronize()
        {
            // Order matters. Server changes are fetched before Outlook changes. Echoes and
            // duplicates are removed before conflict resolution so that they are not counted as
            // conflicts. Outlook is updated before pushing, and the settings, including the last
            // sync times set while reading Outlook, are saved only after the push returns. Any
            // exception skips every later step, including ClearAllData and contact
            // synchronization.
            Logger.LogF("MJ895", "Sync procedure started");
            int vConflictsCount = 0;
            // The lock serializes Synchronize calls on this instance; AllowSync is checked inside
            // it.
            lock (this)
            {
                if (!AllowSync)
                {
                    throw new SageAdvException("Synchronization not allowed in this moment", "MJ1047", SageExceptionImportanceLevel.ilMajorError, false);
                }
                SyncInProgress = true;
                try
                {
                    if (Initialised)
                    {
                        FireOnProgress("Starting", 0, !Silent);
                        CheckFolders();

                        Logger.LogF("MML1", "Getting modifications from server...");
                        SageServerSender.GetModifications();

                        Logger.LogF("MML2", "Got modifications from server!");
                        Logger.LogF("MML21", "Getting modifications from outlook...");
                        GetOutlookChanges();
                        Logger.Log("MJ896", "Got Outlook modifications!");

                        DeduplicateOutlookItems();
                        RemoveExcessIncomingItems();

                        Logger.LogF("MML22", "Resolving conflicts...");
                        SOSF_ConflictsLogger.SessionID = Guid.NewGuid().ToString();
                        vConflictsCount += ResolveConflicts();
                        SOSF_ConflictHeadersList.Instance().Save();
                        Logger.LogF("MML22", "Conflicts resolved!");
                        Logger.LogF("MML23", "Updating modifications in outlook...");
                        SaveModificationsInOutlook();
                        Logger.LogF("MML24", "Modifications updated!");
                        Logger.Log("MML89", "Pushing updates to Sage Server...");
                        SageServerSender.PushUpdates();
                        Logger.Log("MJ897", "Updates pushed to Sage Server!");
                        Logger.LogF("MML50", "Saving server settings...");
                        SOSF_SynchronizationSettings.LastTargetSystemConnectionString = SageServerSender.TargetSystemConnectionString();
                        SOSF_SynchronizationSettings.Save();
                        Logger.LogF("MML51", "Server settings saved!");
                        Logger.LogF("MML52", "Clearing all data...");
                        ClearAllData();
                        Logger.LogF("MML53", "All data cleared!");

                        LastSyncTime = DateTime.Now;
                    }
                    else
                    {
                        throw new SageAdvException("Call initialize first", "MJ1018", SageExceptionImportanceLevel.ilMajorError, false);
                    }
                }
                finally
                {
                    // The finally block always clears SyncInProgress and reports "Finished", also
                    // after an exception. The FireOnProgress overload used here swallows
                    // subscriber exceptions, so the original exception is not replaced.
                    SyncInProgress = false;
                    FireOnProgress("Finished", vConflictsCount);
                }
            }
            Logger.Log("MML3", "Sync procedure finished");
        }

        // Remove items that have not been modified after they were sent to Outlook
        private void RemoveExcessIncomingItems()
        {
            Logger.Log("MJ1054", String.Format("Removing incoming items that has the same CRC32 as when sent to the server (items count:{0})", NewModifiedDeletedSageItems.Count));
            // The loop runs backwards so that RemoveAt does not shift items that have not been
            // visited yet.
            for (int vCntr = NewModifiedDeletedSageItems.Count - 1; vCntr >= 0; vCntr--)
            {
                SOSF_IntegratedItem vTestedItem = NewModifiedDeletedSageItems[vCntr];
                // An item is treated as an echo of this client's own upload when its CRC32 equals
                // the one stored in the mapper at send time. Such items are removed.
                if (!vTestedItem.Deleted && vTestedItem.Mapper != null)
                {
                    uint vActualCRC32 = vTestedItem.CRC32();
                    if (vTestedItem.Mapper.SageServerCRC32 == vActualCRC32)
                    {
                        Logger.Log("MJ1055", String.Format("Server ID {0}: CRC is the same, removing from list", vTestedItem.SageServerID));
                        NewModifiedDeletedSageItems.RemoveAt(vCntr);
                    }
                    else
                    {
                        Logger.Log("MJ1056", String.Format("Server ID {0}: CRC is different (sent: {1}, received: {2}), leaving on the list", new object[] { vTestedItem.SageServerID, vTestedItem.Mapper.SageServerCRC32, vActualCRC32 }));
                    }
                }
                else if (vTestedItem is SOSF_IntegratedAppointment)
                {
                    SOSF_IntegratedAppointment vAppointment = (SOSF_IntegratedAppointment)vTestedItem;
                    // Deleted or unmapped appointments are dropped when their meeting was declined
                    // in Outlook, so a declined meeting is not restored from the server.
                    if (SOSF_OutlookDeclinedItemMapper.Instance().Find(vAppointment.OutlookMeetingID) != null)
                    {
                        Logger.Log("MJ1084", String.Format("Server ID {0} (subject '{1}'): item was declined, removing from list", new object[] { vTestedItem.SageServerID, vAppointment.Subject }));
                        NewModifiedDeletedSageItems.RemoveAt(vCntr);
                    }
                }
                else
                {
                    Logger.Log("MJ1057", String.Format("Server ID {0}: item deleted or no mapper found, leaving on the list", vTestedItem.SageServerID));
                }
            }
            Logger.Log("MJ1058", String.Format("Incoming items left:{0}", NewModifiedDeletedSageItems.Count));
        }

        // Removes from the NewModifiedDeletedSageItems list, Sage events which have their counterparts
        // in Outlook, but were not downloaded because of having a wrong Sage Client ID.
        private void DeduplicateOutlookItems()
        {
            // This runs before RemoveExcessIncomingItems and before conflict resolution, so server
            // items that already have Outlook counterparts never take part in conflicts.
            NewModifiedDeletedSageItems.DeduplicateInOutlook();
        }

        /// <summary>
        /// Checks with the subscribers of the OnAcceptDeletions event if such a number of deletions is allowed.
        /// </summary>
        /// <param name="aDeletionsCount">Number of Outlook items that are about to be deleted.</param>
        /// <param name="aTotalItemsCount">Total number of Outlook items.</param>
        /// <returns>TRUE if deleting aDeletionsCount Outlook items is allowed.</returns>
        private bool AllowDeletions(int aDeletionsCount, int aTotalItemsCount, SOSF_MappedItemType aItemsType)
        {
            // Zero or negative counts are approved without asking. With no subscribers, deletions
            // are always approved.
            if (aDeletionsCount <= 0)
            {
                return true;
            }
            else if (fOnAcceptDeletions != null)
            {
                return fOnAcceptDeletions(this, new SOSF_AllowDeletionsEventArgs(aDeletionsCount, aTotalItemsCount, aItemsType));
            }
            else
            {
                return true;
            }

        }

        /// <summary>
        /// Fires the OnProgress event with the passed parameter as a stage name, the aStageProgress as a progress value
        /// and with the form to show up, if there are any subscribers.
        /// </summary>
        public void FireOnProgress(string aCurrentStage, int aStageProgress, bool aShowWindow)
        {
            if (fOnProgress != null)
            {
                SageProgressEventArgs vArgs = new SageProgressEventArgs(aCurrentStage, aStageProgress, aShowWindow);
                fOnProgress(this, vArgs);
            }
        }


        public void FireOnProgress(string aCurrentStage, int aIterationNo, int aIterationsCount)
        {
            if (fOnProgress != null)
            {
                // Integer percentage: 3 of 8 gives 300 / 8 = 37. aIterationsCount must not be
                // zero. Callers pass a count taken before iterating over a non-empty collection.
                int vStageProgress = 100 * aIterationNo / aIterationsCount;
                SageProgressEventArgs vArgs = new SageProgressEventArgs(aCurrentStage, vStageProgress, false);
                fOnProgress(this, vArgs);
            }
        }

        /// <summary>
        /// Fires the OnProgress event with the passed parameter as a stage name, the aStageProgress as a progress value
        /// and with no form to show up, if there are any subscribers.
        /// </summary>
        public void FireOnProgress(string aCurrentStage, int aStageProgress)
        {
            try
            {
                // Subscriber exceptions are handled here and not rethrown, unlike in the other two
                // overloads.
                if (fOnProgress != null)
                {
                    SageProgressEventArgs vArgs = new SageProgressEventArgs(aCurrentStage, aStageProgress, false);
                    fOnProgress(this, vArgs);
                }
            }
            catch (System.Exception ex)
            {
                HandleException("MJ923", ex, SageExceptionImportanceLevel.ilMinorError);
            }
        }

        /// <summary>
        /// Logs information about a skipped item into skippeditems.log file.
        /// </summary>
        /// <param name="aItem">Object to be logged</param>
        /// <param name="aCause">Why the item was skipped</param>
        /// <param name="aAction">What the integrator was doing with it</param>
        /// <param name="aSourceMarker">Code marker that should let the user find out on which code level was the exception raised.</param>
        public void LogSkippedItem(SOSF_IntegratedItem aItem, string aCause, string aAction, string aSourceMarker)
        {
            // The counter is never reset in this class, so it accumulates across synchronizations.
            SkippedItemsCount++;
            StringBuilder vStr = new StringBuilder();
            vStr.AppendLine("***Problem gathering data for item***");
            vStr.AppendLine("Logged on:" + DateTime.Now.ToString());
            if (aItem == null)
            {
                vStr.AppendLine("Type: item is not assigned, cannot determine");
                vStr.AppendLine("Action:" + aAction);
                vStr.AppendLine("Cause:" + aCause);
                vStr.AppendLine("Logged at:" + aSourceMarker);
            }
            else
            {
                if (aItem is SOSF_IntegratedAppointment)
                {
                    SOSF_IntegratedAppointment vAppointment = (SOSF_IntegratedAppointment)aItem;
                    // An appointment exception is reported with its original occurrence time as
                    // well as its current start.
                    if (aItem is SOSF_IntegratedRecurringAppointmentException)
                    {
                        SOSF_IntegratedRecurringAppointmentException vException = (SOSF_IntegratedRecurringAppointmentException)aItem;
                        vStr.AppendLine("Type: Recurring appointment exception");
                        vStr.AppendLine("Original date & time: " + vException.OriginalDateTime.ToString());
                    }
                    else if (aItem is SOSF_IntegratedRecurringAppointment)
                    {
                        vStr.AppendLine("Type: Recurring appointment");
                    }
                    else if (aItem is SOSF_IntegratedAppointment)
                    {
                        vStr.AppendLine("Type: Appointment");
                    }
                    vStr.AppendLine("Subject: " + vAppointment.Subject);
                    vStr.AppendLine("Date & time: " + vAppointment.DateTimeFrom.ToString());
                }
                else if (aItem is SOSF_IntegratedTask)
                {
                    SOSF_IntegratedTask vTask = (SOSF_IntegratedTask)aItem;
                    vStr.AppendLine("Type: Task");
                    vStr.AppendLine("Subject: " + vTask.Subject);
                }
                else
                {
                    vStr.AppendLine("Type: Unknown");
                }
                vStr.AppendLine("Action:" + aAction);
                vStr.AppendLine("Server ID:" + aItem.SageServerID.ToString());
                vStr.AppendLine("Outlook unique ID:" + aItem.OutlookUniqueID);
                vStr.AppendLine("Cause:" + aCause);
                vStr.AppendLine("Logged at:" + aSourceMarker);
            }
            // Entries are appended to skippeditems.log in WorkingDirectory. With an empty
            // WorkingDirectory the path depends on how DirCat joins it.
            SageUtilities.AppendToFileLN(SageUtilities.DirCat(WorkingDirectory, "skippeditems.log"), vStr.ToString());
        }

    }

}
