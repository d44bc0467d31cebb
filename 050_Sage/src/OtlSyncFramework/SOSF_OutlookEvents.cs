/*
 * Listens to Outlook item events and stamps new calendar, task and contact items with custom user
 * properties: an item identifier and, for appointments with recipients, a meeting identifier.
 * Items handled here are wrapped in a Redemption safe item, created from a COM ProgID, and the
 * property helpers read through that wrapper. When no identifier is supplied, one is computed as a
 * CRC32 of the item's field values rendered as text. Calendar additions, sends and Deleted Items
 * additions also update a shared declined-meeting list from the item's response status. Calendar
 * additions with recipients are also matched against existing meetings, so that the shared sync
 * mapping list points at the entry that remains. The static Logger is set by the constructor, so
 * an instance must exist before the public static helpers are called.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Serialization;
using Outlook = Microsoft.Office.Interop.Outlook;
using Office = Microsoft.Office.Core;

namespace Sage.OtlSyncFramework
{
    internal class SOSF_OutlookEvents
    {
        private Outlook.Items fCalendarItems = null;
        private Outlook.Items fTaskItems = null;
        private Outlook.Items fContactItems = null;
        private Outlook.Items fDeletedItemsItems = null;

        /// <summary>
        /// Shared by every instance and by the static helpers. Each construction replaces it. Until
        /// the first construction it is null, so calling the static Update*UserProperties methods
        /// before then throws NullReferenceException.
        /// </summary>
        public static Sage.Utilities.SageLogger Logger = null;
        /// <summary>
        /// Kept because FindSimilarMeeting searches this folder's items when deduplicating a newly
        /// added meeting.
        /// </summary>
        private Outlook.MAPIFolder fCalendarFolder = null;
        private Outlook.MAPIFolder fTasksFolder = null;
        private Outlook.MAPIFolder fContactsFolder = null;
        /// <summary>
        /// Not passed in by the caller like the other folders; the constructor resolves it from the
        /// MAPI namespace's default folders.
        /// </summary>
        private Outlook.MAPIFolder fDeletedItemsFolder = null;

        /// <summary>
        /// Hooks the handlers to Outlook: items added to the calendar, tasks, contacts and Deleted
        /// Items folders, and items being sent.
        /// </summary>
        public SOSF_OutlookEvents(Outlook.Application aApplication, Sage.Utilities.SageLogger aLogger,
            Outlook.MAPIFolder aCalendarFolder, Outlook.MAPIFolder aTasksFolder, Outlook.MAPIFolder aContactsFolder)
        {
            Logger = aLogger;
            fCalendarFolder = aCalendarFolder;
            fTasksFolder = aTasksFolder;
            fContactsFolder = aContactsFolder;
            // GetNamespace("MAPI") is the namespace Outlook exposes for its stores, and
            // olFolderDeletedItems selects the default Deleted Items folder there.
            fDeletedItemsFolder = aApplication.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems);
            // The Items objects are kept in fields: Outlook stops raising events for an Items
            // object that has been garbage collected.
            fCalendarItems = fCalendarFolder.Items;
            fTaskItems = fTasksFolder.Items;
            fContactItems = fContactsFolder.Items;
            fDeletedItemsItems = fDeletedItemsFolder.Items;
            fCalendarItems.ItemAdd += new Outlook.ItemsEvents_ItemAddEventHandler(OutlookEvent_CalendarFolderItemAdd);
            fTaskItems.ItemAdd += new Outlook.ItemsEvents_ItemAddEventHandler(OutlookEvent_TaskFolderItemAdd);
            fContactItems.ItemAdd += new Outlook.ItemsEvents_ItemAddEventHandler(OutlookEvent_ContactFolderItemAdd);
            fDeletedItemsItems.ItemAdd += new Outlook.ItemsEvents_ItemAddEventHandler(OutlookEvent_DeletedItemsFolderItemAdd);
            // ItemSend is an application-wide event, so every outgoing item, not only those in the
            // three folders above, reaches CheckMeetingResponseStatus.
            aApplication.ItemSend += new Outlook.ApplicationEvents_11_ItemSendEventHandler(OutlookEvent_ItemSend);
        }

        /// <summary>
        /// Entry point for callers holding a plain Outlook appointment: it wraps the appointment in
        /// a Redemption object and delegates. It returns true when a missing property was added and
        /// the item saved. Passing 0 as aOutlookUniqueID asks for the item ID to be computed from
        /// the appointment's fields.
        /// </summary>
        public static bool UpdateAppointmentUserProperties(Outlook.AppointmentItem aItem, uint aOutlookUniqueID)
      {
         Logger.Log("MJ1015", "Creating redemption object for calendar item");
         // CreateObject with the ProgID is used only to learn the runtime COM type; Activator then
         // builds the instance that is actually used.
         Type missSafeAppointmentItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Appointment").GetType();
         Redemption.SafeAppointmentItem missSafeAppointmentItem = (Redemption.SafeAppointmentItem)Activator.CreateInstance(missSafeAppointmentItemType);
         missSafeAppointmentItem.Item = aItem;
         return UpdateAppointmentUserProperties(missSafeAppointmentItem, aOutlookUniqueID);
      }

        /// <summary>
        /// Adds whichever of the meeting and item ID properties is absent and never overwrites an
        /// existing value. 'created' starts true and drops to false once any property is added, so
        /// the single Save runs only when something changed, and the method then returns true. An
        /// appointment that already has both properties returns false and is not saved.
        /// </summary>
        private static bool UpdateAppointmentUserProperties(Redemption.SafeAppointmentItem aItem, uint aOutlookUniqueID)
      {
         Outlook.AppointmentItem item = (Outlook.AppointmentItem)aItem.Item;
         Outlook.UserProperty missUserProperty = null;
         bool created = true;

         Logger.Log("MJ1016", "About to check " + Sage.Utilities.SageOtlConstants.UP_MEETING);

         // Only appointments with recipients get a meeting ID; an appointment without attendees
         // carries the item ID alone.
         if (aItem.Recipients.Count > 0)
         {
            missUserProperty = item.UserProperties.Find(Sage.Utilities.SageOtlConstants.UP_MEETING, true);
            if (missUserProperty == null)
            {
               // The third argument, true, also adds the property to the folder's fields, besides
               // adding it to the item.
               missUserProperty = item.UserProperties.Add(Sage.Utilities.SageOtlConstants.UP_MEETING, Outlook.OlUserPropertyType.olText, true, Outlook.OlUserPropertyType.olText);
               missUserProperty.Value = Sage.Utilities.TorviVex.GetMeetingId(aItem);
               created = false;
            }
         }

         Logger.Log("MJ1017", "About to check " + Sage.Utilities.SageOtlConstants.UP_ITEMID);
         missUserProperty = item.UserProperties.Find(Sage.Utilities.SageOtlConstants.UP_ITEMID, true);
         if (missUserProperty == null)
         {
            missUserProperty = item.UserProperties.Add(Sage.Utilities.SageOtlConstants.UP_ITEMID, Outlook.OlUserPropertyType.olText, true, Outlook.OlUserPropertyType.olText);
            // A non-zero caller-supplied ID wins. 0 means compute one: for example, 0 stores the
            // CRC text from CompileItemId, while 12345 is stored as given.
            if (aOutlookUniqueID != 0)
               missUserProperty.Value = aOutlookUniqueID;
            else
               missUserProperty.Value = CompileItemId(aItem);
            created = false;
         }

         if (!created)
            item.Save();
         return !created;
      }

        /// <summary>
        /// Task counterpart of UpdateAppointmentUserProperties. It wraps the task in the Redemption
        /// task object built from its ProgID and delegates; 0 again means compute the ID.
        /// </summary>
        public static bool UpdateTaskUserProperties(Outlook.TaskItem aTaskItem, uint aOutlookUniqueID)
      {
         Logger.Log("MJ987", "Creating redemption object - we have a task item");
         Type missSafeTaskItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Task").GetType();
         Redemption.SafeTaskItem missSafeTaskItem = (Redemption.SafeTaskItem)Activator.CreateInstance(missSafeTaskItemType);
         missSafeTaskItem.Item = aTaskItem;
         return UpdateTaskUserProperties(missSafeTaskItem, aOutlookUniqueID);
      }

        /// <summary>
        /// Tasks get only the item ID property. The method returns true only when the property was
        /// missing; it is then added, filled and saved immediately. An existing value is left
        /// untouched and nothing is saved.
        /// </summary>
        private static bool UpdateTaskUserProperties(Redemption.SafeTaskItem aRedTaskItem, uint aOutlookUniqueID)
      {
         bool created = false;
         Outlook.TaskItem aTaskItem = (Outlook.TaskItem)aRedTaskItem.Item;

         Outlook.UserProperty missUserProperty = aTaskItem.UserProperties.Find(Sage.Utilities.SageOtlConstants.UP_ITEMID, true);
         if (missUserProperty == null)
         {
            missUserProperty = aTaskItem.UserProperties.Add(Sage.Utilities.SageOtlConstants.UP_ITEMID, Outlook.OlUserPropertyType.olText, true, Outlook.OlUserPropertyType.olText);
            if (aOutlookUniqueID != 0)
               missUserProperty.Value = aOutlookUniqueID;
            else
               missUserProperty.Value = CompileItemId(aRedTaskItem);
            aTaskItem.Save();
            created = true;
         }
         return created;
      }

        /// <summary>
        /// Builds a text fingerprint from the task's subject, body, dates, importance, mileage,
        /// reminder, sensitivity, total work and recipient count, and returns the fingerprint's
        /// CRC32 as text. A change in any of these fields, including adding a recipient, gives a
        /// different ID.
        /// </summary>
        private static string CompileItemId(Redemption.SafeTaskItem aItem)
        {
            StringBuilder sb = new StringBuilder();

            Outlook.TaskItem objTaskItem = (Outlook.TaskItem)aItem.Item;
            sb.Append("SUB:'" + objTaskItem.Subject + "'");
            sb.Append("SUB:'" + objTaskItem.Body + "'");
            sb.Append("SUB:'" + Sage.Utilities.SageUtilities.DateToXML(objTaskItem.StartDate) + "'");
            sb.Append("SUB:'" + Sage.Utilities.SageUtilities.DateToXML(objTaskItem.DueDate) + "'");
            sb.Append("SUB:'" + objTaskItem.Importance + "'");
            sb.Append("SUB:'" + objTaskItem.Mileage + "'");

            sb.Append("SUB:'" + Sage.Utilities.SageUtilities.DateToXML(objTaskItem.ReminderTime) + "'");
            sb.Append("SUB:'" + objTaskItem.Sensitivity + "'");
            sb.Append("SUB:'" + objTaskItem.TotalWork + "'");
            sb.Append("SUB:'" + aItem.Recipients.Count + "'");

            // Logs through SOSF_OutlookIntegrator's logger, not this class's static Logger, so it
            // does not depend on an instance having been constructed.
            SOSF_OutlookIntegrator.Logger.Log("MJ1079", "Calculating UID for task - CRC string:" + sb.ToString());
            Sage.Utilities.SageCrc32 aSageCrc32 = new Sage.Utilities.SageCrc32();
            string crc = aSageCrc32.ComputeChecksum(sb.ToString().ToCharArray()).ToString();

            SOSF_OutlookIntegrator.Logger.Log("MJ1080", "Calculating UID for task - CRC:" + crc);
            return crc;
        }

        /// <summary>
        /// Fingerprint of the subject, body, start, end, all-day flag, importance, recurrence flag,
        /// location and sensitivity, returned as its CRC32 in text form. Two appointments equal in
        /// all of these get the same ID, and that is what lets FindSimilarMeeting match a copy by
        /// item ID.
        /// </summary>
        private static string CompileItemId(Redemption.SafeAppointmentItem aItem)
        {
            StringBuilder sb = new StringBuilder();

            Outlook.AppointmentItem objAppointmentItem = (Outlook.AppointmentItem)aItem.Item;
            sb.Append("SUB:'" + objAppointmentItem.Subject + "'");
            sb.Append("BDY:'" + objAppointmentItem.Body + "'");
            sb.Append("STA:'" + Sage.Utilities.SageUtilities.DateToXML(objAppointmentItem.Start) + "'");
            sb.Append("END:'" + Sage.Utilities.SageUtilities.DateToXML(objAppointmentItem.End) + "'");
            sb.Append("ALD:'" + objAppointmentItem.AllDayEvent.ToString() + "'");
            sb.Append("IMP:'" + objAppointmentItem.Importance + '#');
            sb.Append("REC:'" + objAppointmentItem.IsRecurring.ToString() + "'");
            sb.Append("LOC:'" + objAppointmentItem.Location + "'");
            sb.Append("SEN:'" + objAppointmentItem.Sensitivity + "'");

            SOSF_OutlookIntegrator.Logger.Log("MJ1077", "Calculating UID for app - CRC string:" + sb.ToString());
            Sage.Utilities.SageCrc32 aSageCrc32 = new Sage.Utilities.SageCrc32();
            string crc = aSageCrc32.ComputeChecksum(sb.ToString().ToCharArray()).ToString();

            SOSF_OutlookIntegrator.Logger.Log("MJ1078", "Calculating UID for app - CRC:" + crc);
            return crc;
        }

        /// <summary>
        /// Returns the first calendar item that passes the Restrict filter, is not the
        /// aIgnoreEntryID item, and has either a meeting property equal to aMeetingGUID or an item
        /// ID property equal to aOutlookUniqueId. It returns null if there is none. The meeting ID
        /// is tested before the item ID on each item, and the order of the Restrict results decides
        /// the winner when several items match.
        /// </summary>
        private Outlook._AppointmentItem FindSimilarMeeting(string aFilter, string aMeetingGUID, string aOutlookUniqueId, string aIgnoreEntryID)
        {
            Outlook.Items items = fCalendarFolder.Items.Restrict(aFilter);

            // The foreach casts each result to AppointmentItem, so a non-appointment item in the
            // range throws InvalidCastException, which reaches the calling event handler's catch.
            foreach (Outlook.AppointmentItem item in items)
            {
                // Skipping the item being processed stops it from matching its own properties.
                if (item.EntryID.Equals(aIgnoreEntryID))
                {
                    continue;
                }
                string missMeetingId = Sage.Utilities.TorviVex.GetPropertyValue(item, Sage.Utilities.SageOtlConstants.UP_MEETING);
                if (aMeetingGUID.Equals(missMeetingId))
                {
                    return item;
                }

                string missOutlookUniqueId = Sage.Utilities.TorviVex.GetPropertyValue(item, Sage.Utilities.SageOtlConstants.UP_ITEMID);
                if (aOutlookUniqueId.Equals(missOutlookUniqueId))
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Keeps SOSF_OutlookDeclinedItemMapper's list in step with an item's response status,
        /// keyed by meeting ID. Appointments are read directly. Meeting items are resolved to their
        /// associated appointment. Any other object only produces the final log line.
        /// </summary>
        private void CheckMeetingResponseStatus(Object aItem)
        {
            Outlook.AppointmentItem objItem = null;
            Outlook.MeetingItem objMeetingItem = null;
            // Each recognised type gets its own Redemption wrapper below; the wrapper supplies
            // recipient counts and the meeting ID lookup.
            if (aItem is Outlook.AppointmentItem)
            {
                objItem = (Outlook.AppointmentItem)aItem;
            }
            if (aItem is Outlook.MeetingItem)
            {
                objMeetingItem = (Outlook.MeetingItem)aItem;
            }

            Redemption.SafeAppointmentItem aSafeAppointmentItem = null;
            Redemption.SafeMeetingItem aSafeMeetingItem = null;

            Type missSafeItemType;

            if (objItem != null)
            {
                Logger.Log("MJ774", "Creating redemption object - we have a calendar item!");
                missSafeItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Appointment").GetType();
                aSafeAppointmentItem = (Redemption.SafeAppointmentItem)Activator.CreateInstance(missSafeItemType);
                aSafeAppointmentItem.Item = objItem;
            }
            if (objMeetingItem != null)
            {
                Logger.Log("MJ775", "Creating redemption object -  - we have a meeting item");
                missSafeItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.SafeMeetingItem").GetType();
                aSafeMeetingItem = (Redemption.SafeMeetingItem)Activator.CreateInstance(missSafeItemType);
                aSafeMeetingItem.Item = objMeetingItem;
            }

            // The appointment branch needs at least one recipient. An appointment with none skips
            // the meeting branch, because objMeetingItem is null for it, and ends in the final
            // else.
            if ((objItem != null) && (aSafeAppointmentItem.Recipients.Count > 0))
            {
                Logger.Log("MJ776", "Checking Appointment Response Status - ResponseStatus=" + objItem.ResponseStatus);

                // Accepted removes the meeting ID from the declined list and declined adds it;
                // tentative, none and any other status leave the list unchanged.
                if (objItem.ResponseStatus == Outlook.OlResponseStatus.olResponseAccepted)
                {
                    Logger.Log("MJ777", "Dropping object from declined appointments list");
                    SOSF_OutlookDeclinedItemMapper.Instance().Remove(Sage.Utilities.TorviVex.GetMeetingId(aSafeAppointmentItem));
                }
                else if (objItem.ResponseStatus == Outlook.OlResponseStatus.olResponseDeclined)
                {
                    Logger.Log("MJ791", "Adding object to declined appointments list");
                    SOSF_OutlookDeclinedItem aOutlookDeclinedItem = new SOSF_OutlookDeclinedItem(Sage.Utilities.TorviVex.GetMeetingId(aSafeAppointmentItem));
                    SOSF_OutlookDeclinedItemMapper.Instance().Add(aOutlookDeclinedItem);
                }
                else
                {
                    Logger.Log("MJ792", "Unknown response status, doing nothing");
                }
            }
            else if (objMeetingItem != null)
            {
                Logger.Log("MJ793", "We have a meeting item");

                Outlook.OlResponseStatus aResponseStatus;
                try
                {
                    // false tells Outlook not to create the appointment if it is missing. A null
                    // result makes the ResponseStatus read throw, which takes the catch path.
                    objItem = objMeetingItem.GetAssociatedAppointment(false);
                    aResponseStatus = objItem.ResponseStatus;
                    Logger.Log("MJ796", "ResponseStatus=" + aResponseStatus);
                }
                catch(Exception e)
                {
                    // On failure objItem is cleared, so the declined status assigned here never
                    // reaches the list; only the MJ799 log follows.
                    objItem = null;
                    aResponseStatus = Outlook.OlResponseStatus.olResponseDeclined;
                    Logger.HandleException("MJ810", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
                }

                if (objItem != null)
                {
                    Logger.Log("MJ795", "Creating redemption object for associated appointment");
                    missSafeItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Appointment").GetType();
                    aSafeAppointmentItem = (Redemption.SafeAppointmentItem)Activator.CreateInstance(missSafeItemType);
                    aSafeAppointmentItem.Item = objItem;
                    if (aResponseStatus == Outlook.OlResponseStatus.olResponseAccepted)
                    {
                        Logger.Log("MJ797", "Dropping object from declined appointments list");
                        SOSF_OutlookDeclinedItemMapper.Instance().Remove(Sage.Utilities.TorviVex.GetMeetingId(aSafeAppointmentItem));
                    }
                    else if ((aResponseStatus == Outlook.OlResponseStatus.olResponseDeclined) || (aResponseStatus == Outlook.OlResponseStatus.olResponseNone))
                    {
                        Logger.Log("MJ798", "Adding object to declined appointments list");
                        SOSF_OutlookDeclinedItem aOutlookDeclinedItem = new SOSF_OutlookDeclinedItem(Sage.Utilities.TorviVex.GetMeetingId(aSafeAppointmentItem));
                        SOSF_OutlookDeclinedItemMapper.Instance().Add(aOutlookDeclinedItem);
                    }
                }
                else
                {
                    Logger.Log("MJ799", "Problem getting calendaritem from meetingitem");
                }
            }
            else
            {
                Logger.Log("MJ801", "Not a calendar item or only one recipient");
            }
        }

        /// <summary>
        /// Non-task items are ignored. Any exception is logged as a minor error, so nothing
        /// propagates back into Outlook's event dispatch.
        /// </summary>
        private void OutlookEvent_TaskFolderItemAdd(object aItem)
        {
            try
            {
                Outlook.TaskItem aTaskItem = null;
                if (aItem is Outlook.TaskItem)
                {
                    aTaskItem = (Outlook.TaskItem)aItem;
                }
                if (aTaskItem != null)
                {
                    SOSF_OutlookEvents.UpdateTaskUserProperties(aTaskItem, 0);
                }
            }
            catch (Exception e)
            {
                SOSF_OutlookEvents.Logger.HandleException("MJ988", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
            }
        }
        /// <summary>
        /// Same pattern for contacts: only ContactItem objects get the item ID property, and
        /// failures are logged as minor errors.
        /// </summary>
        private void OutlookEvent_ContactFolderItemAdd(object aItem)
        {
            try
            {
                Outlook.ContactItem aContactItem = null;
                if (aItem is Outlook.ContactItem)
                {
                    aContactItem = (Outlook.ContactItem)aItem;
                }
                if (aContactItem != null)
                {
                    SOSF_OutlookEvents.UpdateContactUserProperties(aContactItem, 0);
                }
            }
            catch (Exception e)
            {
                SOSF_OutlookEvents.Logger.HandleException("MML118", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
            }
        }

        /// <summary>
        /// Handles a calendar addition in a fixed order: response-status tracking, then wrapping,
        /// property stamping and, for appointments with recipients, deduplication. One catch covers
        /// every step, so a failure anywhere skips the steps after it.
        /// </summary>
        private void OutlookEvent_CalendarFolderItemAdd(object aItem)
        {
            try
            {
                CheckMeetingResponseStatus(aItem);

                Outlook.AppointmentItem objAppointmentItem = null;
                Redemption.SafeAppointmentItem aSafeAppointmentItem = null;
                if (aItem is Outlook.AppointmentItem)
                {
                    objAppointmentItem = (Outlook.AppointmentItem)aItem;
                }
                if (objAppointmentItem != null)
                {
                    Logger.Log("MJ773", "Creating redemption object - we have a calendar item");
                    Type missSafeAppointmentItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Appointment").GetType();
                    aSafeAppointmentItem = (Redemption.SafeAppointmentItem)Activator.CreateInstance(missSafeAppointmentItemType);
                    aSafeAppointmentItem.Item = objAppointmentItem;
                    // Must run before aOUID is read below, so the UP_ITEMID property exists; on a
                    // new item the computed CRC becomes aOUID.
                    SOSF_OutlookEvents.UpdateAppointmentUserProperties(aSafeAppointmentItem, 0);
                    if (aSafeAppointmentItem.Recipients.Count > 0)
                    {
                        Logger.Log("MJ803", "Deduping calendar item");
                        string aMeetingGUID = Sage.Utilities.TorviVex.GetMeetingId(aSafeAppointmentItem);
                        string aOUID = Sage.Utilities.TorviVex.GetPropertyValue(objAppointmentItem, Sage.Utilities.SageOtlConstants.UP_ITEMID);
                        // An empty meeting ID ends processing with no deduplication.
                        if (aMeetingGUID.CompareTo("") == 0)
                        {
                            Logger.Log("MJ804", "Cannot get meeting ID");
                            return;
                        }
                        // A non-recurring item whose MAPI recurrence-type property is not "0" (the
                        // fallback passed when the property cannot be read) is treated as an
                        // exception occurrence. Every other item goes through normal
                        // deduplication.
                        if ((objAppointmentItem.IsRecurring == false) && (Sage.Utilities.TorviVex.GetMapiPropertyValue(objAppointmentItem.MAPIOBJECT, Sage.Utilities.SageOtlConstants.PR_RECURRENCETYPE_GUID, Sage.Utilities.SageOtlConstants.PR_RECURRENCETYPE, "0") != "0"))
                        {
                            this.DedupeCalendarExceptionItem(objAppointmentItem, aMeetingGUID, aOUID);
                            // Save is needed here because DedupeCalendarExceptionItem only changes
                            // property values in memory.
                            objAppointmentItem.Save();
                        }
                        else
                        {
                            this.DedupeCalendarItem(objAppointmentItem, aMeetingGUID, aOUID);
                        }

                    }
                    else
                    {
                        Logger.Log("MJ802", "Recipients count <=0, exiting");
                    }
                }
            }
            catch (Exception e)
            {
                Logger.HandleException("MJ811", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
            }
        }

        /// <summary>
        /// Gives the item fresh values for both identifier properties: a new GUID and a random
        /// non-negative integer. They then differ from the values the item arrived with. Each
        /// property is changed only if it already exists, and the caller is responsible for saving.
        /// </summary>
        private void DedupeCalendarExceptionItem(Outlook.AppointmentItem aCalendarItem, string aMeetingGUID, string aOUID)
        {
            Logger.Log("MJ1130", "About to generate random " + Sage.Utilities.SageOtlConstants.UP_MEETING);
            Outlook.UserProperty missUP = aCalendarItem.UserProperties.Find(Sage.Utilities.SageOtlConstants.UP_MEETING, true);
            if (missUP != null)
            {
                missUP.Value = Guid.NewGuid().ToString();
            }

            Logger.Log("MJ1131", "About to generate random " + Sage.Utilities.SageOtlConstants.UP_ITEMID);
            missUP = aCalendarItem.UserProperties.Find(Sage.Utilities.SageOtlConstants.UP_ITEMID, true);
            if (missUP != null)
            {
                // Random.Next returns a value from 0 to int.MaxValue - 1, so the text is always
                // something uint.Parse in DedupeCalendarItem accepts.
                missUP.Value = new Random().Next().ToString();
            }

        }
        /// <summary>
        /// Looks for another calendar item on the same day that shares the meeting ID or item ID.
        /// If one is found and the sync mapping list knows it, the mapping is repointed to the new
        /// item and the old item is deleted, leaving one copy. If none is found but a mapping
        /// exists for the meeting ID under a different EntryID, that mapping is repointed and
        /// nothing is deleted.
        /// </summary>
        private void DedupeCalendarItem(Outlook.AppointmentItem aCalendarItem, string aMeetingGUID, string aOUID)
        {
            DateTime missStartDate = aCalendarItem.Start.Date;
            DateTime missEndDate = missStartDate.AddDays(1);
            // The window runs from midnight of the start day to midnight of the next day, both
            // ends inclusive, written in the current culture's short date and time formats. For
            // example, an item starting at 14:30 on day D gives [Start] >= D 00:00 and [Start] <=
            // D+1 00:00, so an item starting exactly at the next midnight also falls in the
            // window.
            string missWhereClause =
                @"[Start] >= """ + aCalendarItem.Start.Date.ToShortDateString() + " " + aCalendarItem.Start.Date.ToShortTimeString() +
                @""" and [Start] <= """ + missEndDate.Date.ToShortDateString() + " " + missEndDate.Date.ToShortTimeString() + @""" ";
            Outlook._AppointmentItem missOldItem = FindSimilarMeeting(missWhereClause, aMeetingGUID, aOUID, aCalendarItem.EntryID);
            Logger.Log("MJ805", "Similar item found:" + (missOldItem != null).ToString());

            if (missOldItem != null)
            {
                SOSF_MappedItem aMapping = SOSF_MappedItemsList.Instance().FindUsingOutlookEntryID(missOldItem.EntryID);

                if (aMapping != null)
                {
                    Logger.LogF("MJ806", "Found item created by sync: replacing EntryID=" + aMapping.OutlookEntryID + " with " + aCalendarItem.EntryID + " for server ID=" + aMapping.SageServerID);

                    aMapping.OutlookMeetingID = aMeetingGUID;
                    // uint.Parse throws FormatException when the item ID text is not an unsigned
                    // number. This happens before the list is saved or the old item is deleted,
                    // and the ItemAdd handler's catch logs it.
                    aMapping.OutlookUniqueID = uint.Parse(aOUID);
                    aMapping.OutlookEntryID = aCalendarItem.EntryID;
                    // The mapping is saved before the old item is deleted, so if Delete fails the
                    // saved mapping already points at the new item.
                    SOSF_MappedItemsList.Instance().Save();

                    missOldItem.Delete();
                }
                else
                {
                    Logger.Log("MJ807", "Mapping not found for the item");
                }
            }
            else
            {
                SOSF_MappedItem aMapping = SOSF_MappedItemsList.Instance().FindUsingOutlookMeetingID(aMeetingGUID);

                // Only a changed EntryID triggers an update; a mapping that already points at this
                // item falls through to the MJ813 log.
                if ((aMapping != null) && (aMapping.OutlookEntryID.Equals(aCalendarItem.EntryID) == false))
                {
                    Logger.LogF("MJ812", "Meeting entry id has changed: replacing EntryID=" + aMapping.OutlookEntryID + " with " + aCalendarItem.EntryID + " for comm_communicationid=" + aMapping.SageServerID);

                    aMapping.OutlookMeetingID = aMeetingGUID;
                    aMapping.OutlookUniqueID = uint.Parse(aOUID);
                    aMapping.OutlookEntryID = aCalendarItem.EntryID;
                    SOSF_MappedItemsList.Instance().Save();
                }
                else
                {
                    Logger.Log("MJ813", "Mapping not found for the item");
                }
            }
        }

        /// <summary>
        /// aCancel is never set, so sending always goes ahead; a failed status check is only
        /// logged.
        /// </summary>
        private void OutlookEvent_ItemSend(Object aItem, ref bool aCancel)
        {
            try
            {
                CheckMeetingResponseStatus(aItem);
            }
            catch (Exception e)
            {
                Logger.HandleException("MJ815", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
            }
        }
         /// <summary>
         /// Items moved into Deleted Items get the same response-status check as sent items, with
         /// errors logged as minor.
         /// </summary>
         private void OutlookEvent_DeletedItemsFolderItemAdd(Object aItem)
        {
            try
            {
                CheckMeetingResponseStatus(aItem);
            }
            catch (Exception e)
            {
                Logger.HandleException("MJ816", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
            }
        }

        /// <summary>
        /// Contact counterpart of the other public Update methods. It wraps the contact in the
        /// Redemption contact object built from its ProgID; 0 asks for a computed ID.
        /// </summary>
        public static bool UpdateContactUserProperties(Outlook.ContactItem aContactItem, uint aOutlookUniqueID)
      {
         Logger.Log("MML101", "Creating redemption object - we have a contact item");
         Type missSafeContactItemType = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Contact").GetType();
         Redemption.SafeContactItem missSafeContactItem = (Redemption.SafeContactItem)Activator.CreateInstance(missSafeContactItemType);
         missSafeContactItem.Item = aContactItem;
         return UpdateContactUserProperties(missSafeContactItem, aOutlookUniqueID);
      }

        /// <summary>
        /// Adds only the item ID property, and only when it is missing; the contact is then saved
        /// and true returned. An existing value is never changed.
        /// </summary>
        private static bool UpdateContactUserProperties(Redemption.SafeContactItem aRedContactItem, uint aOutlookUniqueID)
      {
         bool created = false;
         Outlook.ContactItem aContactItem = (Outlook.ContactItem)aRedContactItem.Item;

         Outlook.UserProperty missUserProperty = aContactItem.UserProperties.Find(Sage.Utilities.SageOtlConstants.UP_ITEMID, true);
         if (missUserProperty == null)
         {
            missUserProperty = aContactItem.UserProperties.Add(Sage.Utilities.SageOtlConstants.UP_ITEMID, Outlook.OlUserPropertyType.olText, true, Outlook.OlUserPropertyType.olText);
            if (aOutlookUniqueID != 0)
               missUserProperty.Value = aOutlookUniqueID;
            else
               missUserProperty.Value = CompileItemId(aRedContactItem);
            aContactItem.Save();
            created = true;
         }
         return created;
      }

        /// <summary>
        /// Fingerprint of the contact's name, email, title, company, business address and phone
        /// fields, plus the current local time to the millisecond, returned as its CRC32 in text
        /// form. Because of the timestamp, two contacts with identical fields get different IDs
        /// unless they are computed within the same millisecond, and the same contact gives a new
        /// value on each call.
        /// </summary>
        private static string CompileItemId(Redemption.SafeContactItem aItem)
        {
            StringBuilder sb = new StringBuilder();

            Outlook.ContactItem objContactItem = (Outlook.ContactItem)aItem.Item;
            sb.Append("FirstName:'" + objContactItem.FirstName + "'");
            sb.Append("MiddleName:'" + objContactItem.MiddleName + "'");
            sb.Append("LastName:'" + objContactItem.LastName + "'");
            sb.Append("Suffix:'" + objContactItem.Suffix + "'");
            sb.Append("Department:'" + objContactItem.Department + "'");
            sb.Append("Email1Address:'" + objContactItem.Email1Address + "'");
            sb.Append("Title:'" + objContactItem.Title + "'");
            sb.Append("JobTitle:'" + objContactItem.JobTitle + "'");
            sb.Append("WebPage:'" + objContactItem.WebPage + "'");
            sb.Append("CompanyName:'" + objContactItem.CompanyName + "'");
            sb.Append("BusinessAddressStreet:'" + objContactItem.BusinessAddressStreet + "'");
            sb.Append("BusinessAddressCity:'" + objContactItem.BusinessAddressCity + "'");
            sb.Append("BusinessAddressState:'" + objContactItem.BusinessAddressState + "'");
            sb.Append("BusinessAddressPostalCode:'" + objContactItem.BusinessAddressPostalCode + "'");
            sb.Append("BusinessAddressCountry:'" + objContactItem.BusinessAddressCountry + "'");
            sb.Append("BusinessFaxNumber:'" + objContactItem.BusinessFaxNumber + "'");
            sb.Append("BusinessTelephoneNumber:'" + objContactItem.BusinessTelephoneNumber + "'");
            sb.Append("HomeTelephoneNumber:'" + objContactItem.HomeTelephoneNumber + "'");
            sb.Append("MobileTelephoneNumber:'" + objContactItem.MobileTelephoneNumber + "'");
            sb.Append("CurrentTimeStamp:" + DateTime.Now.ToString("yyyy-MM-dd- hh:mm:ss:fff"));

            SOSF_OutlookIntegrator.Logger.Log("MML102", "Calculating UID for contact - CRC string:" + sb.ToString());
            Sage.Utilities.SageCrc32 aSageCrc32 = new Sage.Utilities.SageCrc32();
            string crc = aSageCrc32.ComputeChecksum(sb.ToString().ToCharArray()).ToString();

            SOSF_OutlookIntegrator.Logger.Log("MML103", "Calculating UID for contact - CRC:" + crc);
            return crc;
        }
    }
}
