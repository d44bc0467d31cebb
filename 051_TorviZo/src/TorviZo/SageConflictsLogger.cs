/*
 * Records a conflict between an Outlook item and its Sage counterpart through the
 * IOutlookCRMPlugin passed in. It writes one header row, and the returned ID ties together a
 * series of detail rows, each naming a translated field with the Outlook value and the Sage value
 * as text. The two public methods, for appointments and tasks, first reject any resolving mode
 * other than cmNone or cmOutlookWins. They then store the plugin in a static field that the
 * private helpers read, pick the modifier and subject for the header, and add the field rows. All
 * state is static and shared between calls.
 */
using System;
using Sage.Translations;
using Sage.StandaloneUtilities;
using Sage.ExceptionHandling;

//import enums
using SageSyncDirections = TorviZo.SageSyncDirections;
using SageSyncObjectTypes = TorviZo.SageSyncObjectTypes;
using SageConflictType = TorviZo.SageConflictType;
using SageExceptionImportanceLevel = Sage.ExceptionHandling.SageExceptionImportanceLevel;
using SageConflictResolvingModes = TorviZo.SageConflictResolvingModes;
using SageExceptionReportingLevel = Sage.ExceptionHandling.SageExceptionReportingLevel;
using SageIntegratedItemType = TorviZo.SageIntegratedItemType;

namespace TorviZo
{
    /// <summary>
    /// Static-only class; the private constructor prevents creating instances.
    /// </summary>
    public class SageConflictsLogger
    {
        private SageConflictsLogger()
        {
        }

        private static String Trans(String aOldString)
        {
            return BelneNia.GetTrans(aOldString);
        }
        
        /// <summary>
        /// Converts both modification dates to OLE Automation doubles and the enums to int for the
        /// plugin call. It returns the plugin's conflict ID string, which AddConflictDetails uses
        /// to attach rows. It throws MML86 when the stored plugin is null, that is, when the public
        /// method was given a null plugin.
        /// </summary>
        private static String CreateConflictHeader(SageIntegratedItemType lItemType,
                                                   SageConflictType lConflictType, 
                                                   System.DateTime aSageModificationDate,
                                                   System.DateTime aOTLModificationDate,
                                                   String aModifiedBy,
                                                   String aSageID,
                                                   String aOTLID,
                                                   String aDescription,
                                                   SageConflictResolvingModes aConflictResolvingMode)
        {
          if (DelphiPlugin == null)
            throw new SageAdvException("Conflict logger wasnt initialized properly",
              "MML86",
              SageExceptionImportanceLevel.ilMajorError,
              false);


          return DelphiPlugin.CreateConflictHeader((int)lItemType, (int)lConflictType,
                                                   aSageModificationDate.ToOADate(),
                                                   aOTLModificationDate.ToOADate(), aModifiedBy,
                                                   aSageID, aOTLID,
                                                   aDescription,
                                                   (int)aConflictResolvingMode);
        }
        
        private static String AddConflictDetails(String aConflictID, String aFieldName,
                                                 String aOutlookValue, String aSageValue)
        {

          // Same null guard as the header, under MML87; both callers ignore the returned string.
          if(DelphiPlugin == null)
            throw new SageAdvException( "Conflict logger wasnt initialized properly",
                "MML87",
                SageExceptionImportanceLevel.ilMajorError,
                false );


          return DelphiPlugin.AddConflictDetails(aConflictID, aFieldName,
            aOutlookValue, aSageValue);


        }

        /// <summary>
        /// Set at the start of each public Log call and read by the helpers; being static, it is
        /// shared by concurrent calls even when they pass different plugins.
        /// </summary>
        private static crmoutlookplugin.IOutlookCRMPlugin DelphiPlugin = null;

