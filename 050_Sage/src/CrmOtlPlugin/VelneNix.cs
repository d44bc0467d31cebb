/*
 * Converts field values between Outlook item conventions and CRM conventions in both directions:
 * importance and task status strings, recurrence patterns, the unset-date marker, and all-day
 * event times. Every member is a static, stateless converter, and most come in ToCRM/ToOTL pairs
 * meant to round-trip, with a few lossy cases noted below. All-day events are kept in CRM as
 * midnight to 23:55 of the same day. The end-date helpers add or remove those five minutes so that
 * Outlook sees a whole day ending at the next midnight.
 */
using System;
using SIS = Sage.OtlSyncFramework;
using SAE = Sage.ExceptionHandling;
using SUT = Sage.Utilities;
using OTL = Microsoft.Office.Interop.Outlook;

namespace Sage.CrmOtlPlugin
{
    internal class VelneNix
    {
        /// <summary>
        /// High and low map to their names; every other importance value becomes "Normal".
        /// </summary>
        public static string ConvertImportanceLevelToCRM(OTL.OlImportance aImportance)
        {
            if (aImportance == OTL.OlImportance.olImportanceLow)
                return "Low";
            else if (aImportance == OTL.OlImportance.olImportanceHigh)
                return "High";
            else
                return "Normal";
        }

        /// <summary>
        /// The comparison is case-insensitive, and any other text, including an empty string,
        /// yields normal importance; a null argument throws NullReferenceException from the
        /// instance Equals call.
        /// </summary>
        public static OTL.OlImportance ConvertImportanceLevelToOTL(string aImportance)
        {
            if (aImportance.Equals("low", StringComparison.OrdinalIgnoreCase))
                return OTL.OlImportance.olImportanceLow;
            else if (aImportance.Equals("high", StringComparison.OrdinalIgnoreCase))
                return OTL.OlImportance.olImportanceHigh;
            else
                return OTL.OlImportance.olImportanceNormal;
        }


        /// <summary>
        /// Not-started, waiting and deferred Outlook statuses all collapse to "Pending", which
        /// ConvertStatusToOTL maps back to not-started, so those states do not survive a round
        /// trip.
        /// </summary>
        public static string ConvertStatusToCRM(OTL.OlTaskStatus aTaskStatus)
        {
            if (aTaskStatus == OTL.OlTaskStatus.olTaskInProgress)
                return "InProgress";
            else if (aTaskStatus == OTL.OlTaskStatus.olTaskComplete)
                return "Complete";
            else
                return "Pending";
        }

        /// <summary>
        /// The comparison is case-insensitive; "pending" and any unrecognized text both give
        /// not-started, and null throws NullReferenceException.
        /// </summary>
        public static OTL.OlTaskStatus ConvertStatusToOTL(string aTaskStatus)
        {
            if (aTaskStatus.Equals("inprogress", StringComparison.OrdinalIgnoreCase))
                return OTL.OlTaskStatus.olTaskInProgress;
            else if (aTaskStatus.Equals("complete", StringComparison.OrdinalIgnoreCase))
                return OTL.OlTaskStatus.olTaskComplete;
            else if (aTaskStatus.Equals("pending", StringComparison.OrdinalIgnoreCase))
                return OTL.OlTaskStatus.olTaskNotStarted;
            else
                return OTL.OlTaskStatus.olTaskNotStarted;
        }

