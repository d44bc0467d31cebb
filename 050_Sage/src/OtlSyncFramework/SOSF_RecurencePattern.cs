/*
 * Holds a copy of an Outlook recurrence pattern's settings so they can be compared with, and
 * written back to, Outlook. ReadFromAppointmentItem fills the fields from Outlook, and HasChanged
 * decides whether an Outlook pattern differs from them. SaveInOutlook writes them onto a pattern,
 * skipping values marked -1 or, for some intervals, non-positive ones. ToString and CRC32String
 * turn the fields into text, and the copy constructor duplicates every field.
 */
using System;
using System.Text;
using Microsoft.Office.Interop.Outlook;
using Sage.ExceptionHandling;


namespace Sage.OtlSyncFramework
{
    public class SOSF_RecurencePattern
    {
        public OlRecurrenceType RecurrenceType;
        public DateTime DateTimeFrom;
        public DateTime DateTimeTo;
        public int Interval;
        public int Occurences;
        public OlDaysOfWeek DaysOfWeek;
        public int DayOfMonth;
        public int Instance;

        /// <summary>
        /// Comparing recurrence pattern. Used for detecting what pattern was edited in Outlook
        /// It is changed when the pattern end date, the recurrence type or the settings of that type differ.
        /// Both of Pattern changes and Date/time changes can cause some damage for implementation of 
        /// recurring appointments in CRM.
        /// </summary>
        /// <param name="aPattern">Pattern that will be compared with current pattern stored in SOSF_RecurrencePattern</param>
        /// <returns>True if patterns differ, false when they match</returns>
        public bool HasChanged(RecurrencePattern aPattern)
        {
            bool lHasChanged = false;
            SOSF_OutlookIntegrator.Logger.Log("MML69", "Checking if recurrence pattern has changed - Begin");
            try
            {
                // Only the date part of DateTimeTo is compared with the end date, and the start
                // date and times are not compared at all, so moving the series start alone is not
                // reported.
                if (aPattern.PatternEndDate != this.DateTimeTo.Date ||
                    aPattern.RecurrenceType != this.RecurrenceType)
                {
                    lHasChanged = true;
                }
                else
                {
                    switch (aPattern.RecurrenceType)
                    {
                        // Each type compares just the settings it uses: daily only Interval,
                        // weekly adds the day mask, monthly the day of month, and month-nth the
                        // mask plus Instance.
                        case OlRecurrenceType.olRecursDaily:
                            lHasChanged = (aPattern.Interval != this.Interval);
                            break;
                        case OlRecurrenceType.olRecursWeekly:
                            lHasChanged =
                                (aPattern.DayOfWeekMask != this.DaysOfWeek) ||
                                (aPattern.Interval != this.Interval);
                            break;
                        case OlRecurrenceType.olRecursMonthly:
                            lHasChanged =
                                (aPattern.DayOfMonth != this.DayOfMonth) ||
                                (aPattern.Interval != this.Interval);
                            break;
                        case OlRecurrenceType.olRecursMonthNth:
                            lHasChanged =
                                (aPattern.DayOfWeekMask != this.DaysOfWeek) ||
                                (aPattern.Interval != this.Interval) ||
                                (aPattern.Instance != this.Instance);
                            break;
                        // Types without a case, such as yearly ones, always count as changed.
                        default:
                            lHasChanged = true;
                            break;
                    }
                }
            }
            catch (System.Exception e)
            {
                // A failure while reading the Outlook pattern is treated as a change, after
                // logging it.
                lHasChanged = true;
                SOSF_OutlookIntegrator.Logger.HandleException("MML70", e);
            }
            SOSF_OutlookIntegrator.Logger.Log("MML71", "Checking if recurrence pattern has changed - End");
            return lHasChanged;
        }

        internal void ReadFromAppointmentItem(RecurrencePattern aPattern)
        {
            SOSF_OutlookIntegrator.Logger.Log("MJ902", "Reading recurrence pattern");
            RecurrenceType = aPattern.RecurrenceType;
            // Seconds are dropped: a start date plus a StartTime of 09:30:45 gives that date at
            // 09:30. DateTimeTo likewise joins the pattern end date with the occurrence end time,
            // so its time of day is when each occurrence ends.
            DateTimeFrom = aPattern.PatternStartDate.Date + new TimeSpan(aPattern.StartTime.Hour, aPattern.StartTime.Minute, 0);
            DateTimeTo = aPattern.PatternEndDate.Date + new TimeSpan(aPattern.EndTime.Hour, aPattern.EndTime.Minute, 0);
            Interval = aPattern.Interval;
            Occurences = aPattern.Occurrences;
            DaysOfWeek = aPattern.DayOfWeekMask;
            DayOfMonth = aPattern.DayOfMonth;
            Instance = aPattern.Instance;
        }

