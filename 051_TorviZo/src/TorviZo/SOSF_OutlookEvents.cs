using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Office.Interop.Outlook;
using Redemption;
using Sage.StandaloneUtilities;
using Sage.ExceptionHandling;
using TorviZo;

namespace TorviZo
{
    /// <summary>
    /// This class implements functionality responsible for outlook calendar and task management
    /// </summary>
    class SOSF_OutlookEvents
    {
        /// <summary>
        /// Calendar items in this folder
        /// </summary>
        private Items fCalendarItems = null;
        /// <summary>
        /// Task items in this folder
        /// </summary>
        private Items fTaskItems = null;
        /// <summary>
        /// Deleted items in this folder
        /// </summary>
        private Items fDeletedItemsItems = null;

        public static SageLogger Logger = null;

        /// <summary>
        /// These event handlers have been created for the Sage-side groupware synchronization to enable changes within 
        /// Outlook to be immediately replicated in FensaTec
        /// </summary>
        private MAPIFolder fCalendarFolder = null;
        private MAPIFolder fTasksFolder = null;
        private MAPIFolder fDeletedItemsFolder = null;

        /// <summary>
        /// Sets the outlook unique, meeting id and item id properties  
        /// </summary>
        /// <param name="aItem"></param>
        /// <param name="aOutlookUniqueID"></param>
        /// <returns></returns>
        public static bool UpdateAppointmentUserProperties(AppointmentItem aItem, uint aOutlookUniqueID)
        {
            Logger.Log("MJ1015", "Creating redemption object for calendar item");
            // The ProgID is resolved at run time, so the wrapper class must be registered under
            // this name or GetTypeFromProgID returns null and CreateInstance throws.
            Type redemptionType = Type.GetTypeFromProgID("crmoutlookplugin2.Appointment");
            SafeAppointmentItem redItem = (SafeAppointmentItem)Activator.CreateInstance(redemptionType);
            redItem.Item = aItem;

            // Returns true only when at least one property was added and the item saved; false
            // means both properties already existed.
            return UpdateAppointmentUserProperties(redItem, aOutlookUniqueID);
        }
        /// <summary>
        /// Sets the outlook unique, meeting id and item id properties  
        /// </summary>
        /// <param name="aItem"></param>
        /// <param name="aOutlookUniqueID"></param>
        /// <returns></returns>
        private static bool UpdateAppointmentUserProperties(SafeAppointmentItem aItem, uint aOutlookUniqueID)
        {
            AppointmentItem item = (AppointmentItem)aItem.Item;

            UserProperty userProp = null;
            bool lExisted = true;

            //Only need this because importer does not set meeting id
            Logger.Log("MJ1016", "About to check " + OutlookConstants.UP_MEETING);
            // The meeting id property is only added when the item has recipients; a plain
            // appointment only gets the item id property.
            if (aItem.Recipients.Count > 0)
            {
                userProp = item.UserProperties.Find(OutlookConstants.UP_MEETING, true);
                if (userProp == null)
                {
                    userProp = item.UserProperties.Add(OutlookConstants.UP_MEETING, OlUserPropertyType.olText, true, OlUserPropertyType.olText);
                    userProp.Value = SageOutlookUtilities.GetMeetingId(aItem);
                    lExisted = false;
                }
            }

            Logger.Log("MJ1017", "About to check " + OutlookConstants.UP_ITEMID);
            userProp = item.UserProperties.Find(OutlookConstants.UP_ITEMID, true);
            if (userProp == null)
            {
                userProp = item.UserProperties.Add(OutlookConstants.UP_ITEMID, OlUserPropertyType.olText, true, OlUserPropertyType.olText);
                // A non-zero id from the caller wins; zero means "none given", so the id is
                // derived from the item's own fields instead.
                if (aOutlookUniqueID != 0)
                    userProp.Value = aOutlookUniqueID;
                else
                    userProp.Value = CompileItemId(aItem);
                lExisted = false;
            }
            // The item is saved only when a property was added, so calling this again on an
            // already tagged item does not save it again.
            if (lExisted == false)
            {
                item.Save();
            }
            // Returns true when the item was changed and saved.
            return !lExisted;
        }
        /// <summary>
        /// Update task user properties
        /// </summary>
        /// <param name="aTaskItem"></param>
        /// <param name="aOutlookUniqueID"></param>
        /// <returns></returns>
        public static bool UpdateTaskUserProperties(TaskItem aTaskItem, uint aOutlookUniqueID)
        {
            Logger.Log("MJ987", "Creating redemption object - we have a task item");
            Type redemptionType = Type.GetTypeFromProgID("crmoutlookplugin2.Task");
            SafeTaskItem redTaskItem = (SafeTaskItem)Activator.CreateInstance(redemptionType);
            redTaskItem.Item = aTaskItem;

            return UpdateTaskUserProperties(redTaskItem, aOutlookUniqueID);
        }
        /// <summary>
        /// Update task user properties
        /// </summary>
        /// <param name="aRedTaskItem"></param>
        /// <param name="aOutlookUniqueID"></param>
        /// <returns></returns>
        private static bool UpdateTaskUserProperties(SafeTaskItem aRedTaskItem, uint aOutlookUniqueID)
        {
            bool lNeedsSaving = false;
            TaskItem item = (TaskItem)aRedTaskItem.Item;

            // Tasks only carry the item id property; there is no meeting id for tasks.
            UserProperty lProp = item.UserProperties.Find(OutlookConstants.UP_ITEMID, true);
            if (lProp == null)
            {
                lProp = item.UserProperties.Add(OutlookConstants.UP_ITEMID, OlUserPropertyType.olText, true, OlUserPropertyType.olText);
                if (aOutlookUniqueID != 0)
                    lProp.Value = aOutlookUniqueID;
                else
                    lProp.Value = CompileItemId(aRedTaskItem);
                // The item is saved right away, so the return value reports a save already done,
                // not one still needed.
                item.Save();
                lNeedsSaving = true;
            }
            return lNeedsSaving;
        }
        /// <summary>
        /// This function compiles an unique ID from task properties. We are doing this because otherwise we are not able to find tasks which have been removed from 
        /// Sage, because outlook ReferenceID is lost by Outlook when removing recurrency. If the outlook ReferenceID is lost we need to track it by some other means
        /// </summary>
        /// <param name="aItem"></param>
        /// <returns></returns>
        private static string CompileItemId(SafeTaskItem aItem)
        {
            StringBuilder lSB = new StringBuilder();

            //Body
            TaskItem item = (TaskItem)aItem.Item;
            // Every field uses the same "SUB:" label, so the label adds nothing to telling the
            // fields apart.
            lSB.Append("SUB:'" + item.Subject + "'");
            lSB.Append("SUB:'" + item.Body + "'");
            lSB.Append("SUB:'" + SageUtilities.DateToXML(item.StartDate) + "'");
            lSB.Append("SUB:'" + SageUtilities.DateToXML(item.DueDate) + "'");
            lSB.Append("SUB:'" + item.Importance + "'");
            lSB.Append("SUB:'" + item.Mileage + "'");
            lSB.Append("SUB:'" + SageUtilities.DateToXML(item.ReminderTime) + "'");
            lSB.Append("SUB:'" + item.Sensitivity + "'");
            lSB.Append("SUB:'" + item.TotalWork + "'");
            // The recipient count is read from the wrapper, not from the plain task item.
            lSB.Append("SUB:'" + aItem.Recipients.Count + "'");

            ValroTo.Logger.Log("MJ1079", "Calculating UID for task - CRC string:" + lSB.ToString());

            // The id is a CRC32 of the concatenated fields, so two tasks with identical fields get
            // the same id, and editing any listed field changes the id that would be computed.
            Crc32 lCRC = new Crc32();
            String lResult = lCRC.ComputeChecksum(lSB.ToString().ToCharArray()).ToString();

            ValroTo.Logger.Log("MJ1080", "Calculating UID for task - CRC:" + lResult);

            return lResult;
        }
        /// <summary>
        /// This function compiles an unique ID from appointment properties. We are doing this because otherwise we are not able to find appointments which have been removed from 
        /// Sage, because outlook ReferenceID is lost by Outlook when removing recurrency. If the outlook ReferenceID is lost we need to track it by some other means
        /// </summary>
        /// <param name="aItem"></param>
        /// <returns></returns>
        private static string CompileItemId(SafeAppointmentItem aItem)
        {
            StringBuilder lSB = new StringBuilder();

            //Body
            AppointmentItem item = (AppointmentItem)aItem.Item;
            // Each field has its own label, so an empty value in one field cannot shift text into
            // the next.
            lSB.Append("SUB:'" + item.Subject + "'");
            lSB.Append("BDY:'" + item.Body + "'");
            lSB.Append("STA:'" + SageUtilities.DateToXML(item.Start) + "'");
            lSB.Append("END:'" + SageUtilities.DateToXML(item.End) + "'");
            lSB.Append("ALD:'" + item.AllDayEvent.ToString() + "'");
            // This label ends with "#" and not with a closing quote; changing it changes every id
            // computed from then on, so existing items would no longer match.
            lSB.Append("IMP:'" + item.Importance + "#");
            lSB.Append("REC:'" + item.IsRecurring.ToString() + "'");
            lSB.Append("LOC:'" + item.Location + "'");
            lSB.Append("SEN:'" + item.Sensitivity + "'");

            ValroTo.Logger.Log("MJ1077", "Calculating UID for app - CRC string:" + lSB.ToString());

            Crc32 lCRC = new Crc32();
            // The checksum is returned as its decimal text, which is what UInt32.Parse later reads
            // back from the item id property.
            String lResult = lCRC.ComputeChecksum(lSB.ToString().ToCharArray()).ToString();

            ValroTo.Logger.Log("MJ1078", "Calculating UID for app - CRC:" + lResult);

            return lResult;
        }
        /// <summary>
        /// Searches the calendar items matching the supplied filter for another meeting 
        /// that has the same meeting id or the same outlook unique id
        /// </summary>
        /// <returns></returns>
        private AppointmentItem FindSimilarMeeting(string aFilter, string aMeetingGUID, string aOutlookUniqueId, string aIgnoreEntryID)
        {
            // Only items matching the date filter are searched, so a duplicate outside that window
            // is never found.
            Items lItems = fCalendarFolder.Items.Restrict(aFilter);
            foreach (AppointmentItem item in lItems)
            {
                //This means we are trying to find ourselves
                if (item.EntryID.Equals(aIgnoreEntryID))
                    continue;

                string lMeetingGUID = SageOutlookUtilities.GetPropertyValue(item, OutlookConstants.UP_MEETING);
                // A match on the meeting id is checked first; the item id is only compared when
                // the meeting id differs.
                if (aMeetingGUID.Equals(lMeetingGUID))
                {
                    return item;
                }

                string lOutlookUniqueId = SageOutlookUtilities.GetPropertyValue(item, OutlookConstants.UP_ITEMID);
                // An item whose id property is missing still compares against whatever
                // GetPropertyValue returns for it.
                if (aOutlookUniqueId.Equals(lOutlookUniqueId))
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Checks response status for given object and adds appropriate mapping to list of declined appointments
        /// </summary>
        /// <param name="aItem">Outlook object (either appointment or meeting item)</param>
        private void CheckMeetingResponseStatus(object aItem)
        {
            AppointmentItem lAppointment = null;
            MeetingItem lMeetingItem = null;
            // Anything that is neither an appointment nor a meeting item leaves both locals null
            // and ends in the final else branch.
            if (aItem is AppointmentItem)
            {
                lAppointment = (AppointmentItem)aItem;
            }
            if (aItem is MeetingItem)
            {
                lMeetingItem = (MeetingItem)aItem;
            }

            SafeAppointmentItem lAppItem = null;
            SafeMeetingItem lMeetItem = null;
            Type lType;
            if (lAppointment != null)
            {
                Logger.Log("MJ774", "Creating redemption object - we have a calendar item!");
                lType = Type.GetTypeFromProgID("crmoutlookplugin2.Appointment");
                lAppItem = (SafeAppointmentItem)Activator.CreateInstance(lType);
                lAppItem.Item = lAppointment;
            }
            if (lMeetingItem != null)
            {
                Logger.Log("MJ775", "Creating redemption object -  - we have a meeting item");
                lType = Type.GetTypeFromProgID("crmoutlookplugin2.SafeMeetingItem");
                lMeetItem = (SafeMeetingItem)Activator.CreateInstance(lType);
                lMeetItem.Item = lMeetingItem;
            }

            // Appointments without recipients are not meetings and are skipped.
            if (lAppointment != null && lAppItem.Recipients.Count > 0)
            {
                //We are not creating the object now (using: lAppItem as object),
                //Reasons: Mapper object does not have a skeleton object prepared yet, nor does it have the CommunicationId (simply because we have no knowledge about this meeting in Sage),
                //We are creating response mapping now, and if object actually will be added to Sage - this mapping will be dropped

                Logger.Log("MJ776", "Checking Appointment Response Status - ResponseStatus=" + lAppointment.ResponseStatus);
                if (lAppointment.ResponseStatus == OlResponseStatus.olResponseAccepted)
                {
                    Logger.Log("MJ777", "Dropping object from declined appointments list");
                    OutlookDeclinedItemMapper.Instance().Remove(SageOutlookUtilities.GetMeetingId(lAppItem));
                }
                else if (lAppointment.ResponseStatus == OlResponseStatus.olResponseDeclined)
                {
                    Logger.Log("MJ791", "Adding object to declined appointments list");
                    OutlookDeclinedItemMapper.Instance().Add(new OutlookDeclinedItem(SageOutlookUtilities.GetMeetingId(lAppItem)));
                }
                else
                {
                    Logger.Log("MJ792", "Unknown response status, doing nothing");
                }
            }
            else if (lMeetingItem != null)
            {
                Logger.Log("MJ793", "We have a meeting item");
                OlResponseStatus lRespStatus;
                //The meeting item will throw exception when trying to call GetAssociatedAppointment if it has been canceled
                try
                {
                    // The associated appointment is looked up without adding it to the calendar.
                    lAppointment = lMeetingItem.GetAssociatedAppointment(false);
                    lRespStatus = lAppointment.ResponseStatus;
                    Logger.Log("MJ796", "ResponseStatus=" + lRespStatus);
                }
                catch (Exception ex)
                {
                    lAppointment = null;
                    // When the associated appointment cannot be read, the status is set to
                    // declined, but with the appointment null nothing is added to the declined
                    // list.
                    lRespStatus = OlResponseStatus.olResponseDeclined;
                    Logger.HandleException("MJ810", ex, SageExceptionImportanceLevel.ilMinorError);
                }
                if (lAppointment != null)
                {
                    Logger.Log("MJ795", "Creating redemption object for associated appointment");
                    lType = Type.GetTypeFromProgID("crmoutlookplugin2.Appointment");
                    lAppItem = (SafeAppointmentItem)Activator.CreateInstance(lType);
                    lAppItem.Item = lAppointment;
                    
                    if (lRespStatus == OlResponseStatus.olResponseAccepted)
                    {
                        Logger.Log("MJ797", "Dropping object from declined appointments list");
                        OutlookDeclinedItemMapper.Instance().Remove(SageOutlookUtilities.GetMeetingId(lAppItem));
                    }
                    else if (lRespStatus == OlResponseStatus.olResponseDeclined || lRespStatus == OlResponseStatus.olResponseNone)
                    {
                        Logger.Log("MJ798", "Adding object to declined appointments list");
                        OutlookDeclinedItemMapper.Instance().Add(new OutlookDeclinedItem(SageOutlookUtilities.GetMeetingId(lAppItem)));
                    }
                    //Other options should be gracefuly ignored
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
        /// Called when task item is added
        /// </summary>
        /// <param name="aItem"></param>
        private void OutlookEvent_TaskFolderItemAdd(object aItem)
        {
            try
            {
                TaskItem lTaskItem = null;
                if (aItem is TaskItem)
                {
                    lTaskItem = (TaskItem)aItem;
                }
                if (lTaskItem != null)
                {
                    UpdateTaskUserProperties(lTaskItem, 0);
                }
            }
            catch (Exception ex)
            {
                Logger.HandleException("MJ988", ex, SageExceptionImportanceLevel.ilMinorError);
            }
        }
        /// <summary>
        /// Called when appointment item is added
        /// </summary>
        /// <param name="aItem"></param>
        private void OutlookEvent_CalendarFolderItemAdd(object aItem)
        {
            try
            {
                // Response status is recorded before the item is tagged and checked for
                // duplicates.
                CheckMeetingResponseStatus(aItem);

                AppointmentItem lCalendarItem = null;
                SafeAppointmentItem lAppItem = null;
                if (aItem is AppointmentItem)
                {
                    lCalendarItem = (AppointmentItem)aItem;
                }
                if (lCalendarItem != null)
                {
                    Logger.Log("MJ773", "Creating redemption object - we have a calendar item");
                    Type lType = Type.GetTypeFromProgID("crmoutlookplugin2.Appointment");
                    lAppItem = (SafeAppointmentItem)Activator.CreateInstance(lType);
                    lAppItem.Item = lCalendarItem;

                    // The item is tagged first, so the item id property read for deduping is
                    // already set.
                    UpdateAppointmentUserProperties(lAppItem, 0);

                    //Only interested in meetings
                    if (lAppItem.Recipients.Count <= 0)
                    {
                        Logger.Log("MJ802", "Recipients count <=0, exiting");
                        return;
                    }

                    Logger.Log("MJ803", "Deduping calendar item");

                    string lMeetingGUID = SageOutlookUtilities.GetMeetingId(lAppItem);
                    string lOutlookUniqueId = SageOutlookUtilities.GetPropertyValue(lCalendarItem, OutlookConstants.UP_ITEMID);

                    //Only interested in meetings
                    if (lMeetingGUID.CompareTo("") == 0)
                    {
                        Logger.Log("MJ804", "Cannot get meeting ID");
                        return;
                    }

                    // The window runs from midnight on the start day to midnight on the next day.
                    // For example, a start at 14:30 on the 5th gives a window from 00:00 on the
                    // 5th to 00:00 on the 6th, both ends included.
                    DateTime lStartTime = lCalendarItem.Start.Date;
                    DateTime lEndTime = lStartTime.AddDays(1);
                    
                    // The date and time text comes from ToShortDateString and ToShortTimeString,
                    // so the filter uses the current culture's format.
                    string lFilter = "[Start] >= \"" + lCalendarItem.Start.Date.ToShortDateString() + " " + lCalendarItem.Start.Date.ToShortTimeString() + "\""
                        + " and [Start] <= \"" + lEndTime.Date.ToShortDateString() + " " + lEndTime.Date.ToShortTimeString() + "\" ";

                    AppointmentItem lFoundItem = FindSimilarMeeting(lFilter, lMeetingGUID, lOutlookUniqueId, lCalendarItem.EntryID);
                    Logger.Log("MJ805", "Similar item found:" + (lFoundItem != null));

                    // When a duplicate exists, the mapping now points at the new item and then the
                    // old one is deleted. This order keeps the CRM record mapped even if the
                    // delete fails.
                    if (lFoundItem != null)
                    {
                        OutlookSageMappedItem lMapping = OutlookIntegratorIDMapper.Instance().FindUsingOutlookEntryID(lFoundItem.EntryID);
                        if (lMapping != null)
                        {
                            Logger.LogF("MJ806", "Found item created by sync: replacing EntryID=" + lMapping.OutlookEntryID + " with " + lCalendarItem.EntryID
                                + " for server ID=" + lMapping.SageServerID);

                            lMapping.OutlookMeetingID = lMeetingGUID;
                            // UInt32.Parse throws if the item id holds text that is not a number.
                            // The exception is caught below, and the mapping is left partly
                            // changed but not saved.
                            lMapping.OutlookUniqueID = UInt32.Parse(lOutlookUniqueId);
                            lMapping.OutlookEntryID = lCalendarItem.EntryID;

                            // Setting OutlookEntryID above already moved the mapping to its new
                            // key, and that move saved the file. This call saves it again with the
                            // last changed fields.
                            OutlookIntegratorIDMapper.Instance().Save();

                            //and now we can delete the found item
                            lFoundItem.Delete();
                        }
                        else
                        {
                            Logger.Log("MJ807", "Mapping not found for the item");
                        }
                    }
                    else
                    {
                        OutlookSageMappedItem lMapping = OutlookIntegratorIDMapper.Instance().FindUsingOutlookMeetingID(lMeetingGUID);
                        // When no duplicate is found but a mapping for this meeting points at
                        // another entry id, the entry id has changed and the mapping follows it.
                        if (lMapping != null && lMapping.OutlookEntryID.Equals(lCalendarItem.EntryID) == false)
                        {
                            Logger.LogF("MJ812", "Meeting entry id has changed: replacing EntryID=" + lMapping.OutlookEntryID + " with " + lCalendarItem.EntryID
                                + " for comm_communicationid=" + lMapping.SageServerID);

                            lMapping.OutlookMeetingID = lMeetingGUID;
                            lMapping.OutlookUniqueID = UInt32.Parse(lOutlookUniqueId);
                            lMapping.OutlookEntryID = lCalendarItem.EntryID;

                            OutlookIntegratorIDMapper.Instance().Save();
                        }
                        else
                        {
                            Logger.Log("MJ813", "Mapping not found for the item");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.HandleException("MJ811", ex, SageExceptionImportanceLevel.ilMinorError);
            }
        }
        /// <summary>
        /// This function will be called when item is about to be sent (appointment, or meeting request)
        /// </summary>
        /// <param name="aItem"></param>
        void OutlookEvent_ItemSend(object aItem, ref bool aCancel)
        {
            try
            {
                // Sending an item and moving an item to deleted items both run the same response
                // check.
                CheckMeetingResponseStatus(aItem);
            }
            catch (Exception ex)
            {
                Logger.HandleException("MJ815", ex, SageExceptionImportanceLevel.ilMinorError);
            }
        }
        /// <summary>
        /// This function will be called when item is deleted
        /// </summary>
        /// <param name="aItem">Outlook item</param>
        void OutlookEvent_DeletedItemsFolderItemAdd(object aItem)
        {
            try
            {
                CheckMeetingResponseStatus(aItem);
            }
            catch (Exception ex)
            {
                Logger.HandleException("MJ816", ex, SageExceptionImportanceLevel.ilMinorError);
            }
        }
    }
}
