using System;
using System.Text;
using TorviZo;
using Microsoft.Office.Interop.Outlook;

namespace TorviZo
{
    /// <summary>
    /// Wraps the Outlook object RecurrencePattern - saves Outlook recurrence pattern independant from Outlook
    /// </summary>
    public class SageRecurencePattern
    {
        /// <summary>
        /// Recurrence type - appointment is repeating daily/weekly/monthly or yeary
        /// </summary>
        public OlRecurrenceType RecurrenceType;
        /// <summary>
        /// Date and time where the recurring event was set
        /// </summary>
        public DateTime DateTimeFrom;
        /// <summary>
        /// Date and time where the recurring event was ended
        /// </summary>
        public DateTime DateTimeTo;
        /// <summary>
        /// How often does the event repeat?  Every 2 weeks, every 3 days...
        /// </summary>
        public int Interval;
        /// <summary>
        /// How many times does the event repeat?
        /// </summary>
        public int Occurences;
        /// <summary>
        /// On which days does the appointment repeate?
        /// </summary>
        public OlDaysOfWeek DaysOfWeek;
        /// <summary>
        /// What Day of Month (1 - 31) does the recurring appoint recur. 
        /// This property is applicable to recurrence types olRecursMonthly when the pattern 
        /// recurs on specific days of the month, for example, on every 20th day of every 1 months; 
        /// and olRecursYearly when the pattern recurs in a exact day of the month such as March 10."
        /// </summary>
        public int DayOfMonth;
        /// <summary>
        /// Which instance of the month does the event reoccur? eg. 1st, 2nd .. last
        /// </summary>
        public int Instance;

        /// <summary>
        /// Method checks if aPattern has different properties then current object"
        /// </summary>
        /// <param name="aPattern">A recurrence pattern object</param>
        /// <returns>Bool value that indicates changes</returns>
        public bool HasChanged(RecurrencePattern aPattern)
        {
            // Defaults to "not changed"; every branch below, and any failure while reading the
            // Outlook pattern, can only turn it into "changed".
            bool returnValue = false;
            ValroTo.Logger.Log("MML69", "Checking if recurrence pattern has changed - Begin");
            try
            {
                // Only the end date is compared, not its time, and the start date is not compared
                // at all, so moving the series start alone does not count as a change.
                if ((aPattern.PatternEndDate != DateTimeTo.Date) || (aPattern.RecurrenceType != RecurrenceType))
                { 
                    returnValue = true;
                }
                else
                {
                    // Occurrences is never compared, and yearly patterns fall to the default
                    // branch, so they always count as changed.
                    switch (aPattern.RecurrenceType)
                    {
                        case (OlRecurrenceType.olRecursDaily):
                            returnValue = aPattern.Interval != Interval;
                            break;
                        case OlRecurrenceType.olRecursWeekly:
                            returnValue = aPattern.DayOfWeekMask != DaysOfWeek || aPattern.Interval != Interval;
                            break;
                        case OlRecurrenceType.olRecursMonthly:
                            returnValue = aPattern.DayOfMonth != DayOfMonth || aPattern.Interval != Interval;
                            break;
                        case OlRecurrenceType.olRecursMonthNth:
                            returnValue = aPattern.DayOfWeekMask != DaysOfWeek || aPattern.Interval != Interval || aPattern.Instance != Instance;
                            break;
                        default:
                            returnValue = true;
                            break;
                    }
                }
            }
            catch (System.Exception ex)
            {
                // A pattern that cannot be read counts as changed, so callers rebuild it instead
                // of keeping a series they could not check.
                returnValue = true;
                ValroTo.Logger.HandleException("MML70", ex);
            }
            ValroTo.Logger.Log("MML71", "Checking if recurrence pattern has changed - End");
            return returnValue;
        }

        /// <summary>
        /// Reads the recurrence pattern from an Outlook recurrence pattern
        /// </summary>
        /// <param name="aPattern">The source recurrence pattern</param>
        internal void ReadFromAppointmentItem(RecurrencePattern aPattern)
        {
            ValroTo.Logger.Log("MJ902","Reading recurrence pattern");
            RecurrenceType = aPattern.RecurrenceType;
            // Seconds are dropped. For example, a series starting on 3 March at 09:30:45 is stored
            // as 03.03 09:30:00, which keeps the checksum string stable.
            DateTimeFrom = aPattern.PatternStartDate.Date + new TimeSpan(aPattern.StartTime.Hour, aPattern.StartTime.Minute, 0);
            // The end date of the series is combined with the end time of each occurrence, so this
            // value is not the end of the first occurrence.
            DateTimeTo = aPattern.PatternEndDate.Date + new TimeSpan(aPattern.EndTime.Hour, aPattern.EndTime.Minute, 0);
            Interval = aPattern.Interval;
            Occurences = aPattern.Occurrences;
            DaysOfWeek = aPattern.DayOfWeekMask;
            DayOfMonth = aPattern.DayOfMonth;
            Instance = aPattern.Instance;
        }