        internal void SaveInOutlook(RecurrencePattern aPattern, bool aAllDayEvent)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML56", "Saving recurrence pattern - Begin");
            try
            {
                // The type is written first, and each case then sets only the fields that type
                // uses.
                aPattern.RecurrenceType = this.RecurrenceType;
                switch (RecurrenceType)
                {
                    case OlRecurrenceType.olRecursDaily:
                        // Daily and weekly intervals are written only when positive, while the
                        // monthly cases skip only -1, so a zero interval is written for them.
                        if (Interval > 0) aPattern.Interval = Interval;
                        break;
                    case OlRecurrenceType.olRecursWeekly:
                        if (Interval > 0) aPattern.Interval = Interval;
                        // A mask, day of month or instance of -1 leaves Outlook's current value in
                        // place.
                        if (DaysOfWeek != (OlDaysOfWeek)(-1)) aPattern.DayOfWeekMask = DaysOfWeek;
                        break;
                    case OlRecurrenceType.olRecursMonthly:
                        if (Interval != -1) aPattern.Interval = Interval;
                        if (DayOfMonth != (-1)) aPattern.DayOfMonth = DayOfMonth;
                        break;
                    case OlRecurrenceType.olRecursMonthNth:
                        if (Interval != -1) aPattern.Interval = Interval;
                        if (DaysOfWeek != (OlDaysOfWeek)(-1)) aPattern.DayOfWeekMask = DaysOfWeek;
                        if (Instance != (-1)) aPattern.Instance = Instance;
                        break;
                    default:
                        // This exception is caught by the method's own catch. An unsupported type
                        // is therefore only logged, and the caller sees a normal return with no
                        // times or dates written.
                        throw new SageAdvException("Recurring pattern not supported", "MML90", SageExceptionImportanceLevel.ilMajorError);

                }
                // For timed events both times are placed on DateTimeFrom's date, taking the hour
                // and minute of DateTimeFrom for the start and of DateTimeTo for the end; all-day
                // events keep Outlook's times.
                if (!aAllDayEvent)
                {
                    aPattern.StartTime = new DateTime(DateTimeFrom.Year, DateTimeFrom.Month, DateTimeFrom.Day, DateTimeFrom.Hour, DateTimeFrom.Minute, 0);
                    aPattern.EndTime = new DateTime(DateTimeFrom.Year, DateTimeFrom.Month, DateTimeFrom.Day, DateTimeTo.Hour, DateTimeTo.Minute, 0);
                }
                // The series runs from DateTimeFrom's date to DateTimeTo's date; their times are
                // not used here.
                aPattern.PatternStartDate = new DateTime(DateTimeFrom.Year, DateTimeFrom.Month, DateTimeFrom.Day);
                aPattern.PatternEndDate = new DateTime(DateTimeTo.Year, DateTimeTo.Month, DateTimeTo.Day);


            }
            catch (System.Exception e)
            {
                // Any failure is logged and swallowed, so callers cannot tell a partial write from
                // a full one.
                SOSF_OutlookIntegrator.Logger.HandleException("MML127", e);
            }
            SOSF_OutlookIntegrator.Logger.Log("MML57", "Saving recurrence pattern - End");
        }

        public override string ToString()
        {
            return "TYPE:SageRecurrencePattern;recurrence type:" + RecurrenceType.ToString() +
            ";date/time from:" + DateTimeFrom.ToString() +
            ";date/time to:" + DateTimeTo.ToString() +
            ";interval:" + Interval.ToString() +
            ";occurences:" + Occurences.ToString() +
            ";days of week:" + DaysOfWeek.ToString() +
            ";day of month:" + DayOfMonth.ToString() +
            ";instance:" + Instance.ToString() +
            ";ENDTYPE:SageRecurrencePattern;";
        }

        public StringBuilder CRC32String()
        {
            StringBuilder lPartRequest = new StringBuilder();
            lPartRequest.Append("recu_type:" + this.RecurrenceType);
            // Dates use day, month, four-digit year, hours, minutes and seconds with no
            // separators. Occurences is left out, so a change in occurrence count alone does not
            // change this string.
            lPartRequest.Append("from:" + DateTimeFrom.ToString("ddMMyyyyHHmmss"));
            lPartRequest.Append("to:" + DateTimeTo.ToString("ddMMyyyyHHmmss"));
            lPartRequest.Append("interv:" + Interval);
            lPartRequest.Append("dow:" + DaysOfWeek);
            lPartRequest.Append("dom:" + DayOfMonth);
            lPartRequest.Append("inst:" + Instance);
            return lPartRequest;
        }

        public SOSF_RecurencePattern()
        {

        }

        /// <summary>
        /// Copies data from the template
        /// </summary>
        /// <param name="aTemplate">Recurrence pattern containing data</param>
        public SOSF_RecurencePattern(SOSF_RecurencePattern aTemplate)
        {
            this.DateTimeFrom = aTemplate.DateTimeFrom;
            this.DateTimeTo = aTemplate.DateTimeTo;
            this.DayOfMonth = aTemplate.DayOfMonth;
            this.DaysOfWeek = aTemplate.DaysOfWeek;
            this.Instance = aTemplate.Instance;
            this.Interval = aTemplate.Interval;
            this.Occurences = aTemplate.Occurences;
            this.RecurrenceType = aTemplate.RecurrenceType;
        }
    }
}