        /// <summary>
        /// Only cmNone and cmOutlookWins pass; for example, cmOrganizerWins throws MML88 before
        /// anything is written.
        /// </summary>
        private static void ValidateData(SageConflictResolvingModes aConflictResolvingMode)
        {
            if (aConflictResolvingMode != SageConflictResolvingModes.cmNone
                && aConflictResolvingMode != SageConflictResolvingModes.cmOutlookWins)
              throw new SageAdvException("This conflict resolving mode is not acceptes when logging", "MML88",
                SageExceptionImportanceLevel.ilMajorError,
                false);

        }


        public static void LogAppointmentConflict(ValroTo aIntegrator,
                                                  crmoutlookplugin.IOutlookCRMPlugin aDelphiPlugin,
                                                  SageIntegratedAppointment aOTLAppointment,
                                                  SageIntegratedAppointment aSageAppointment,
                                                  SageConflictResolvingModes aConflictResolvingMode)
        {
            ValidateData(aConflictResolvingMode);

            DelphiPlugin = aDelphiPlugin;

            //recurrence handling
            SageRecurencePattern lPatternOTL = null;
            // A side gets a pattern only when it is a SageIntegratedRecurringAppointment;
            // otherwise it stays null, and the null checks later choose which detail rows are
            // written.
            if(aOTLAppointment is SageIntegratedRecurringAppointment)
              lPatternOTL = ((SageIntegratedRecurringAppointment)aOTLAppointment).Pattern;
            SageRecurencePattern lPatternSage = null;
            if(aSageAppointment is SageIntegratedRecurringAppointment)
              lPatternSage = ((SageIntegratedRecurringAppointment)aSageAppointment).Pattern;

            String lModifiedBy = "";
            String lSubject = "";

            // With cmNone, or when the Outlook copy is declined or deleted, the header names the
            // Sage modifier and the Sage subject. Otherwise it names the integrator's current user
            // address and the Outlook subject.
            if ((aConflictResolvingMode == SageConflictResolvingModes.cmNone)||
              (aOTLAppointment.Declined)||(aOTLAppointment.Deleted) )
            {
                lModifiedBy = aSageAppointment.ModifiedBy;
                lSubject = aSageAppointment.Subject;
            }
            else
            {
                lModifiedBy = aIntegrator.CurrentUserEmailAddress;
                lSubject = aOTLAppointment.Subject;
            }

            // The "???" substitute is used only in the header; the Subject detail row still gets
            // the raw values.
            if (lSubject == "") 
            {
                lSubject = "???";
            }

            // The header must be created first, because its returned ID keys every detail row that
            // follows.
            String lConflictID = CreateConflictHeader(SageIntegratedItemType.sitAppointment,
                SageConflictType.sctModification,
                aSageAppointment.ModificationDate,
                aOTLAppointment.ModificationDate,
                lModifiedBy,
                aSageAppointment.SageServerID.ToString(),
                aOTLAppointment.OutlookEntryID,
                lSubject,
                aConflictResolvingMode);

            //handling nonrecurring appointments
            if ((lPatternOTL == null)&&(lPatternSage==null))
            {
                // Reached only when neither side has a pattern; these three rows use the
                // appointments' own start and end.
                AddConflictDetails(lConflictID, Trans("OF_Start"),
                    aOTLAppointment.DateTimeFrom.ToString(), aSageAppointment.DateTimeFrom.ToString());
                AddConflictDetails(lConflictID, Trans("OF_End"),
                    aOTLAppointment.DateTimeTo.ToString(), aSageAppointment.DateTimeTo.ToString());
                AddConflictDetails(lConflictID, Trans("OF_AllDayEvent"),
                    aOTLAppointment.IsAllDayevent(aOTLAppointment.DateTimeFrom, aOTLAppointment.DateTimeTo).ToString(),
                    aSageAppointment.IsAllDayevent(aSageAppointment.DateTimeFrom, aSageAppointment.DateTimeTo).ToString());
            }
            else
            {//handling recunrring apointments
                // Reached when at least one side recurs. A side without a pattern contributes
                // empty strings, so a recurring-versus-single conflict shows values in one column
                // only.
                AddConflictDetails(lConflictID, Trans("OF_RecurrenceInterval"),
                  (lPatternOTL!=null)?lPatternOTL.Interval.ToString():"",
                  (lPatternSage!=null)?lPatternSage.Interval.ToString():"");

                AddConflictDetails(lConflictID, Trans("OF_RecurrenceType"),
                    (lPatternOTL!=null)?lPatternOTL.RecurrenceType.ToString():"",
                    (lPatternSage!=null)?lPatternSage.RecurrenceType.ToString():"");

                AddConflictDetails(lConflictID, Trans("OF_RecurrenceDayMask"),
                    (lPatternOTL!=null)?lPatternOTL.DayOfMonth.ToString():"",
                    (lPatternSage!=null)?lPatternSage.DayOfMonth.ToString():"");

                AddConflictDetails(lConflictID, Trans("OF_RecurrenceWeekMask"),
                    (lPatternOTL!=null)?lPatternOTL.DaysOfWeek.ToString():"",
                    (lPatternSage!=null)?lPatternSage.DaysOfWeek.ToString():"");
                
                AddConflictDetails(lConflictID, Trans("OF_RecurrenceInstance"),
                    (lPatternOTL!=null)?lPatternOTL.Instance.ToString():"",
                    (lPatternSage!=null)?lPatternSage.Instance.ToString():"");

                // "H:m:s" does not pad, so 9:05:00 appears as "9:5:0".
                AddConflictDetails(lConflictID, Trans("OF_StartTime"),
                    (lPatternOTL!=null)?lPatternOTL.DateTimeFrom.ToString("H:m:s"):"",
                    (lPatternSage!=null)?lPatternSage.DateTimeFrom.ToString("H:m:s"):"");

                AddConflictDetails(lConflictID, Trans("OF_EndTime"),
                    (lPatternOTL!=null)?lPatternOTL.DateTimeTo.ToString("H:m:s"):"",
                    (lPatternSage!=null)?lPatternSage.DateTimeTo.ToString("H:m:s"):"");
                // Computed from the appointments' own start and end, not from the pattern.
                AddConflictDetails(lConflictID, Trans("OF_AllDayEvent"),
                    aOTLAppointment.IsAllDayevent(aOTLAppointment.DateTimeFrom, aOTLAppointment.DateTimeTo).ToString(),
                    aSageAppointment.IsAllDayevent(aSageAppointment.DateTimeFrom, aSageAppointment.DateTimeTo).ToString());
                // Pattern dates use the current thread culture's short date pattern, so the text
                // follows the user's locale.
                AddConflictDetails(lConflictID, Trans("OF_PatternStartDate"),
                  (lPatternOTL!=null)?lPatternOTL.DateTimeFrom.ToString(System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern):"",
                  (lPatternSage!=null)?lPatternSage.DateTimeFrom.ToString(System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern):"");
                AddConflictDetails(lConflictID, Trans("OF_PatternEndDate"),
                  (lPatternOTL!=null)?lPatternOTL.DateTimeTo.ToString( System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern):"",
                  (lPatternSage!=null)?lPatternSage.DateTimeTo.ToString(System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern):"");
            }

            // These rows are added for every appointment, recurring or not.
            AddConflictDetails(lConflictID, Trans("OF_Subject"),
                aOTLAppointment.Subject, aSageAppointment.Subject);
            
            AddConflictDetails(lConflictID, Trans("OF_Body"),
                aOTLAppointment.Body, aSageAppointment.Body);
            AddConflictDetails(lConflictID, Trans("OF_ReminderMinutesBeforeStart"),
                aOTLAppointment.Reminder.ToString(), aSageAppointment.Reminder.ToString());
            AddConflictDetails(lConflictID, Trans("OF_ReminderTurnedOn"),
                aOTLAppointment.ReminderOn.ToString(), aSageAppointment.ReminderOn.ToString());
            AddConflictDetails(lConflictID, Trans("OF_Sensivity"),
                aOTLAppointment.Sensitivity.ToString(), aSageAppointment.Sensitivity.ToString());
            AddConflictDetails(lConflictID, Trans("OF_Importance"),
                aOTLAppointment.ImportanceLevel.ToString(), aSageAppointment.ImportanceLevel.ToString());
            // Compares only the number of recipients on each side, not who they are.
            AddConflictDetails(lConflictID, Trans("OF_AttendeesCount"),
                aOTLAppointment.Recipients.Count.ToString(), aSageAppointment.Recipients.Count.ToString());
        }
        
