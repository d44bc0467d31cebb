/*
 * Extends an integrated appointment with a recurrence pattern and a list of exceptions, read from
 * and written back to an Outlook recurring appointment. Reading takes the Outlook pattern, fills
 * the base fields, then the pattern, then rebuilds the exception list. Saving either deletes the
 * Outlook item, updates it in place, or deletes and recreates it when it is not recurring or its
 * pattern differs. It then writes common fields, attendees and the pattern, saves once, reconciles
 * exceptions, and may save again. The CRC strings append the pattern and each exception to the
 * base class text.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Sage.ExceptionHandling;
using Microsoft.Office.Interop.Outlook;

namespace Sage.OtlSyncFramework
{
    public class SOSF_IntegratedRecurringAppointment : SOSF_IntegratedAppointment
    {
        public SOSF_RecurencePattern Pattern;
        public List<SOSF_IntegratedRecurringAppointmentException> Exceptions;

        // Exceptions are read seperatly. Because when start and end dates of appointment is set, Outlook deletes
        // exceptions that happened outside new appinment dates... 

        private void ReadExceptionsFromAppointmentItem(RecurrencePattern aPattern)
        {
            SOSF_OutlookIntegrator.Logger.Log("MJ904", "Reading exceptions from pattern");
            // Clearing first makes a reread replace the list rather than append to it; each entry
            // is built with a reference to this appointment.
            Exceptions.Clear();
            SOSF_IntegratedRecurringAppointmentException lObject;
            foreach (Microsoft.Office.Interop.Outlook.Exception lException in aPattern.Exceptions)
            {
                lObject = new SOSF_IntegratedRecurringAppointmentException(this);
                lObject.ReadFromExceptionItem(lException);
                Exceptions.Add(lObject);
            }

        }

        internal override void ReadFromAppointmentItem(AppointmentItem aAppointment)
        {
            // Non-recurring items are rejected before anything is read, so the object is left
            // unchanged.
            if (!aAppointment.IsRecurring) throw new SageAdvException("Not a recurring appointment", "MJ905", SageExceptionImportanceLevel.ilMajorError);
            SOSF_OutlookIntegrator.Logger.Log("MJ906", "About to get recurrence pattern");
            RecurrencePattern lPattern = aAppointment.GetRecurrencePattern();
            // The same RecurrencePattern object feeds both the pattern read and the exception
            // read.
            base.ReadFromAppointmentItem(aAppointment);
            Pattern.ReadFromAppointmentItem(lPattern);
            ReadExceptionsFromAppointmentItem(lPattern);
        }

        public SOSF_IntegratedRecurringAppointment()
        {
            // Both members are created here, so reading and saving can use them without null
            // checks.
            Exceptions = new List<SOSF_IntegratedRecurringAppointmentException>();
            Pattern = new SOSF_RecurencePattern();
        }

        /// <summary>
        /// Only adopts the EntryID of a matching Outlook item found by FindAppointmentInOutlook.
        /// Nothing is written to Outlook, and the result says whether a match was found.
        /// </summary>
        public override bool DeduplicateInOutlook()
        {
            bool lWasDeduplicated = false;
            AppointmentItem lOutlookItem = FindAppointmentInOutlook();
            if (lOutlookItem != null)
            {
                OutlookEntryID = lOutlookItem.EntryID;
                lWasDeduplicated = true;
            }
            return lWasDeduplicated;
        }

        protected override void SaveCommonProperties(AppointmentItem aAppointmentItem)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML62", "Setup common data - Begin");
            // A null item is skipped; only the log lines are written.
            if (aAppointmentItem != null)
            {
                aAppointmentItem.Subject = Subject;
                aAppointmentItem.Body = Body;
                aAppointmentItem.Importance = ImportanceLevel;
                // Sensitivity is only moved between levels, never copied blindly. A CRM value of
                // Normal lowers Outlook Private or Confidential to Normal but leaves Personal.
                // Private raises Normal or Personal but leaves Confidential. Any other CRM value
                // is not written.
                if (Sensitivity == OlSensitivity.olNormal)
                {
                    if (aAppointmentItem.Sensitivity == OlSensitivity.olPrivate || aAppointmentItem.Sensitivity == OlSensitivity.olConfidential)
                        aAppointmentItem.Sensitivity = Sensitivity;
                }
                else if (Sensitivity == OlSensitivity.olPrivate)
                {
                    if (aAppointmentItem.Sensitivity == OlSensitivity.olNormal || aAppointmentItem.Sensitivity == OlSensitivity.olPersonal)
                        aAppointmentItem.Sensitivity = Sensitivity;
                }
                
                aAppointmentItem.ReminderMinutesBeforeStart = Reminder;
                aAppointmentItem.ReminderSet = ReminderOn;
                // All-day is only ever switched on here; a CRM timed appointment does not clear an
                // Outlook all-day flag.
                if (AllDayEvent && !aAppointmentItem.AllDayEvent) aAppointmentItem.AllDayEvent = true;
            }
            SOSF_OutlookIntegrator.Logger.Log("MML63", "Setup common data - End");
        }

        protected void SaveExceptionsInOutlook(AppointmentItem aAppointmentItem)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML74", "SaveExceptionsInOutlook - Begin");
            // Exceptions are matched by original date within a one-minute window: the Outlook date
            // may be up to a minute later than the CRM's, an exact match included.
            TimeSpan lDateTimeMargin = new TimeSpan(0, 1, 0);
            // Together with the one-minute margin this gives a half-open window from zero up to
            // but not including one minute. For example, Outlook 10:00:30 against CRM 10:00:00
            // matches, while Outlook 09:59:59 against CRM 10:00:00 is -1 second and does not.
            TimeSpan lTimeZeroSpan = new TimeSpan(0, 0, 0);

            // The first pass walks Outlook's one-based exception collection from the last index
            // down, so deleting an unmatched exception does not shift the indexes still to be
            // visited. The pattern is fetched anew on each access.
            for (int lOix = aAppointmentItem.GetRecurrencePattern().Exceptions.Count; lOix >= 1; lOix--)
            {
                bool lIsFoundAmongExceptions = false;
                Microsoft.Office.Interop.Outlook.Exception lOutlookException = aAppointmentItem.GetRecurrencePattern().Exceptions[lOix];
                foreach (SOSF_IntegratedRecurringAppointmentException lException in this.Exceptions)
                {
                    SOSF_IntegratedRecurringAppointmentException lAppointmentException = lException;
                    if (lOutlookException.OriginalDate.Subtract(lAppointmentException.OriginalDateTime) < lDateTimeMargin &&
                            lOutlookException.OriginalDate.Subtract(lAppointmentException.OriginalDateTime) >= lTimeZeroSpan)
                    {
                        lIsFoundAmongExceptions = true;
                        // The first CRM exception inside the window updates the Outlook
                        // exception's appointment; later candidates are not tried.
                        lAppointmentException.SaveInOutlook(lOutlookException.AppointmentItem);
                        break;
                    }

                }
                // An Outlook exception with no CRM counterpart is removed by deleting its
                // appointment item.
                if (!lIsFoundAmongExceptions)
                    aAppointmentItem.GetRecurrencePattern().Exceptions[lOix].AppointmentItem.Delete();
            }

            // The second pass adds CRM exceptions that still have no Outlook counterpart after the
            // first pass.
            foreach (SOSF_IntegratedRecurringAppointmentException lException in this.Exceptions)
            {
                SOSF_IntegratedRecurringAppointmentException lAppointmentException = lException;
                bool lIsFoundAmongExceptions = false;
                foreach (Microsoft.Office.Interop.Outlook.Exception lOutlookException in aAppointmentItem.GetRecurrencePattern().Exceptions)
                {
                    if (lOutlookException.OriginalDate.Subtract(lAppointmentException.OriginalDateTime) < lDateTimeMargin &&
                        lOutlookException.OriginalDate.Subtract(lAppointmentException.OriginalDateTime) >= lTimeZeroSpan)
                    {
                        lIsFoundAmongExceptions = true;
                        break;
                    }
                }
                if (!lIsFoundAmongExceptions)
                {
                    
                    try
                    {
                        // The occurrence is looked up by the CRM original date. A lookup or save
                        // failure is logged as a minor error, and the remaining exceptions are
                        // still processed.
                        AppointmentItem lOccurence = aAppointmentItem.GetRecurrencePattern().GetOccurrence(lAppointmentException.OriginalDateTime);
                        lAppointmentException.SaveInOutlook(lOccurence, true);
                    }
                    catch (System.Exception e)
                    {
                        SOSF_OutlookIntegrator.Logger.HandleException("MML58",e,SageExceptionImportanceLevel.ilMinorError);
                    }

                }
            }
            SOSF_OutlookIntegrator.Logger.Log("MML75", "SaveExceptionsInOutlook - End");
        }

        /// <summary>
        /// Returns false when anything inside the try fails, after logging it as minor. The
        /// recipient check runs before the try, so its exception reaches the caller instead.
        /// </summary>
        public override bool SaveInOutlook(AppointmentItem aAppointmentItem)
        {
            bool IsAppointmentSavedInOutlook = true;
            CheckItemBeforeSaving();
            try
            {
                if (Deleted)
                {
                    if (aAppointmentItem != null)
                    {
                        aAppointmentItem.ClearRecurrencePattern();
                        aAppointmentItem.Delete();
                    }
                }
                else
                {
                    // An existing item that is not recurring, or whose pattern differs per
                    // HasChanged, is removed from the mapper and from Outlook and replaced by a
                    // new item below rather than edited.
                    if (aAppointmentItem != null && (!aAppointmentItem.IsRecurring || Pattern.HasChanged(aAppointmentItem.GetRecurrencePattern())))
                    {
                        RemoveItemFromMapper();
                        aAppointmentItem.ClearRecurrencePattern();
                        aAppointmentItem.Delete();
                        aAppointmentItem = null;//new AppointmentItem
                    }
                    // Creating a new item counts as a modification, and an earlier true Modified
                    // is kept.
                    Modified = Modified || (aAppointmentItem==null);
                    // An existing item is updated in place; only a missing one is added.
                    if (aAppointmentItem == null) aAppointmentItem = (AppointmentItem)SOSF_OutlookIntegrator.Instance().CalendarFolder.Items.Add(OlItemType.olAppointmentItem);
                    SaveCommonProperties(aAppointmentItem);
                    SaveAttendeesInOutlook(aAppointmentItem);
                    // A pattern that still differs is cleared before the stored one is applied, so
                    // the stored pattern is written over a cleared one.
                    if (Pattern.HasChanged(aAppointmentItem.GetRecurrencePattern())) aAppointmentItem.ClearRecurrencePattern();

                    // The all-day flag decides whether the pattern's start and end times are
                    // written.
                    Pattern.SaveInOutlook(aAppointmentItem.GetRecurrencePattern(), aAppointmentItem.AllDayEvent);

                    SOSF_OutlookIntegrator.Logger.Log("MML65", "SaveInOutlook()->Saving appointment");
                    aAppointmentItem.Save();//Because of making exceptions...
                    // Exceptions are reconciled only after that save, against the saved item's
                    // pattern.
                    SaveExceptionsInOutlook(aAppointmentItem);
                    //Senders bug workaround here:
                    if (!SOSF_OutlookEvents.UpdateAppointmentUserProperties(aAppointmentItem, OutlookUniqueID))
                    {
                        SOSF_OutlookIntegrator.Logger.Log("MML76", "SaveInOutlook()->Saving appointment");
                        // This second save happens only when UpdateAppointmentUserProperties
                        // returns false.
                        aAppointmentItem.Save();
                    }

                    // Changes read back from Outlook are ORed into Modified. The read runs even
                    // when Modified is already true, because it is written first in the
                    // expression.
                    Modified = ReadModifiedPropertiesFromOutlook(aAppointmentItem) || Modified;
                }
            }
            catch (System.Exception e)
            {
                IsAppointmentSavedInOutlook = false;
                SOSF_OutlookIntegrator.Logger.HandleException("MML73", e, SageExceptionImportanceLevel.ilMinorError);
            }

            return IsAppointmentSavedInOutlook;
        }

        private void CheckItemBeforeSaving()
        {
            // Any item not marked deleted must list the current user's e-mail address in
            // Recipients, matched by IndexOf; otherwise saving stops with a minor-level exception.
            // Deleted items skip the check.
            if(!Deleted && Recipients.IndexOf(SOSF_OutlookIntegrator.Instance().CurrentUserEmailAddress)<0)
                throw new SageAdvException("So far CRM Outlook Plugin can't synchronize recurring appointments for users that are added to exception only",
                "MJ1094", SageExceptionImportanceLevel.ilMinorError);
        }

        public override string ToString()
        {
            StringBuilder lBuilder = new StringBuilder();
            lBuilder.Append("TYPE:SageIntegratedRecurringAppointment;");
            lBuilder.Append(base.ToString());
            lBuilder.Append(";RECURRENCE PATTERN:" + Pattern.ToString());
            lBuilder.Append(";EXCEPTIONS:");
            lBuilder.Append("count:" + Exceptions.Count);
            foreach (SOSF_IntegratedRecurringAppointmentException lException in Exceptions)
            {
                lBuilder.Append("EXCEPTION:");
                lBuilder.Append(lException.ToString());
            }
            lBuilder.Append("ENDTYPE:SageIntegratedRecurringAppointment;");
            return lBuilder.ToString();
        }

        public override StringBuilder CRC32String()
        {
            // Builds on the base class text with the pattern's full string, then each exception in
            // list order, so reordering Exceptions changes the result.
            StringBuilder lPartialResult = base.CRC32String();
            lPartialResult.Append("patt:");
            lPartialResult.Append(Pattern.CRC32String());
            foreach (SOSF_IntegratedRecurringAppointmentException lException in Exceptions)
            {
                lPartialResult.Append("exc:");
                lPartialResult.Append(lException.CRC32String());
            }
            return lPartialResult;
        }

        public override StringBuilder CRC32StringForConflicts()
        {
            // Same layout as CRC32String, but the base and the exceptions use their conflict
            // variants while the pattern still uses its full CRC32String.
            StringBuilder lPartialResult = base.CRC32StringForConflicts();
            lPartialResult.Append("patt:");
            lPartialResult.Append(Pattern.CRC32String());
            foreach (SOSF_IntegratedRecurringAppointmentException lException in Exceptions)
            {
                lPartialResult.Append("exc:");
                lPartialResult.Append(lException.CRC32StringForConflicts());
            }
            return lPartialResult;
        }
    }
}
