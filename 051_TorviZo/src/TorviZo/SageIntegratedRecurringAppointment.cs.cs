/*
 * Holds a recurring Outlook appointment as a recurrence pattern plus a list of exception objects,
 * and copies them between this object and an Outlook AppointmentItem. Reading fills the base
 * properties first, then the pattern, then the exceptions, all from one RecurrencePattern object.
 * SaveInOutlook writes the common properties, attendees and pattern, saves the item, reconciles
 * exceptions in both directions, then updates user properties. DeduplicateInOutlook adopts an
 * Outlook item's EntryID when that item's pattern matches. ToString and CRC32String extend the
 * base output with the pattern and each exception.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Office.Interop.Outlook;

namespace TorviZo
{
    /// <summary>
    /// Recurring appointment
    /// </summary>
    public class SageIntegratedRecurringAppointment : SageIntegratedAppointment
    {
        /// <summary>
        /// Pattern of the recurring appointment
        /// </summary>
        public SageRecurencePattern Pattern;
        /// <summary>
        /// Exceptions of the recurring appointments
        /// </summary>
        public List<SageIntegratedRecurringAppointmentException> Exceptions;

        /// <summary>
        /// Method reads the exception collection from Outlook pattern item
        /// </summary>
        /// <param name="aPattern">Outlook pattern item</param>
        private void ReadExceptionsFromAppointmentItem(RecurrencePattern aPattern)
        {
            ValroTo.Logger.Log("MJ904", "Reading exceptions from pattern");
            // Rereading the same object would otherwise append a second copy of every exception.
            Exceptions.Clear();
            SageIntegratedRecurringAppointmentException integratedException;

            foreach (Microsoft.Office.Interop.Outlook.Exception outlookException in aPattern.Exceptions)
            {
                // Each exception copies this object's Organizer in its constructor, and its
                // OriginalDateTime takes the time of day from this object's DateTimeFrom.
                integratedException = new SageIntegratedRecurringAppointmentException(this);
                integratedException.ReadFromExceptionItem(outlookException);
                Exceptions.Add(integratedException);
            }
        }

        /// <summary>
        /// Method read aAppointment into the object. aAppointment has to be recurring appointment
        /// </summary>
        /// <param name="aAppointment">Recurring appointment item - if Appointment is not recurring throws an exception</param>
        internal override void ReadFromAppointmentItem(AppointmentItem aAppointment)
        {
            if (!aAppointment.IsRecurring)
            {
                throw new Sage.ExceptionHandling.SageAdvException("Not a recurring appointment", "MJ905", Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMajorError, false);
            }
            ValroTo.Logger.Log("MJ906", "About to get recurrence pattern");
            RecurrencePattern outlookPattern = aAppointment.GetRecurrencePattern();
            // The base read has to run before ReadExceptionsFromAppointmentItem, so that Organizer
            // and DateTimeFrom are already filled when the exceptions are built and read.
            base.ReadFromAppointmentItem(aAppointment);
            Pattern.ReadFromAppointmentItem(outlookPattern);
            ReadExceptionsFromAppointmentItem(outlookPattern);
        }
        /// <summary>
        /// Empty constructor
        /// </summary>
        public SageIntegratedRecurringAppointment()
            :
            base()
        {
            Exceptions = new List<SageIntegratedRecurringAppointmentException>();
            Pattern = new SageRecurencePattern();
        }

        /// <summary>
        /// Searches outlook for matching appointments
        /// </summary>
        /// <returns>True if found</returns>
        public override bool DeduplicateInOutlook()
        {
            bool returnValue = false;
            AppointmentItem foundAppointment = FindAppointmentInOutlook();

            // Short-circuiting means GetRecurrencePattern is only called on a recurring item.
            // HasChanged returns true when it throws, so a pattern that cannot be read counts as
            // no match.
            if (foundAppointment != null && foundAppointment.IsRecurring && (!Pattern.HasChanged(foundAppointment.GetRecurrencePattern())))
            {
                this.OutlookEntryID = foundAppointment.EntryID;
                returnValue = true;
            }
            return returnValue;
        }

        protected override void SaveCommonProperties(AppointmentItem aAppointmentItem)
        {
            ValroTo.Logger.Log("MML62", "Setup common data - Begin");
            if (aAppointmentItem != null)
            {
                aAppointmentItem.Subject = Subject;
                aAppointmentItem.Body = Body;
                aAppointmentItem.Importance = ImportanceLevel;
                // Sensitivity only moves in set directions. A Normal value lowers Confidential or
                // Private items, and a Confidential value raises Normal or Personal items. Any
                // other value leaves the Outlook item's sensitivity as it is.
                if (Sensitivity == OlSensitivity.olNormal)
                {
                    if( aAppointmentItem.Sensitivity == OlSensitivity.olConfidential ||
                        aAppointmentItem.Sensitivity == OlSensitivity.olPrivate )
                        aAppointmentItem.Sensitivity = Sensitivity;
                }else
                if( Sensitivity == OlSensitivity.olConfidential )
                {
                    if( aAppointmentItem.Sensitivity == OlSensitivity.olNormal ||
                        aAppointmentItem.Sensitivity == OlSensitivity.olPersonal)
                        aAppointmentItem.Sensitivity = Sensitivity;
                }
                aAppointmentItem.ReminderMinutesBeforeStart = Reminder;
                aAppointmentItem.ReminderSet = ReminderOn;
                // AllDayEvent is only ever set to true here. An item that is already all-day stays
                // all-day even if the new times are not.
                if (IsAllDayevent(DateTimeFrom, DateTimeTo)) aAppointmentItem.AllDayEvent = true;
            }
            ValroTo.Logger.Log("MML63", "Setup common data - End");
        }

        protected void SaveExceptionsInOutlook(AppointmentItem aAppointmentItem)
        {
            ValroTo.Logger.Log("MML74", "SaveExceptionsInOutlook - Begin");
            // The matching window below is one minute wide.
            TimeSpan tENTH_SEC = new TimeSpan(0, 1, 0);
            TimeSpan tZERO_TIME = new TimeSpan(0, 0, 0);
            // Outlook collections are 1-based. Counting down keeps the lower indexes valid if
            // deleting an exception's item removes it from the collection.
            for (int i = aAppointmentItem.GetRecurrencePattern().Exceptions.Count; i >= 1; i--)
            {
                bool l_found = false;
                // Example: an Outlook original date of 10:00:30 against a local 10:00:00 gives +30
                // seconds and matches. A local 10:01:00 gives -30 seconds and does not match.
                Microsoft.Office.Interop.Outlook.Exception l_curr_ex_item = aAppointmentItem.GetRecurrencePattern().Exceptions[i];
                foreach (SageIntegratedRecurringAppointmentException l_sob_ex_item in Exceptions)
                {
                    // A match needs a gap of at least 0 and under 1 minute, so identical times (a
                    // difference of zero) match.
                    if ((l_curr_ex_item.OriginalDate.Subtract(l_sob_ex_item.OriginalDateTime) < tENTH_SEC) && 
                        (l_curr_ex_item.OriginalDate.Subtract(l_sob_ex_item.OriginalDateTime) >= tZERO_TIME))
                    {
                        l_found = true;
                        l_sob_ex_item.SaveInOutlook(l_curr_ex_item.AppointmentItem);
                        break;
                    }
                }
                // An Outlook exception with no matching local exception has its appointment item
                // deleted.
                if (!l_found) aAppointmentItem.GetRecurrencePattern().Exceptions[i].AppointmentItem.Delete();
            }

            // Second pass: each local exception with no Outlook counterpart is written into the
            // occurrence found at its OriginalDateTime.
            foreach (SageIntegratedRecurringAppointmentException sob_ex_item in Exceptions)
            {
                bool l_found = false;
                foreach (Microsoft.Office.Interop.Outlook.Exception l_ex_item in aAppointmentItem.GetRecurrencePattern().Exceptions)
                {
                    if ((l_ex_item.OriginalDate.Subtract(sob_ex_item.OriginalDateTime) < tENTH_SEC) && 
                        (l_ex_item.OriginalDate.Subtract(sob_ex_item.OriginalDateTime) >= tZERO_TIME))
                    {
                        l_found = true;
                        break;
                    }
                }
                if (!l_found)
                {
                    try
                    {
                        AppointmentItem l_item = aAppointmentItem.GetRecurrencePattern().GetOccurrence(sob_ex_item.OriginalDateTime);
                        sob_ex_item.SaveInOutlook(l_item);
                    }
                    catch (System.Exception ex)
                    {
                        // A failure here is logged as minor, and the loop goes on with the
                        // remaining exceptions.
                        ValroTo.Logger.HandleException("MML58", ex, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
                    }
                }
            }
            ValroTo.Logger.Log("MML75", "SaveExceptionsInOutlook - End");
        }

        /// <summary>
        /// Saves the appointment into outlook
        /// Overrides the base class
        /// </summary>
        /// <param name="aAppointmentItem">Appointment item</param>
        /// <returns>Result of operation</returns>
        public override bool SaveInOutlook(AppointmentItem aAppointmentItem)
        {
            bool returnValue = true;
            try 
            {
                // A deleted appointment clears the pattern before deleting the item. The method
                // returns true even when no Outlook item was given.
                if (Deleted)
                {
                    if (aAppointmentItem != null)
                    {
                        aAppointmentItem.ClearRecurrencePattern();
                        aAppointmentItem.Delete();
                    }
					return true;
                }
                // Example: if Modified is false and the item exists and recurs, that item is
                // reused. If the item is null or not recurring, Modified becomes true and a new
                // calendar item is created. A new item is also created whenever Modified was
                // already true.
                Modified = (Modified || (aAppointmentItem == null)) || (!aAppointmentItem.IsRecurring);
                if (Modified) aAppointmentItem = (AppointmentItem)ValroTo.Instance().CalendarFolder.Items.Add(OlItemType.olAppointmentItem);
                SaveCommonProperties(aAppointmentItem);
                SaveAttendeesInOutlook(aAppointmentItem);
                // The pattern is cleared only when it differs, so an unchanged pattern keeps its
                // existing Outlook exceptions before the fields are written again.
                if (Pattern.HasChanged(aAppointmentItem.GetRecurrencePattern())) aAppointmentItem.ClearRecurrencePattern();
                Pattern.SaveInOutlook(aAppointmentItem.GetRecurrencePattern(), aAppointmentItem.AllDayEvent);
                ValroTo.Logger.Log("MML65", "SaveInOutlook()->Saving appointment");
                // The item is saved with its pattern before the exceptions are reconciled against
                // that pattern.
                aAppointmentItem.Save();
                SaveExceptionsInOutlook(aAppointmentItem);
                // A second Save happens only when UpdateAppointmentUserProperties returns false.
                if (!SOSF_OutlookEvents.UpdateAppointmentUserProperties(aAppointmentItem, OutlookUniqueID))
                {
                    ValroTo.Logger.Log("MML76", "SaveInOutlook()->Saving appointment");
                    aAppointmentItem.Save();
                }
                // The OR keeps Modified true if it was already set before this read.
                Modified = ReadModifiedPropertiesFromOutlook(aAppointmentItem) || Modified;
            }
            catch (System.Exception e)
            {
                // Any failure, including pattern errors rethrown by
                // SageRecurencePattern.SaveInOutlook, is logged and reported as false instead of
                // propagating.
                returnValue = false;
                ValroTo.Logger.HandleException("MML73", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
            }
            return returnValue;
        }

        /// <summary>
        /// string representation
        /// </summary>
        public override string ToString()
        {
            StringBuilder exportStr = new StringBuilder();
            exportStr.Append("TYPE:SageIntegratedRecurringAppointment;");
            exportStr.Append(base.ToString());
            exportStr.Append(";RECURRENCE PATTERN:" + Pattern.ToString());
            exportStr.Append(";EXCEPTIONS:");
            // The exception count is written before the exceptions themselves, so it can be
            // checked against the number of EXCEPTION entries that follow.
            exportStr.Append("count:" + Exceptions.Count);
            foreach (SageIntegratedRecurringAppointmentException exception in Exceptions)
            {
                exportStr.Append("EXCEPTION:");
                exportStr.Append(exception.ToString());
            }
            exportStr.Append("ENDTYPE:SageIntegratedRecurringAppointment;");
            return exportStr.ToString();
        }

        /// <summary>
        /// Retrurns a string used for CRC32
        /// </summary>
        /// <returns></returns>
        public override StringBuilder CRC32String()
        {
            // The string is the base string, then "patt:" with the pattern, then "exc:" for each
            // exception in list order. Reordering the exceptions therefore changes the result.
            StringBuilder crc32Str = base.CRC32String();
            crc32Str.Append("patt:");
            crc32Str.Append(Pattern.CRC32String());
            foreach (SageIntegratedRecurringAppointmentException exception in Exceptions)
            {
                crc32Str.Append("exc:");
                crc32Str.Append(exception.CRC32String());
            }
            return crc32Str;
        }
    }
}
