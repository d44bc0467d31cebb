/*
 * Mirrors one Outlook calendar appointment as a syncable item: it copies fields, organizer and
 * attendees out of an AppointmentItem, writes them back, and builds canonical strings that feed
 * CRC32 change and conflict checks. Reading runs ReadFromOutlook, then ReadFromAppointmentItem,
 * which loads attendees before setting Organizer so the setter's duplicate check sees them. Saving
 * runs SaveInOutlook, which writes common properties, then diffs attendees, then writes user
 * properties, then calls ReadModifiedPropertiesFromOutlook to pick up IDs Outlook assigned, and
 * finally updates the ID mapper. Lookup falls back from entry ID to the unique-ID and meeting-ID
 * user properties, then to subject and start. Recipients is shared state: the Organizer setter
 * appends to it and both CRC builders sort it in place.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Office.Interop.Outlook;
using Redemption;
using Sage.Utilities;
using Sage.ExceptionHandling;
using System.Collections;
using System.Threading;

namespace Sage.OtlSyncFramework
{
    /// <summary>
    /// Info from an Outlook Appointment Item 
    /// </summary> 
    public class SOSF_IntegratedAppointment : SOSF_IntegratedItem
    {
        /// <summary>
        /// Stored value of the coresponding Outlook appointment OlMeetingID
        /// </summary>
        public string OutlookMeetingID = "";
        /// <summary>
        /// Is the appointment in Outlook recurrent?
        /// </summary>
        public bool OwnerIsRecurrent = false;
        /// <summary>
        /// Was the meeting declined by the meeting owner? 
        /// </summary>
        public bool Declined = false;
        /// <summary>
        /// Appointment start time Outlook
        /// </summary>
        public DateTime DateTimeFrom = DateTime.MinValue;
        /// <summary>
        /// Appointment end time Outlook
        /// </summary>
        public DateTime DateTimeTo = DateTime.MinValue;
        /// <summary>
        /// Appointment Subject Outlook
        /// </summary>
        public string Subject = "";
        /// <summary>
        /// Appointment Body Outlook
        /// </summary>
        public string Body = "";
        /// <summary>
        /// Appointment Importance level Outlook
        /// </summary>
        public OlImportance ImportanceLevel = OlImportance.olImportanceNormal;
        /// <summary>
        /// Appointment Sensitivity string Outlook
        /// </summary>
        public OlSensitivity Sensitivity = OlSensitivity.olNormal;
        /// <summary>
        /// The organizer email address used for setting up the appointment.
        /// </summary>
        private string fOrganizer = "";
        /// <summary>
        /// Reminder minutes before appointment start Outlook
        /// </summary>
        public int Reminder = 0;
        /// <summary>
        /// Is the reminder on? Outlook
        /// </summary>
        public bool ReminderOn = false;
        /// <summary>
        /// True if appointment is all day. Outlook
        /// </summary>
        public bool AllDayEvent = false;
        /// <summary>
        /// List of recipients
        /// </summary>
        public SOSF_AttendeesList Recipients = new SOSF_AttendeesList();

        /// <summary>
        /// Set mapper
        /// </summary>
        /// <param name="aMapper">Value to be set</param>
        protected override void SetMapper(SOSF_MappedItem aMapper)
        {
            // The base call must run first because it is what sets fMapper; the meeting ID is then
            // copied from the mapper so that a later FindAppointmentInOutlook can search by it.
            base.SetMapper(aMapper);
            if(fMapper != null)
            {
                OutlookMeetingID = fMapper.OutlookMeetingID;
            }
        }
        /// <summary>
        /// Gets the Organizer (the person who sets the appointment)
        /// </summary>
        public string Organizer
        {
            get
            {
                return fOrganizer;
            }
            set
            {
                // Lower-casing keeps organizer comparisons stable. Assigning null throws here, and
                // every assignment may also append the organizer to Recipients as a side effect.
                fOrganizer = value.ToLower();
                IncludeOrganizerInAttendees();
            }
        }
        /// <summary>
        /// Find OrganizerAddress
        /// </summary>
        private string ReadOrganizerFromAppointmentItem(AppointmentItem aAppointment)
        {
            SOSF_OutlookIntegrator.Logger.Log("MJ857", "Reading organizer from Outlook");
            // Outlook's own Organizer value is kept as the fallback result when Redemption reports
            // no sender.
            string organizer = aAppointment.Organizer;
            SOSF_OutlookIntegrator.Logger.Log("MJ858", "Outlook initial value:" + organizer);
            // The COM object is created from its ProgID only to obtain its runtime type. Activator
            // then builds the instance that is actually used as a SafeMailItem wrapping the
            // appointment.
            Type t = Microsoft.VisualBasic.Interaction.CreateObject("crmoutlookplugin2.Mail").GetType();
            SafeMailItem m = (SafeMailItem)Activator.CreateInstance(t);
            m.Item = aAppointment;
            SOSF_OutlookIntegrator.Logger.Log("MJ859", "Redemption item created");
            if (m.Sender != null)
            {
                // The MAPI address type "EX" marks an Exchange address, so the SMTP form comes
                // from the PR_EMAIL field. Any other type takes SenderEmailAddress as it is.
                if (m.Sender.Fields[SageOtlConstants.PR_ADDRTYPE].Equals("EX"))
                {
                    SOSF_OutlookIntegrator.Logger.Log("MJ860", "Got EX address");
                    organizer = m.Sender.Fields[SageOtlConstants.PR_EMAIL].ToString();
                }
                else
                {
                    SOSF_OutlookIntegrator.Logger.Log("MJ861", "Got SMTP address");
                    organizer = m.SenderEmailAddress;
                }
            }
            else
            {
                SOSF_OutlookIntegrator.Logger.Log("MJ862", "Redemption.Sender is null!");
            }
            SOSF_OutlookIntegrator.Logger.Log("MJ863", "Resolved address:" + organizer);
            return organizer;
        }
        /// <summary>
        /// Read the appointment attendees
        /// </summary>
        private void ReadAttendeesFromAppointmentItem(AppointmentItem aAppointment)
        {
            SOSF_OutlookIntegrator.Logger.Log("MJ864", "Reading attendees");
            MAPIUtils mapiUtils = new Redemption.MAPIUtilsClass();
            SOSF_OutlookIntegrator.Logger.Log("MJ865", "Redemption MAPIUtils object created");
            try
            {
                string sAddr;
                // Each recipient has its own try/catch, so one recipient that cannot be read is
                // logged as a minor error and the loop goes on to the rest. Attendees are appended
                // to Recipients, which is not cleared first.
                foreach (Microsoft.Office.Interop.Outlook.Recipient recipient in aAppointment.Recipients)
                {
                    try
                    {
                        SOSF_OutlookIntegrator.Logger.Log("MJ866", "Loop entry: recipient name:" + recipient.Name);
                        sAddr = TorviVex.GetEmailAddressForRecipient(recipient, SOSF_OutlookIntegrator.Logger);
                        // An empty string from TorviVex.GetEmailAddressForRecipient means no
                        // address was resolved, so that recipient is skipped and not stored as a
                        // blank attendee.
                        if (!sAddr.Equals(""))
                        {
                            SOSF_OutlookIntegrator.Logger.Log("MJ873", "Adding recipient to list:'" + sAddr + "', " + recipient.MeetingResponseStatus);
                            Recipients.Add(new SOSF_Attendee(sAddr, recipient.MeetingResponseStatus));
                        }
                        else
                        {
                            SOSF_OutlookIntegrator.Logger.Log("MJ823", "Cannot read SMTP email address");
                        }
                    }
                    catch (System.Exception e)
                    {
                        SOSF_OutlookIntegrator.Logger.HandleException("MJ824", e, SageExceptionImportanceLevel.ilMinorError);
                    }
                }

            }
            finally
            {
                // Cleanup runs in finally, so it happens even if enumerating the recipient
                // collection itself throws.
                SOSF_OutlookIntegrator.Logger.Log("MJ874", "Cleaning up Redemption MAPI Utils");
                mapiUtils.Cleanup();
            }
        }
        /// <summary>
        /// Synchronize the recipients into the Outlook appointment
        /// </summary> 
        protected void SaveAttendeesInOutlook(AppointmentItem aAppointmentItem)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML38", "SaveAppointmentAttendeesInOutlook - Begin");
            // The status read here, before any recipient changes, is what both meeting-status
            // checks at the end compare against.
            OlMeetingStatus lMeetingStatus = aAppointmentItem.MeetingStatus;
            ArrayList recip = new ArrayList();
            //Synching recipients: copy addresses into recip array
            foreach (SOSF_Attendee recipient in Recipients)
                recip.Add(recipient.EmailAddress);
            //Synching recipients: search for unneeded and then delete them
            int i;
            Recipient pRecipient;
            string s;
            // The loop walks the 1-based Outlook collection backwards so that Remove(i) does not
            // shift the indexes still to be visited. A kept address is taken out of recip, so
            // afterwards recip holds only the addresses still to add. Example: local [a,b] and
            // Outlook [a,c]: c is removed, a is kept, recip becomes [b], and b is added below.
            for (i = aAppointmentItem.Recipients.Count; i >= 1; i--)
            {
                pRecipient = aAppointmentItem.Recipients[i];
                s = TorviVex.GetEmailAddressForRecipient(pRecipient, SOSF_OutlookIntegrator.Logger);
                // Recipients whose address cannot be resolved are removed as well. recip.Remove
                // drops only the first match, so an address listed twice locally but present once
                // in Outlook is added again.
                if ((s.Equals("")) || (recip.IndexOf(s) == -1))
                    aAppointmentItem.Recipients.Remove(i);
                else
                    recip.Remove(s);
            }
            //Synching recipients: add the new ones which are in recip
            foreach (Object sAddress in recip)
            {
                s = (string)sAddress;
                // The current user's own address is never added as a recipient, and neither is an
                // empty string. The organizer entry that IncludeOrganizerInAttendees put into
                // Recipients is added like any other address.
                if ((!s.Equals("")) && (!s.Equals(SOSF_OutlookIntegrator.Instance().CurrentUserEmailAddress)))
                {
                    pRecipient = aAppointmentItem.Recipients.Add(s);
                    pRecipient.Type = (int)OlMeetingRecipientType.olRequired;
                    pRecipient.TrackingStatus = OlTrackingStatus.olTrackingNone;
                    pRecipient.Resolve();
                }
            }
            // Any remaining Outlook recipient turns the item into a meeting. The next check can
            // then switch it back to a non-meeting when the local list has at most one entry, for
            // example only the organizer, unless the status read at entry was already non-meeting.
            if ((aAppointmentItem.Recipients.Count > 0) && (lMeetingStatus != OlMeetingStatus.olMeeting))
                aAppointmentItem.MeetingStatus = OlMeetingStatus.olMeeting;
            if ((Recipients.Count <= 1) && (lMeetingStatus != OlMeetingStatus.olNonMeeting))
                aAppointmentItem.MeetingStatus = OlMeetingStatus.olNonMeeting;
            SOSF_OutlookIntegrator.Logger.Log("MML39", "SaveAppointmentAttendeesInOutlook - End");
        }

        /// <summary>
        /// Makes sure that the organizer is included in the recipients. 
        /// Might be in the case when organizing a meeting on behalf of a delegate.
        /// </summary>
        private void IncludeOrganizerInAttendees()
        {
            // Values without "@" are not treated as email addresses and are never added. This
            // holds for example when Redemption reports no sender and only Outlook's display value
            // was kept.
            if (Organizer.Contains("@"))
            {
                bool include = false;
                //Check that it's already in.
                foreach (SOSF_Attendee attendee in Recipients)
                {
                    // The comparison ignores case on both sides, because attendee addresses may
                    // not have been lower-cased the way Organizer is.
                    if (attendee.EmailAddress.ToLower() == Organizer.ToLower())
                    {
                        include = true;
                        break;
                    }
                }
                //If it's not, include it with a status of organized.
                if(!include)
                {
                    // Marking the entry olResponseOrganized separates it from invited attendees in
                    // the CRC strings and in ToString.
                    SOSF_Attendee organizerAsRecipient = new SOSF_Attendee(Organizer, OlResponseStatus.olResponseOrganized);
                    Recipients.Add(organizerAsRecipient);
                    SOSF_OutlookIntegrator.Logger.Log("MJ875", "Organizer added to recipients list");
                }
            }
        }
        /// <summary>
        /// Setup yourself reading from an appointmentItem
        /// </summary>
        internal virtual void ReadFromAppointmentItem(AppointmentItem aAppointment)
        {
            SOSF_OutlookIntegrator.Logger.Log("MJ876", "Reading appointment from Outlook item:" + aAppointment.Subject);
            OutlookEntryID = aAppointment.EntryID;
            DateTimeFrom = aAppointment.Start;
            DateTimeTo = aAppointment.End;
            Subject = SageUtilities.Null2String(aAppointment.Subject);
            Body = SageUtilities.Null2String(aAppointment.Body);
            ImportanceLevel = aAppointment.Importance;
            Sensitivity = aAppointment.Sensitivity;
            // Any recurrence property value other than the string "0" counts as recurrent.
            OwnerIsRecurrent = TorviVex.GetMapiPropertyValue(aAppointment.MAPIOBJECT, SageOtlConstants.PR_RECURRENCETYPE_GUID, SageOtlConstants.PR_RECURRENCETYPE, "0") != "0";
            // Attendees must be read before Organizer is assigned on the next line; otherwise the
            // setter would not find the organizer in the list and could add it a second time.
            ReadAttendeesFromAppointmentItem(aAppointment);
            Organizer = ReadOrganizerFromAppointmentItem(aAppointment);
            Reminder = aAppointment.ReminderMinutesBeforeStart;
            ReminderOn = aAppointment.ReminderSet;
            AllDayEvent = aAppointment.AllDayEvent;
            ModificationDate = aAppointment.LastModificationTime;
            UserProperty oUserProperty;
            // The unique ID is taken from the user property only while none is known. uint.Parse
            // throws if the stored value is not a non-negative integer.
            if (OutlookUniqueID == 0)
            {
                oUserProperty = aAppointment.UserProperties.Find(SageOtlConstants.UP_ITEMID, true);
                if (oUserProperty != null)
                {
                    OutlookUniqueID = uint.Parse(oUserProperty.Value.ToString());
                }
            }
            // The meeting ID is filled in the same way, and only when SetMapper or an earlier read
            // has not already set it.
            if (OutlookMeetingID.Equals(""))
            {
                oUserProperty = aAppointment.UserProperties.Find(SageOtlConstants.UP_MEETING, true);
                if (oUserProperty != null)
                {
                    OutlookMeetingID = oUserProperty.Value.ToString();
                }
            }
        }

        /// <summary>
        /// Builds the string of the fields that are relevant when analizing a conflict 
        /// </summary>
        public override StringBuilder CRC32StringForConflicts()
        {
            StringBuilder oSB = new System.Text.StringBuilder();
            // The digits-only, second-precision format keeps the string independent of culture, so
            // the same times always give the same CRC.
            oSB.Append("from:" + DateTimeFrom.ToString("ddMMyyyyHHmmss"));
            oSB.Append("to:" + DateTimeTo.ToString("ddMMyyyyHHmmss"));
            oSB.Append("subj:" + Subject);
            oSB.Append("body:" + Body);
            oSB.Append("imp_lvl:" + ImportanceLevel);
            oSB.Append("sesiv:" + Sensitivity);
            oSB.Append("remind_on:" + SageUtilities.BoolToXML(ReminderOn));
            // Reminder minutes are included only while the reminder is on, so changing the minutes
            // of a disabled reminder does not count as a conflict.
            if (ReminderOn)
            {
                oSB.Append("remind:" + Reminder);
            }
            oSB.Append("att:");
            // Sorting in place makes the result independent of attendee order, but it also
            // reorders Recipients for every later reader.
            Recipients.Sort();
            foreach (SOSF_Attendee attendee in Recipients)
            {
                // This is the only difference from CRC32String: each attendee contributes its
                // conflict-specific string instead of its full CRC string.
                oSB.Append(attendee.CRC32StringForConflicts());
            }
            return oSB;
        }
        /// <summary>
        /// Compute the crc32 value of the thing we wish to download
        /// </summary>
        /// <returns>String not cointaining undependend fields</returns>
        public override StringBuilder CRC32String()
        {
            StringBuilder oSB = new System.Text.StringBuilder();
            // The fields and order are the same as in CRC32StringForConflicts, so the two strings
            // differ only in the per-attendee part.
            oSB.Append("from:" + DateTimeFrom.ToString("ddMMyyyyHHmmss"));
            oSB.Append("to:" + DateTimeTo.ToString("ddMMyyyyHHmmss"));
            oSB.Append("subj:" + Subject);
            oSB.Append("body:" + Body);
            oSB.Append("imp_lvl:" + ImportanceLevel);
            oSB.Append("sesiv:" + Sensitivity);
            oSB.Append("remind_on:" + SageUtilities.BoolToXML(ReminderOn));
            if (ReminderOn)
            {
                oSB.Append("remind:" + Reminder);
            }
            oSB.Append("att:");
            Recipients.Sort();
            foreach (SOSF_Attendee attendee in Recipients)
            {
                oSB.Append(attendee.CRC32String());
            }
            return oSB;
        }
        /// <summary>
        /// Find the matching appointment item in Outlook by entry ID, unique ID, meeting ID or else by subject and start time
        /// </summary> 
        protected AppointmentItem FindAppointmentInOutlook()
        {
            AppointmentItem oAppointment = null;
            // The mapper lookup only decides whether the entry-ID search is tried. The later
            // fallbacks run whatever it returns.
            Mapper = SOSF_OutlookIntegrator.IDMapper.FindUsingServerID(this.SageServerID, SOSF_MappedItemType.mitApp);
            if (Mapper != null)
            {
                oAppointment = (AppointmentItem)FindOutlookItemUsingOutlookEntryID(OutlookEntryID, SOSF_OutlookIntegrator.Instance().CalendarFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
            }
            // A zero unique ID means none is known, so the user-property search is skipped.
            if (oAppointment == null && OutlookUniqueID != 0)
            {
                oAppointment = (AppointmentItem)FindOutlookItemUsingCondition(String.Format("[{0}]='{1}'", SageOtlConstants.UP_ITEMID, OutlookUniqueID), SOSF_OutlookIntegrator.Instance().CalendarFolder);
            }
            if (oAppointment == null && OutlookMeetingID != null && OutlookMeetingID != "")
            {
                oAppointment = (AppointmentItem)FindOutlookItemUsingCondition(String.Format("[{0}]='{1}'", SageOtlConstants.UP_MEETING, OutlookMeetingID), SOSF_OutlookIntegrator.Instance().CalendarFolder);
            }
            if (oAppointment == null)
            {
                StringBuilder oSB = new StringBuilder();
                // Embedded double quotes are doubled for the filter syntax. For example, the
                // subject Say "hi" becomes [Subject] = "Say ""hi""".
                oSB.Append("[Subject] = \"" + Subject.Trim().Replace("\"", "\"\"") + "\"");
                // The start condition is added only when the start lies less than 1000 days in the
                // past or in the future. Older items are matched on subject alone. The start is
                // written with the current culture's short date pattern plus HH:mm, so seconds are
                // ignored.
                if ((DateTime.Now.Subtract(DateTimeFrom)) < new TimeSpan(1000, 0, 0, 0))
                    oSB.Append(" and [Start] = \"" + DateTimeFrom.ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm") + "\"");
                oAppointment = (AppointmentItem)FindOutlookItemUsingCondition(oSB.ToString(), SOSF_OutlookIntegrator.Instance().CalendarFolder);
            }
            return oAppointment;
        }
        /// <summary>
        /// Find if there is a matching Outlook item. If it does find it, take over its entry ID.
        /// </summary>
        public override bool DeduplicateInOutlook()
        {
            bool found = false;
            AppointmentItem oAppointment = FindAppointmentInOutlook();
            if (oAppointment != null)
            {
                // Taking over the entry ID makes a later SaveInOutlook update the found item
                // instead of creating a duplicate.
                OutlookEntryID = oAppointment.EntryID;
                found = true;
            }
            return found;
        }
        /// <summary>
        /// Check if the item exists in Outlook by its EntryID and read its properties.
        /// </summary>
        public override void ReadFromOutlook()
        {
            base.ReadFromOutlook();
            AppointmentItem oAppointmentItem = (AppointmentItem)FindOutlookItemUsingOutlookEntryID(OutlookEntryID, SOSF_OutlookIntegrator.Instance().CalendarFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
            if (oAppointmentItem == null)
            {
                // A missing item is raised as a major error and not returned silently, so callers
                // never work with fields that were left unread.
                throw new SageAdvException("Object not found for entry ID = '" + OutlookEntryID + "'", "MJ878", SageExceptionImportanceLevel.ilMajorError, false);
            }
            ReadFromAppointmentItem(oAppointmentItem);
        }
        /// <summary>
        /// Add a custom property to an AppointmentItem Outlook item
        /// </summary> 
        public bool AddUserPropertyToCalendarItem(Microsoft.Office.Interop.Outlook.AppointmentItem aAppointmentItem, String aPropertyName, string aPropertyValue, Microsoft.Office.Interop.Outlook.OlUserPropertyType aPropertyType)
        {
            bool bResultOk = false;
            try
            {
                Microsoft.Office.Interop.Outlook.UserProperties oAppUserProps = aAppointmentItem.UserProperties;
                Microsoft.Office.Interop.Outlook.UserProperty oAppCustomProp;
                // An existing property of that name is reused and only a missing one is created,
                // so repeated calls overwrite the value and do not pile up duplicates. The item is
                // not saved here.
                oAppCustomProp = oAppUserProps.Find(aPropertyName, true);
                if (oAppCustomProp == null) oAppCustomProp = oAppUserProps.Add(aPropertyName, aPropertyType);
                oAppCustomProp.Value = aPropertyValue;
                bResultOk = true;
            }
            catch (System.Exception e)
            {
                // Any failure is logged and reported only through the false return value.
                SOSF_OutlookIntegrator.Logger.HandleException("MML31", e);
            }
            return bResultOk;
        }

        protected virtual void SaveCommonProperties(AppointmentItem aAppointmentItem)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML36", "Setup common data - Begin");
            if (aAppointmentItem != null)
            {
                aAppointmentItem.Start = DateTimeFrom;
                aAppointmentItem.End = DateTimeTo;
                aAppointmentItem.Subject = Subject;
                aAppointmentItem.Body = Body;
                aAppointmentItem.Importance = ImportanceLevel;
                // Sensitivity is changed only in two directions. A local Normal lowers an Outlook
                // Private or Confidential item to Normal, and a local Private raises a Normal or
                // Personal item to Private. Local Personal or Confidential values are never
                // written, so local Normal against Outlook Personal leaves Personal in place.
                if (Sensitivity == OlSensitivity.olNormal)
                {
                    if ((aAppointmentItem.Sensitivity == OlSensitivity.olPrivate) || (aAppointmentItem.Sensitivity == OlSensitivity.olConfidential))
                        aAppointmentItem.Sensitivity = Sensitivity;
                }
                else
                    if (Sensitivity == OlSensitivity.olPrivate)
                {
                    if ((aAppointmentItem.Sensitivity == OlSensitivity.olNormal) || (aAppointmentItem.Sensitivity == OlSensitivity.olPersonal))
                        aAppointmentItem.Sensitivity = Sensitivity;
                }
                aAppointmentItem.ReminderMinutesBeforeStart = Reminder;
                aAppointmentItem.ReminderSet = ReminderOn;
                aAppointmentItem.AllDayEvent = AllDayEvent;
            }
            SOSF_OutlookIntegrator.Logger.Log("MML37", "Setup common data - End");
        }

        protected virtual bool ReadModifiedPropertiesFromOutlook(AppointmentItem aAppointmentItem)
        {
            bool bModified = false;
            UserProperty oUserProperty;
            SOSF_OutlookIntegrator.Logger.Log("MML41", "ReadModifiedPropertiesFromOutlook()->Setting appointment after save - Begin");
            // Each ID is compared before it is overwritten, so the result is true if Outlook
            // assigned or changed the entry ID, the unique ID or the meeting ID while saving.
            bModified = bModified || (OutlookEntryID != aAppointmentItem.EntryID);
            OutlookEntryID = aAppointmentItem.EntryID;
            oUserProperty = aAppointmentItem.UserProperties.Find(SageOtlConstants.UP_ITEMID, true);
            if (oUserProperty != null)
            {
                // The property value is parsed twice, for the comparison and for the assignment,
                // and a non-numeric value throws at the first parse.
                bModified = bModified || (OutlookUniqueID != uint.Parse(oUserProperty.Value.ToString()));
                OutlookUniqueID = uint.Parse(oUserProperty.Value.ToString());
            }
            oUserProperty = aAppointmentItem.UserProperties.Find(SageOtlConstants.UP_MEETING, true);
            if (oUserProperty != null)
            {
                bModified = bModified || (! OutlookMeetingID.Equals(oUserProperty.Value.ToString()));
                OutlookMeetingID = oUserProperty.Value.ToString();
            }
            SOSF_OutlookIntegrator.Logger.Log("MML42", "ReadModifiedPropertiesFromOutlook()->Setting appointment after save - End");
            return bModified;
        }

        /// <summary>
        /// Save in Outlook a calendar object/meeting corresponding to the local one. If not found create it.
        /// </summary>
        public override bool SaveInOutlook()
        {
            bool bResultOk = false;
            // A null result is allowed here: the overload below then creates a new appointment, or
            // does nothing if the item is marked deleted.
            AppointmentItem oAppointment = (AppointmentItem)FindOutlookItemUsingOutlookEntryID(OutlookEntryID, SOSF_OutlookIntegrator.Instance().CalendarFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
            SOSF_OutlookIntegrator.Logger.Log("MML33", "SaveInOutlook()->Item found:" + (oAppointment != null).ToString());
            bResultOk = SaveInOutlook(oAppointment);
            // The mapper is updated only after a successful save. A deleted item loses its
            // mapping, and any other item stores its current IDs.
            if (bResultOk)
            {
                if (Deleted)
                    RemoveItemFromMapper();
                else
                {
                    SaveItemInMapper();
                }
            }
            return bResultOk;
        }
        /// <summary>
        /// Save attributes in AppointmentItem aAppointmentItem
        /// </summary>
        public virtual bool SaveInOutlook(AppointmentItem aAppointmentItem)
        {
            return SaveInOutlook(aAppointmentItem, false);
        }
        /// <summary>
        /// Save attributes in AppointmentItem aAppointmentItem
        /// </summary>
        public virtual bool SaveInOutlook(AppointmentItem aAppointmentItem, bool aIsException)
        {
            bool bResultOk = true;
            try
            {
                if (Deleted)
                {
                    if (aAppointmentItem != null)
                        aAppointmentItem.Delete();
                }
                else
                {
                    // A recurring Outlook item that is not being saved as an exception is deleted
                    // and rebuilt as a new single appointment, so its recurrence pattern is lost.
                    if ((aAppointmentItem != null) && (!aIsException) && aAppointmentItem.IsRecurring)
                    {
                        aAppointmentItem.Delete();
                        aAppointmentItem = null;
                    }
                    // Creating a new Outlook item always marks the local item as modified.
                    this.Modified = this.Modified || (aAppointmentItem == null);
                    if (aAppointmentItem == null)
                        aAppointmentItem = (AppointmentItem)SOSF_OutlookIntegrator.Instance().CalendarFolder.Items.Add(OlItemType.olAppointmentItem);
                    // The order matters: attendees are synced after the common fields, and user
                    // properties come last, just before the IDs are read back.
                    SaveCommonProperties(aAppointmentItem);
                    SaveAttendeesInOutlook(aAppointmentItem);
                    // The explicit Save runs only when UpdateAppointmentUserProperties returns
                    // false.
                    if (!SOSF_OutlookEvents.UpdateAppointmentUserProperties(aAppointmentItem, OutlookUniqueID))
                    {
                        SOSF_OutlookIntegrator.Logger.Log("MML40", "SaveInOutlook()->Saving appointment");
                        aAppointmentItem.Save();
                    }
                    // IDs are read back after the save so that the mapper update in
                    // SaveInOutlook() stores what Outlook assigned. The flag is combined with OR
                    // so an earlier modification is not lost.
                    this.Modified = ReadModifiedPropertiesFromOutlook(aAppointmentItem) || this.Modified;
                }
            }
            catch (System.Exception e)
            {
                // Any exception turns into a false result after a minor-error log. Changes already
                // applied to the Outlook item before the failure are not undone.
                bResultOk = false;
                SOSF_OutlookIntegrator.Logger.HandleException("MML72", e, SageExceptionImportanceLevel.ilMinorError);
            }
            return bResultOk;
        }

        public override String ToString()
        {
            StringBuilder oSB = new StringBuilder();
            oSB.Append("TYPE:SageIntegratedAppointment;");
            oSB.Append(base.ToString());
            oSB.Append(";From:" + DateTimeFrom);
            oSB.Append(";To:" + DateTimeTo);
            oSB.Append(";Subject:" + Subject);
            // The body is passed through SageUtilities.Cut with a limit of 100, which keeps log
            // lines short.
            oSB.Append(";Body(100):" + SageUtilities.Cut(Body, 100));
            oSB.Append(";Organizer:" + this.Organizer);
            oSB.Append(";RECIPENTS:Count:" + Recipients.Count);
            // Each attendee is written through its own ToString, and the count comes first so
            // truncated output can still be checked.
            foreach (SOSF_Attendee oAttendee in Recipients)
            {
                oSB.Append(";RECIPIENT:" + oAttendee);
            }
            oSB.Append("ENDTYPE:SageIntegratedAppointment;");
            return oSB.ToString();
        }
    }
}