        /// <summary>
        /// Same flow as LogAppointmentConflict but for tasks, with no recurrence rows and no "???"
        /// subject substitute.
        /// </summary>
        public static void LogTaskConflict(ValroTo aIntegrator,
                                           crmoutlookplugin.IOutlookCRMPlugin aDelphiPlugin,
                                           SageIntegratedTask aOTLTask,
                                           SageIntegratedTask aSageTask,
                                           SageConflictResolvingModes aConflictResolvingMode)
        {
            ValidateData(aConflictResolvingMode);

            DelphiPlugin = aDelphiPlugin;

            String lModifiedBy = "";
            String lSubject = "";

            if (aConflictResolvingMode == SageConflictResolvingModes.cmSageServerWins)
            {
                lModifiedBy = aSageTask.ModifiedBy;
                lSubject = aSageTask.Subject;
            }
            else
            {
                lModifiedBy = aIntegrator.CurrentUserEmailAddress;
                lSubject = aOTLTask.Subject;
            }

            String lConflictID = CreateConflictHeader(SageIntegratedItemType.sitTask,
                SageConflictType.sctModification, aSageTask.ModificationDate, 
                aOTLTask.ModificationDate,
                lModifiedBy, aSageTask.SageServerID.ToString(), aOTLTask.OutlookEntryID,
                lSubject,
                aConflictResolvingMode);

            // Dates use the default ToString, so their text follows the current culture.
            AddConflictDetails(lConflictID, Trans("OF_StartDate"),
                aOTLTask.DateFrom.ToString(),
                aSageTask.DateFrom.ToString());

            AddConflictDetails(lConflictID, Trans("OF_DueDate"), 
                aOTLTask.DateTo.ToString(), aSageTask.DateTo.ToString());
            AddConflictDetails(lConflictID, Trans("OF_Subject"),
                aOTLTask.Subject, aSageTask.Subject);
            AddConflictDetails(lConflictID, Trans("OF_Body"),
                aOTLTask.Body, aSageTask.Body);
            // The Reminder row compares the on/off flags. The ReminderTime row that follows
            // compares the two times only when at least one side has a reminder on; otherwise both
            // columns get the Sage time, so that row shows no difference.
            AddConflictDetails(lConflictID, Trans("OF_Reminder"),
                aOTLTask.ReminderOn.ToString(), aSageTask.ReminderOn.ToString());

            //if the option wasnt checked - the reminder wont make any impact over server data
            if(aOTLTask.ReminderOn || aSageTask.ReminderOn)
                AddConflictDetails(lConflictID, Trans("OF_ReminderTime"),
                    aOTLTask.Reminder.ToString(), aSageTask.Reminder.ToString());
            else
                AddConflictDetails(lConflictID, Trans("OF_ReminderTime"),
                     aSageTask.Reminder.ToString(), aSageTask.Reminder.ToString());

            AddConflictDetails(lConflictID, Trans("OF_Sensivity"),
                aOTLTask.Sensitivity.ToString(), aSageTask.Sensitivity.ToString());
            AddConflictDetails(lConflictID, Trans("OF_Importance"),
                aOTLTask.ImportanceLevel.ToString(), aSageTask.ImportanceLevel.ToString());
            AddConflictDetails(lConflictID, Trans("OF_Status"),
                aOTLTask.Status.ToString(), aSageTask.Status.ToString());

        }

    }


}
