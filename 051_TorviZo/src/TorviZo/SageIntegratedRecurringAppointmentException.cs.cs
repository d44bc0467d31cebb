using System;
using System.Text;
using Microsoft.Office.Interop.Outlook;

namespace TorviZo
{
    /// <summary>
    /// Exception of the recurring appointment
    /// </summary>
    public class SageIntegratedRecurringAppointmentException : SageIntegratedAppointment
    {
        /// <summary>
        /// Reference to the recurring appointment of which this object is an exception
        /// </summary>
        private SageIntegratedRecurringAppointment fOwner;
        /// <summary>
        /// MinValue stands for "not read yet". The getter still adds the owner's start time to it.
        /// </summary>
        private DateTime fOriginalDateTime = DateTime.MinValue;
        private string fForcedOrganizerSMTP;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="aOwner">Recurring appointment of which this item is an exception</param>
        public SageIntegratedRecurringAppointmentException(SageIntegratedRecurringAppointment aOwner)
        {
            // The organizer of the series is captured when the object is built. Read methods then
            // force it onto each exception.
            fForcedOrganizerSMTP = aOwner.Organizer;
            fOwner = aOwner;
        }

        /// <summary>
        /// Date / Time of the original appointment - Date same as the exception, but time is the same as the owner appointment
        /// </summary>
        public DateTime OriginalDateTime
        {
            get
            {
                // Only the date of the stored value is used. Outlook exceptions are matched to
                // occurrences by this combined value, so it depends on the owner's DateTimeFrom
                // being read first.
                return fOriginalDateTime.Date + fOwner.DateTimeFrom.TimeOfDay;
            }
            set
            {
                fOriginalDateTime = value;
            }
        }

        /// <summary>
        /// Method read the exception item from Outlook
        /// </summary>
        /// <param name="aException">Outlook exception item</param>
        internal void ReadFromExceptionItem(Microsoft.Office.Interop.Outlook.Exception aException)
        {
            ValroTo.Logger.Log("MJ903","Reading exception item from Outlook");
            // A deleted exception has no readable appointment item, so only the flags are read for
            // it.
            if (!aException.Deleted)
            {
                ReadFromAppointmentItem(aException.AppointmentItem);
                // Exceptions always report the organizer of the series, even when Outlook gives a
                // different one.
                if (string.Compare(Organizer, fForcedOrganizerSMTP, true) != 0)
                {
                    Organizer = fForcedOrganizerSMTP;
                }
            }
            Deleted = aException.Deleted;
            OriginalDateTime = aException.OriginalDate;
        }

        protected override void SaveCommonProperties(AppointmentItem aAppointmentItem)
        {
            ValroTo.Logger.Log("MML60", "Setup common data - Begin");
            if (aAppointmentItem != null)
            {
                aAppointmentItem.Start = DateTimeFrom;
                aAppointmentItem.End = DateTimeTo;
                aAppointmentItem.Subject = Subject;
                aAppointmentItem.Body = Body;
                aAppointmentItem.Importance = ImportanceLevel;
                aAppointmentItem.ReminderMinutesBeforeStart = Reminder;
                aAppointmentItem.ReminderSet = ReminderOn;
                // Unlike the series, an exception may set AllDayEvent back to false.
                aAppointmentItem.AllDayEvent = IsAllDayevent(DateTimeFrom, DateTimeTo);

            }
            ValroTo.Logger.Log("MML61", "Setup common data - End");
        }
        /// <summary>
        /// string representation
        /// </summary>
        public override string ToString()
        {
            return "TYPE:SageIntegratedRecurringAppointmentException;" + base.ToString() + ";deleted:" + Deleted.ToString() + ";original date/time:" + OriginalDateTime.ToString() + ";ENDTYPE:SageIntegratedRecurringAppointmentException;";
        }

        public override StringBuilder CRC32String()
        {
            // A deleted exception adds only its original date and a deleted flag, so edits made to
            // it before deletion do not change the checksum.
            StringBuilder crc32Str = null;
            if (!Deleted)
            {
                crc32Str = base.CRC32String();
            }
            if (crc32Str == null)
            {
                crc32Str = new StringBuilder();
            }
            crc32Str.Append("origdt:" + OriginalDateTime.ToString("ddMMyyyyHHmmss"));
            crc32Str.Append("del:" + Sage.StandaloneUtilities.SageUtilities.BoolToXML(Deleted));
            return crc32Str;
        }
    }
}