        /// <summary>
        /// Saves the recurrence pattern into Outlook recurrence pattern
        /// </summary>
        /// <param name="aPattern">The target recurrence pattern</param>
        internal void SaveInOutlook(RecurrencePattern aPattern, bool aAllDayEvent)
        {
            ValroTo.Logger.Log("MML56", "Saving recurrence pattern - Begin");
            try
            {
                aPattern.RecurrenceType = RecurrenceType;
                switch (RecurrenceType)
                {
                    case (OlRecurrenceType.olRecursDaily):
                        // Daily and weekly patterns only accept a positive interval; zero or a
                        // negative value leaves Outlook's current interval as it is.
                        if (Interval > 0) aPattern.Interval = Interval;
                        break;
                    case OlRecurrenceType.olRecursWeekly:
                        if (Interval > 0) aPattern.Interval = Interval;
                        // A value of -1 means "not set", and in that case the mask Outlook already
                        // has is kept.
                        if (DaysOfWeek != (OlDaysOfWeek)(-1)) aPattern.DayOfWeekMask = DaysOfWeek;
                        break;
                    case OlRecurrenceType.olRecursMonthly:
                        // Monthly patterns use -1 as the "not set" value, unlike the daily and
                        // weekly check above, so zero is still written here.
                        if (Interval != -1) aPattern.Interval = Interval;
                        if (DayOfMonth != -1) aPattern.DayOfMonth = DayOfMonth;
                        break;
                    case OlRecurrenceType.olRecursMonthNth:
                        if (Interval != -1) aPattern.Interval = Interval;
                        if (DaysOfWeek != (OlDaysOfWeek)(-1)) aPattern.DayOfWeekMask = DaysOfWeek;
                        if (Instance != -1) aPattern.Instance = Instance;
                        break;
                    default:
                        // Yearly and other types end up here. The catch below shows the
                        // message and passes the exception on to the caller.
                        throw new Sage.ExceptionHandling.SageAdvException("Recurring pattern not supported", "MML90", Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMajorError, false);
                }

                // For all-day events, the dates and times of the pattern are left as Outlook holds
                // them.
                if (!aAllDayEvent)
                {
                    // The start date has to be set before StartTime, because StartTime only
                    // carries a time of day.
                    aPattern.PatternStartDate = new DateTime(DateTimeFrom.Year, DateTimeFrom.Month, DateTimeFrom.Day);
                    aPattern.StartTime = new DateTime(DateTimeFrom.Year, DateTimeFrom.Month, DateTimeFrom.Day,
                                                            DateTimeFrom.Hour, DateTimeFrom.Minute, 0);

                    aPattern.PatternEndDate = new DateTime(DateTimeTo.Year, DateTimeTo.Month, DateTimeTo.Day);
                    // The date part is taken from DateTimeFrom on purpose, so that EndTime is the
                    // end of the first occurrence and not of the whole series.
                    aPattern.EndTime = new DateTime(DateTimeFrom.Year, DateTimeFrom.Month, DateTimeFrom.Day,
                                                            DateTimeTo.Hour, DateTimeTo.Minute, 0);
                }
            }
            catch (System.Exception ex)
            {
                // Failures are shown to the user and then passed on, so the caller can tell
                // that the save did not happen.
                System.Windows.Forms.MessageBox.Show(ex.Message);
                throw;
            }
            ValroTo.Logger.Log("MML57", "Saving recurrence pattern - End");
        }

        /// <summary>
        /// string representation
        /// </summary>
        public override string ToString()
        {
            return "TYPE:SageRecurrencePattern;recurrence type:" + RecurrenceType.ToString() +
                ";date/time from:" + DateTimeFrom.ToString() + ";date/time to:" + DateTimeTo.ToString() +
                ";interval:" + Interval.ToString() + ";occurences:" + Occurences.ToString() + 
                ";days of week:" + DaysOfWeek.ToString() + ";day of month:" + DayOfMonth.ToString() +
                ";instance:" + Instance.ToString() + ";ENDTYPE:SageRecurrencePattern;";
        }

        /// <summary>
        /// Builds the string whose checksum is used to spot changes. The format of dates and fields
        /// must stay stable, or every stored checksum will stop matching. Occurrences is not part
        /// of it.
        /// </summary>
        public StringBuilder CRC32String()
        {
            StringBuilder crc32Str = new StringBuilder();
            crc32Str.Append("recu_type:"+RecurrenceType);
            crc32Str.Append("from:"+DateTimeFrom.ToString("ddMMyyyyHHmmss"));
            crc32Str.Append("to:" + DateTimeTo.ToString("ddMMyyyyHHmmss"));
            crc32Str.Append("interv:"+Interval);
            crc32Str.Append("dow:"+DaysOfWeek);
            crc32Str.Append("dom:"+DayOfMonth);
            crc32Str.Append("inst:"+Instance);
            return crc32Str;
        }

        /// <summary>
        /// Empty Constructor
        /// </summary>
        public SageRecurencePattern()
            :
            base()
        {
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="aTemplate">The source object</param>
        public SageRecurencePattern(SageRecurencePattern aTemplate)
            :
            base()
        {
            // Every public field is copied. Any new field also has to be added here.
            DateTimeFrom = aTemplate.DateTimeFrom;
            DateTimeTo = aTemplate.DateTimeTo;
            DayOfMonth = aTemplate.DayOfMonth;
            DaysOfWeek = aTemplate.DaysOfWeek;
            Instance = aTemplate.Instance;
            Interval = aTemplate.Interval;
            Occurences = aTemplate.Occurences;
            RecurrenceType = aTemplate.RecurrenceType;
        }
    }
}