        /// <summary>
        /// Only adjusts a copy made by the copy constructor and leaves the input unmodified. A
        /// pattern without an end date, a daily pattern with interval 0 or below, a yearly pattern
        /// or any other unlisted type is rejected with a SageAdvException.
        /// </summary>
        public static SIS.SOSF_RecurencePattern ConvertRecurrencePatternToCRM(SIS.SOSF_RecurencePattern aOtlPattern)
        {
            SIS.SOSF_RecurencePattern CrmRecPattern = new SIS.SOSF_RecurencePattern(aOtlPattern);

            // This check runs first, so even an otherwise supported pattern fails when it has no
            // end date.
            if (!SUT.TorviVex.IsDateSet(aOtlPattern.DateTimeTo))
            {
                throw new SAE.SageAdvException("Incompatible recurrence pattern (no end date)", "MJ1066", SAE.SageExceptionImportanceLevel.ilMajorError, false);
            }

            // Daily and weekly patterns with a positive interval, and monthly patterns, pass
            // through unchanged.
            if (aOtlPattern.RecurrenceType == OTL.OlRecurrenceType.olRecursDaily && aOtlPattern.Interval > 0)
            {
            }
            else if (aOtlPattern.RecurrenceType == OTL.OlRecurrenceType.olRecursWeekly && aOtlPattern.Interval == 0)
            {
                // An Outlook weekly pattern with interval 0 becomes a CRM daily pattern with
                // interval 0; ConvertRecurrencePatternToOTL turns that exact combination back into
                // weekly.
                CrmRecPattern.RecurrenceType = OTL.OlRecurrenceType.olRecursDaily;
            }
            else if (aOtlPattern.RecurrenceType == OTL.OlRecurrenceType.olRecursWeekly && aOtlPattern.Interval > 0)
            {
            }
            else if (aOtlPattern.RecurrenceType == OTL.OlRecurrenceType.olRecursMonthly)
            {
            }
            else if (aOtlPattern.RecurrenceType == OTL.OlRecurrenceType.olRecursMonthNth)
            {
                // CRM stores the day of week as an index (Sunday = 1 ... Saturday = 7)
                switch (aOtlPattern.DaysOfWeek)
                {
                    // Outlook's OlDaysOfWeek values are bit flags (Sunday 1, Monday 2, Tuesday 4 …
                    // Saturday 64), so Sunday and Monday already equal their CRM index and are
                    // kept as they are, while the other days are cast to indices 3 to 7. A mask
                    // that combines several days matches no case and throws.
                    case OTL.OlDaysOfWeek.olMonday:
                        CrmRecPattern.DaysOfWeek = OTL.OlDaysOfWeek.olMonday;
                        break;
                    case OTL.OlDaysOfWeek.olTuesday:
                        CrmRecPattern.DaysOfWeek = (OTL.OlDaysOfWeek)3;
                        break;
                    case OTL.OlDaysOfWeek.olWednesday:
                        CrmRecPattern.DaysOfWeek = (OTL.OlDaysOfWeek)4;
                        break;
                    case OTL.OlDaysOfWeek.olThursday:
                        CrmRecPattern.DaysOfWeek = (OTL.OlDaysOfWeek)5;
                        break;
                    case OTL.OlDaysOfWeek.olFriday:
                        CrmRecPattern.DaysOfWeek = (OTL.OlDaysOfWeek)6;
                        break;
                    case OTL.OlDaysOfWeek.olSaturday:
                        CrmRecPattern.DaysOfWeek = (OTL.OlDaysOfWeek)7;
                        break;
                    case OTL.OlDaysOfWeek.olSunday:
                        CrmRecPattern.DaysOfWeek = OTL.OlDaysOfWeek.olSunday;
                        break;
                    default:
                        throw new SAE.SageAdvException("Incompatible recurrence pattern (bad day of week pattern)", "MJ1064", SAE.SageExceptionImportanceLevel.ilMajorError, false);
                }
            }
            else
            {
                throw new SAE.SageAdvException("Incompatible recurrence pattern", "MJ1065", SAE.SageExceptionImportanceLevel.ilMajorError, false);
            }

            return CrmRecPattern;
        }

        /// <summary>
        /// Reverses ConvertRecurrencePatternToCRM on a copy of the input; yearly and other unlisted
        /// types throw.
        /// </summary>
        public static SIS.SOSF_RecurencePattern ConvertRecurrencePatternToOTL(SIS.SOSF_RecurencePattern aCRMRecurrencePattern)
        {
            SIS.SOSF_RecurencePattern OutlookRecPattern = new SIS.SOSF_RecurencePattern(aCRMRecurrencePattern);

            switch (aCRMRecurrencePattern.RecurrenceType)
            {
                case OTL.OlRecurrenceType.olRecursDaily:
                    // Daily with interval 0 comes only from an Outlook weekly interval-0 pattern,
                    // so it is restored to weekly.
                    if (aCRMRecurrencePattern.Interval == 0)
                    {
                        OutlookRecPattern.RecurrenceType = OTL.OlRecurrenceType.olRecursWeekly;
                    }
                    break;
                case OTL.OlRecurrenceType.olRecursWeekly:
                    break;
                case OTL.OlRecurrenceType.olRecursMonthly:
                    break;
                case OTL.OlRecurrenceType.olRecursMonthNth:
                    // Turns the CRM index back into an Outlook flag as 2^(index-1): index 3 gives
                    // 4 (olTuesday), and index 7 gives 64 (olSaturday).
                    OutlookRecPattern.DaysOfWeek = (OTL.OlDaysOfWeek)Math.Pow(2d, (int)(aCRMRecurrencePattern.DaysOfWeek-1));
                    break;

                default:
                    throw new SAE.SageAdvException("Recurring pattern not supported", "MML91", SAE.SageExceptionImportanceLevel.ilMajorError, false);
            }

            return OutlookRecPattern;
        }

        /// <summary>
        /// A date that IsDateSet reports as unset becomes OLE Automation date 0, which
        /// ConvertDateTimeToOTL turns back into DateNotSet.
        /// </summary>
        public static DateTime ConvertDateTimeToCRM(DateTime aDate)
        {
            if (!SUT.TorviVex.IsDateSet(aDate))
                return DateTime.FromOADate(0);

            return aDate;
        }

        public static DateTime ConvertDateTimeToOTL(DateTime aDate)
        {
            // Any date whose OLE Automation value is exactly 0 counts as unset.
            if (aDate.ToOADate() == 0)
                return SUT.TorviVex.DateNotSet;

            return aDate;
        }

        /// <summary>
        /// True when the start is exactly midnight and the span is over 0.996 and at most 1 day.
        /// The lower bound admits the CRM form that ends at 23:55, because 1435 of 1440 minutes is
        /// about 0.9965 day.
        /// </summary>
        public static bool IsAllDayEvent(DateTime aDateTimeFrom, DateTime aDateTimeTo)
        {
            return    aDateTimeTo.ToOADate() - aDateTimeFrom.ToOADate() <= 1d &&
                      aDateTimeTo.ToOADate() - aDateTimeFrom.ToOADate() >  0.996 &&
                      aDateTimeFrom.ToOADate() - Math.Floor(aDateTimeFrom.ToOADate()) == 0;
        }

        /// <summary>
        /// For all-day events the end is pulled back five minutes, so a next-day 00:00 becomes
        /// 23:55 of the start day, the form that IsAllDayEvent recognizes.
        /// </summary>
        public static DateTime ConvertEndDateTimeToCrm(DateTime aDateTimeTo, bool aAllDayEvent)
        {
            if (aAllDayEvent)
                return aDateTimeTo.Subtract(new TimeSpan(0, 5, 0));
            else
                return aDateTimeTo;
        }

        /// <summary>
        /// The arguments are rewritten only when the span looks like a whole day; otherwise all
        /// three are left as passed, so aAllDayEvent is never cleared here.
        /// </summary>
        public static void ConvertEventDatesToOTL(ref DateTime aDateTimeFrom, ref DateTime aDateTimeTo, ref bool aAllDayEvent)
        {
            if (IsAllDayEvent(aDateTimeFrom, aDateTimeTo))
            {
                aDateTimeFrom = DateTime.FromOADate(Math.Floor(aDateTimeFrom.ToOADate()));
                // Uses the start that was just floored, so the end becomes exactly the following
                // midnight whether the incoming end was 23:55 or 24:00.
                aDateTimeTo = DateTime.FromOADate(Math.Floor(aDateTimeFrom.ToOADate()) + 1);
                aAllDayEvent = true;
            }
        }


        /// <summary>
        /// Undoes ConvertRecurrenceEndDateTimeToCrm: a midnight start with a 23:55 end is truncated
        /// to midnight of the end's day, and any other pair is left alone.
        /// </summary>
        public static void ConvertRecurrenceEndDateTimeToOTL(DateTime aDateTimeFrom, ref DateTime aDateTimeTo)
        {
            if (aDateTimeFrom.Hour == 0 && aDateTimeFrom.Minute == 0 && aDateTimeTo.Hour == 23 && aDateTimeTo.Minute == 55)
            {
                aDateTimeTo = DateTime.FromOADate(Math.Floor(aDateTimeTo.ToOADate()));
            }
        }

        public static DateTime ConvertRecurrenceEndDateTimeToCrm(DateTime aDateTimeFrom, DateTime aDateTimeTo)
        {
            // When both times are midnight, the end is pushed to 23:55 of the same day, so an end
            // of 00:00 becomes 23:55 on that date.
            if (aDateTimeTo.Hour == 0 && aDateTimeTo.Minute == 0 && aDateTimeFrom.Hour == 0 && aDateTimeFrom.Minute == 0)
                return aDateTimeTo.Add(new TimeSpan(23, 55, 0));
            else
                return aDateTimeTo;
        }
    }
}
