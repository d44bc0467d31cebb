/*
 * Converts an Outlook task into a plain set of task fields and back, and records sync conflicts
 * between Outlook and Sage copies of appointments, tasks and contacts. SOSF_IntegratedTask fills
 * its public fields from a TaskItem and builds a field string for comparison. It can also locate a
 * matching Outlook task by entry ID, by the item-ID user property, or by subject and due date. Its
 * SaveInOutlook() looks the item up, writes or deletes it through the overload, and touches the ID
 * mapper only when that write succeeded. SOSF_ConflictsLogger is static-only: each Log method
 * validates the resolving mode, builds a header stamped with the shared SessionID, attaches
 * Outlook/Sage value pairs per field, and inserts the header at the front of the shared conflict
 * headers list.
 */
using Sage.ExceptionHandling;
using Sage.Utilities;
using Sage.Utilities.Localization;
using Microsoft.Win32;
using Microsoft.Office.Interop.Outlook;
using System;
using System.Runtime.Serialization.Formatters.Soap;
using System.Windows.Forms;
using System.Threading;
using System.Text;

namespace Sage.OtlSyncFramework
{
 #region Business classes
// ============= Task operations ==============

	/// <summary>
	/// Wrapper for Outlook.TaskItem
	/// </summary>
	public class SOSF_IntegratedTask : SOSF_IntegratedItem
	{
		/// <summary>
		/// DateFrom and DateTo start as DateTime.MinValue, whose OLE Automation value is 0, so
		/// SaveCommonProperties treats an unset date the same as a zero date and replaces it before
		/// writing.
		/// </summary>
		public DateTime DateFrom = DateTime.MinValue;
		public DateTime DateTo = DateTime.MinValue;
		public string Subject = "";
		public string Body = "";
		public int PercentComplete = 0;
		public OlImportance ImportanceLevel = OlImportance.olImportanceNormal;
		public OlSensitivity Sensitivity = OlSensitivity.olNormal;
		public OlTaskStatus Status = OlTaskStatus.olTaskNotStarted;
		/// <summary>
		/// Reminder only counts while ReminderOn is true: CRC32String leaves it out and
		/// SaveCommonProperties skips writing it when the reminder is off.
		/// </summary>
		public DateTime Reminder = DateTime.MinValue;
		public bool ReminderOn = false;

		/// <summary>
		/// Copies every task property from Outlook into this object, turning a null subject or body
		/// into "" so later Trim calls do not fail. OutlookUniqueID is read from the item-ID user
		/// property only while it is still 0, so an ID already known is never overwritten.
		/// UInt32.Parse throws for a non-numeric property value, and nothing here catches it.
		/// </summary>
		internal virtual void ReadFromTaskItem(TaskItem aTask)
		{
			SOSF_OutlookIntegrator.Logger.Log("MJ965", "Reading Task from Outlook item:" + aTask.Subject);
			this.OutlookEntryID = aTask.EntryID;
			this.DateFrom = aTask.StartDate;
			this.DateTo = aTask.DueDate;
			this.Subject = SageUtilities.Null2String(aTask.Subject);
			this.Body = SageUtilities.Null2String(aTask.Body);
			this.ImportanceLevel = aTask.Importance;
			this.PercentComplete = aTask.PercentComplete;
			this.Sensitivity = aTask.Sensitivity;
			this.Status = aTask.Status;
			this.Reminder = aTask.ReminderTime;
			this.ReminderOn = aTask.ReminderSet;
			this.ModificationDate = aTask.LastModificationTime;
			if (this.OutlookUniqueID == 0)
			{
				UserProperty lUP = aTask.UserProperties.Find(SageOtlConstants.UP_ITEMID, true);
				if (lUP != null)
					this.OutlookUniqueID = UInt32.Parse(lUP.Value.ToString());
			}
		}

		/// <summary>
		/// Dates are reduced to day precision with "ddMMyyyy", so a change of time of day alone
		/// does not alter the string. Status goes through GetUnifiedStatus, so a deferred task and
		/// a not-started task produce the same "stat:" text. The reminder time is appended only
		/// while the reminder is on, so changing the time of a disabled reminder leaves the string
		/// unchanged.
		/// </summary>
		public override StringBuilder CRC32String()
		{
			StringBuilder rValue = new StringBuilder();
			rValue.Append("from:" + this.DateFrom.ToString("ddMMyyyy"));
			rValue.Append("to:" + this.DateTo.ToString("ddMMyyyy"));
			rValue.Append("subj:" + this.Subject);
			rValue.Append("body:" + this.Body);
			rValue.Append("implvl:" + this.ImportanceLevel);
			rValue.Append("pccompl:" + this.PercentComplete);
			rValue.Append("sens:" + this.Sensitivity);
			rValue.Append("stat:" + this.GetUnifiedStatus());
			if (this.ReminderOn)
				rValue.Append("remind:" + this.Reminder);
			rValue.Append("remind_on:" + SageUtilities.BoolToXML(this.ReminderOn));
			return rValue;
		}

		/// <summary>
		/// Conflict detection compares exactly the same fields as ordinary change detection.
		/// </summary>
		public override StringBuilder CRC32StringForConflicts()
		{
			return CRC32String();
		}

		/// <summary>
		/// Keeps not-started, in-progress and complete, and folds every other status (such as
		/// deferred or waiting) into not-started. This matches SaveCommonProperties, which will not
		/// overwrite those Outlook statuses with not-started. Example: olTaskWaiting returns
		/// olTaskNotStarted.
		/// </summary>
		public OlTaskStatus GetUnifiedStatus()
		{
			if ((this.Status == OlTaskStatus.olTaskNotStarted) ||
				(this.Status == OlTaskStatus.olTaskInProgress) ||
				(this.Status == OlTaskStatus.olTaskComplete))
				return this.Status;
			else
				return OlTaskStatus.olTaskNotStarted;
		}

		/// <summary>
		/// Diagnostic text only, with the body cut to 100 characters to keep log lines short.
		/// </summary>
		public override string ToString()
		{
			StringBuilder lSb = new StringBuilder();
			lSb.Append("TYPE:SageIntegratedTask;");
			lSb.Append(base.ToString());
			lSb.Append(";From:" + DateFrom);
			lSb.Append(";To:" + DateTo);
			lSb.Append(";Subject:" + Subject);
			lSb.Append(";Body(100):" + SageUtilities.Cut(Body, 100));
			lSb.Append("ENDTYPE:SageIntegratedTask;");
			return lSb.ToString();
		}

		/// <summary>
		/// Tries three lookups in order and stops at the first hit. The first is the stored entry
		/// ID, tried only when the ID mapper has an entry for this server ID. The second is the
		/// item-ID user property, when OutlookUniqueID is non-zero. The third is subject plus due
		/// date. Mapper is assigned as a side effect even when nothing is found. On a match, the
		/// Outlook entry ID is stored and true is returned.
		/// </summary>
		public override bool DeduplicateInOutlook()
		{
			bool rValue = false;
			TaskItem lTaskOTL = null;
			Mapper = SOSF_OutlookIntegrator.IDMapper.FindUsingServerID(this.SageServerID, SOSF_MappedItemType.itTask);
			if (Mapper != null)
				lTaskOTL = (TaskItem)this.FindOutlookItemUsingOutlookEntryID(this.OutlookEntryID, SOSF_OutlookIntegrator.Instance().TasksFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
			if (lTaskOTL == null && this.OutlookUniqueID != 0)
				lTaskOTL = (TaskItem)this.FindOutlookItemUsingCondition(
					string.Format("[{0}]='{1}'", SageOtlConstants.UP_ITEMID, this.OutlookUniqueID), SOSF_OutlookIntegrator.Instance().TasksFolder);
			if (lTaskOTL == null)
			{
				StringBuilder lQF = new StringBuilder();
				// Double quotes inside the subject are doubled so they stay inside the quoted
				// filter value; the subject is trimmed because SaveCommonProperties writes it
				// trimmed.
				lQF.Append("[Subject] = \"" + this.Subject.Trim().Replace("\"", "\"\"") + "\"");
				// The due date joins the filter only when it lies within 1000 days of now in
				// either direction. Example: an unset DateTo (MinValue) is hundreds of thousands
				// of days in the past, so the first test fails and the match uses the subject
				// alone. The date is formatted with the current culture's short date pattern.
				if ((DateTime.Now.Subtract(this.DateTo) < new TimeSpan(1000, 0, 0, 0)) && (this.DateTo.Subtract(DateTime.Now) < new TimeSpan(1000, 0, 0, 0)))
					lQF.Append(" and [DueDate] = \"" + this.DateTo.ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern) + "\"");
				lTaskOTL = (TaskItem)this.FindOutlookItemUsingCondition(lQF.ToString(), SOSF_OutlookIntegrator.Instance().TasksFolder);
			}
			rValue = lTaskOTL != null;
			if (rValue)
				this.OutlookEntryID = lTaskOTL.EntryID;
			return rValue;
		}

		/// <summary>
		/// Mutates DateFrom and DateTo on this object as well as writing them to the item. A zero
		/// date becomes the value 949998. If DateFrom is below that value and later than DateTo,
		/// DateTo is raised to DateFrom. Example: start 10 March, due 5 March gives due 10 March. A
		/// null item is skipped apart from the log lines.
		/// </summary>
		protected virtual void SaveCommonProperties(TaskItem aTaskItem)
		{
			SOSF_OutlookIntegrator.Logger.Log("MML83", "Setup common data - Begin");
			if (aTaskItem != null)
			{
				if (DateFrom.ToOADate()==0)
					DateFrom = DateTime.FromOADate(949998);
				if (DateTo.ToOADate() == 0)
					DateTo = DateTime.FromOADate(949998);
				if ((DateFrom.ToOADate() < 949998) && (DateFrom > DateTo))
					DateTo = DateFrom;
				aTaskItem.StartDate = DateFrom;
				aTaskItem.DueDate = DateTo;
				aTaskItem.Subject = Subject.Trim();
				aTaskItem.Body = Body.Trim();
				aTaskItem.PercentComplete = PercentComplete;
				aTaskItem.Importance = ImportanceLevel;
				// Only Normal and Private are ever written, and only across groups. Normal
				// replaces Outlook Private or Confidential but leaves Personal. Private replaces
				// Normal or Personal but leaves Confidential. Personal or Confidential held here
				// are never written.
				if (Sensitivity == OlSensitivity.olNormal)
				{
					if ((aTaskItem.Sensitivity == OlSensitivity.olPrivate) || (aTaskItem.Sensitivity == OlSensitivity.olConfidential))
						aTaskItem.Sensitivity = Sensitivity;
				}
				else
					if (Sensitivity == OlSensitivity.olPrivate)
					{
						if ((aTaskItem.Sensitivity == OlSensitivity.olNormal) || (aTaskItem.Sensitivity == OlSensitivity.olPersonal))
							aTaskItem.Sensitivity = Sensitivity;
					}
				// A not-started status leaves an Outlook task that is not started, deferred or
				// waiting as it is, mirroring GetUnifiedStatus. Every other status is always
				// written.
				if (Status == OlTaskStatus.olTaskNotStarted)
				{
					if ((aTaskItem.Status == OlTaskStatus.olTaskNotStarted) || (aTaskItem.Status == OlTaskStatus.olTaskDeferred) || (aTaskItem.Status == OlTaskStatus.olTaskWaiting))
					{ }//do nothing
					else
						aTaskItem.Status = Status;
				}
				else
					aTaskItem.Status = Status;
				if (ReminderOn)
					aTaskItem.ReminderTime = Reminder;
				// ReminderSet is always written, so turning the reminder off here clears it in
				// Outlook even though ReminderTime is left untouched.
				aTaskItem.ReminderSet = ReminderOn;
			}
			SOSF_OutlookIntegrator.Logger.Log("MML84", "Setup common data - End");
		}

		/// <summary>
		/// Returns true when the entry ID or item-ID user property read back from Outlook differs
		/// from what this object held, and stores both. Example: a newly added task had no entry ID
		/// before saving, so the comparison reports a change.
		/// </summary>
		protected virtual bool ReadModifiedPropertiesFromOutlook(TaskItem aTaskItem)
		{
			bool rValue = false;
			SOSF_OutlookIntegrator.Logger.Log("MML81", "ReadModifiedPropertiesFromOutlook()->Setting task after save - Begin");
			rValue = rValue || (this.OutlookEntryID != aTaskItem.EntryID);
			this.OutlookEntryID = aTaskItem.EntryID;
			UserProperty lUP = aTaskItem.UserProperties.Find(SageOtlConstants.UP_ITEMID, true);
			if (lUP != null)
			{
				rValue = rValue || (OutlookUniqueID != UInt32.Parse(lUP.Value.ToString()));
				OutlookUniqueID = UInt32.Parse(lUP.Value.ToString());
			}
			SOSF_OutlookIntegrator.Logger.Log("MML82", "ReadModifiedPropertiesFromOutlook()->Setting task after save - End");
			return rValue;
		}

		/// <summary>
		/// A null lookup result means the item is not in the tasks folder. The overload then
		/// creates it, or, for a deleted task, does nothing and still reports success.
		/// </summary>
		public override bool SaveInOutlook()
		{
			bool rValue = false;
			TaskItem lTaskOTL = (TaskItem)this.FindOutlookItemUsingOutlookEntryID(OutlookEntryID, SOSF_OutlookIntegrator.Instance().TasksFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
			SOSF_OutlookIntegrator.Logger.Log("MML78", "SaveInOutlook()->Item found:" + (lTaskOTL != null).ToString());
			rValue = this.SaveInOutlook(lTaskOTL);
			// Mapper changes follow only a successful write, so a failed save leaves the existing
			// mapping as it was.
			if (rValue)
			{
				if (Deleted)
					RemoveItemFromMapper();
				else
					SaveItemInMapper();
			}
			return rValue;
		}

		/// <summary>
		/// Any exception is logged as a minor error and turns the result into false, which stops
		/// the caller from updating the mapper. A deleted task with no Outlook item succeeds
		/// without doing anything.
		/// </summary>
		public virtual bool SaveInOutlook(TaskItem aTaskItem)
		{
			bool rValue = true;
			try
			{
				if (Deleted)
				{
					if (aTaskItem != null)
						aTaskItem.Delete();
				}
				else
				{
					// A missing item forces Modified, so a new task is added to TasksFolder
					// instead of writing to null. An existing item is updated in place.
					Modified = Modified || (aTaskItem == null);
					if (aTaskItem == null)
						aTaskItem = (TaskItem)SOSF_OutlookIntegrator.Instance().TasksFolder.Items.Add(OlItemType.olTaskItem);
					SaveCommonProperties(aTaskItem);
					// Save is called explicitly only when UpdateTaskUserProperties returns false.
					if (!SOSF_OutlookEvents.UpdateTaskUserProperties(aTaskItem, this.OutlookUniqueID))
					{
						SOSF_OutlookIntegrator.Logger.Log("MML79", "SaveInOutlook()->Saving task");
						aTaskItem.Save();
					}
					// Runs after the write so the entry ID of a newly added item can be read back.
					// Modified is OR-ed, so a change flagged earlier stays flagged.
					Modified = ReadModifiedPropertiesFromOutlook(aTaskItem) || Modified;
				}
			}
			catch (System.Exception lEx)
			{
				rValue = false;
				SOSF_OutlookIntegrator.Logger.HandleException("MML80", lEx, SageExceptionImportanceLevel.ilMinorError);
			}
			return rValue;
		}
	}
#endregion Business classes

 #region Persist layer aka Conflict Logger
 	/// <summary>
    /// Conflicts logger
    /// </summary>
    public class SOSF_ConflictsLogger
    {
        // public members ------------------------------------
        public static string SessionID;

        // private members ------------------------------------
        private SOSF_ConflictsLogger()
        {
        }
        /// <summary>
        /// Every field label and enum value name shown in a conflict passes through here.
        /// </summary>
        private static string Trans(string aOldString)
        {
            return BelneNia.GetTrans(aOldString);
        }
        /// <summary>
        /// Maps the resolving mode to the winner stored in the header, and stamps the header with
        /// the static SessionID and the current time. Other modes throw MJ1200, but the Log methods
        /// call ValidateData first, so they never reach that throw.
        /// </summary>
        private static SOSF_ConflictHeader CreateConflictHeader(SOSF_IntegratedItemType aItemType, SOSF_ConflictType aConflictType,
            DateTime aSageModificationDate, DateTime aOTLModificationDate, string aModifiedBy,
            string aSageID, string aOTLID, string aDescription, SOSF_ConflictResolvingModes aConflictResolvingMode)
        {
            SOSF_ConflictResolvingWinner lWinner;
            switch (aConflictResolvingMode)
            {
                case SOSF_ConflictResolvingModes.cmOutlookWins:
                    lWinner = SOSF_ConflictResolvingWinner.wnOTL;
                    break;
                case SOSF_ConflictResolvingModes.cmSageServerWins:
                    lWinner = SOSF_ConflictResolvingWinner.wnServer;
                    break;
                default:
                    throw new SageAdvException("Invalid conflict resolving mode", "MJ1200", SageExceptionImportanceLevel.ilMajorError, false);
            }
            return new SOSF_ConflictHeader(SessionID, DateTime.Now, aModifiedBy, aItemType, aDescription, lWinner, aConflictType, aOTLModificationDate, aSageModificationDate, aSageID, aOTLID, aConflictResolvingMode);
        }
        private static void AddConflictDetails(SOSF_ConflictHeader aConflictHeader, string aFieldName, string aOutlookValue, string aSageValue)
        {
            aConflictHeader.Fields.Add(new SOSF_ConflictDetails(aConflictHeader, aFieldName, aOutlookValue, aSageValue));
        }
        /// <summary>
        /// Called first in each Log method so no header is built for a mode other than Sage-wins or
        /// Outlook-wins.
        /// </summary>
        private static void ValidateData(SOSF_ConflictResolvingModes aConflictResolvingMode)
        {
            if ((aConflictResolvingMode != SOSF_ConflictResolvingModes.cmSageServerWins) && (aConflictResolvingMode != SOSF_ConflictResolvingModes.cmOutlookWins))
                throw new SageAdvException("This conflict resolving mode is not accepted when logging", "MML88", SageExceptionImportanceLevel.ilMajorError, false);
        }

        // public members ------------------------------------
        public static void LogAppointmentConflict(SOSF_OutlookIntegrator aIntegrator, SOSF_IntegratedAppointment aOTLAppointment, SOSF_IntegratedAppointment aSageAppointment, SOSF_ConflictResolvingModes aConflictResolvingMode)
        {
            // Builds one header for an appointment conflict. It then adds either date rows or
            // recurrence-pattern rows, followed by the shared subject, body, reminder,
            // sensitivity, importance and attendee rows.
            ValidateData(aConflictResolvingMode);
            // A pattern is taken only from a recurring appointment; for a single appointment it
            // stays null, and the pattern rows show "" for that side.
            SOSF_RecurencePattern aRPatternOTL = null;
            if (typeof(SOSF_IntegratedRecurringAppointment).IsInstanceOfType(aOTLAppointment))
                aRPatternOTL = ((SOSF_IntegratedRecurringAppointment)aOTLAppointment).Pattern;
            SOSF_RecurencePattern aRPatternSage = null;
            if (typeof(SOSF_IntegratedRecurringAppointment).IsInstanceOfType(aSageAppointment))
                aRPatternSage = ((SOSF_IntegratedRecurringAppointment)aSageAppointment).Pattern;
            string lModifiedBy = "";
            string lSubject = "";
            // Header user and subject come from the Sage copy when Sage wins or the Outlook
            // appointment was declined or deleted; otherwise they are the current user's e-mail
            // address and the Outlook subject.
            if ((aConflictResolvingMode == SOSF_ConflictResolvingModes.cmSageServerWins) || aOTLAppointment.Declined || aOTLAppointment.Deleted)
            {
                // Sage Wins
                lModifiedBy = aSageAppointment.ModifiedBy;
                lSubject = aSageAppointment.Subject;
            }
            else
            {
                lModifiedBy = aIntegrator.CurrentUserEmailAddress;
                lSubject = aOTLAppointment.Subject;
            }
            // An empty subject is shown as "???"; the task and contact loggers make no such
            // substitution.
            if (lSubject == "")
            {
                lSubject = "???";
            }
            SOSF_ConflictHeader lCH = CreateConflictHeader(
                SOSF_IntegratedItemType.sitAppointment, SOSF_ConflictType.sctModification,
                aSageAppointment.ModificationDate, aOTLAppointment.ModificationDate,
                lModifiedBy,
                aSageAppointment.SageServerID.ToString(), aOTLAppointment.OutlookEntryID,
                lSubject, aConflictResolvingMode);

            // Start, end and all-day rows are compared only when neither side recurs. If either
            // side recurs, the pattern rows are used instead. Example: a recurring Outlook item
            // with interval 2 against a single Sage item gives "2" against "".
            if ((aRPatternOTL == null) && (aRPatternSage == null))
            {
                AddConflictDetails(lCH, Trans("OF_Start"), aOTLAppointment.DateTimeFrom.ToString(), aSageAppointment.DateTimeFrom.ToString());
                AddConflictDetails(lCH, Trans("OF_End"), aOTLAppointment.DateTimeTo.ToString(), aSageAppointment.DateTimeTo.ToString());
                AddConflictDetails(lCH, Trans("OF_AllDayEvent"), aOTLAppointment.AllDayEvent.ToString(), aSageAppointment.AllDayEvent.ToString());
            }
            else
            {
                AddConflictDetails(lCH, Trans("OF_RecurrenceInterval"),
                    aRPatternOTL != null ? aRPatternOTL.Interval.ToString() : "",
                    aRPatternSage != null ? aRPatternSage.Interval.ToString() : "");
                AddConflictDetails(lCH, Trans("OF_RecurrenceType"),
                    aRPatternOTL != null ? Trans(aRPatternOTL.RecurrenceType.ToString()) : "",
                    aRPatternSage != null ? Trans(aRPatternSage.RecurrenceType.ToString()) : "");
                AddConflictDetails(lCH, Trans("OF_RecurrenceDayMask"),
                    aRPatternOTL != null ? aRPatternOTL.DayOfMonth.ToString() : "",
                    aRPatternSage != null ? aRPatternSage.DayOfMonth.ToString() : "");
                AddConflictDetails(lCH, Trans("OF_RecurrenceWeekMask"),
                    aRPatternOTL != null ? aRPatternOTL.DaysOfWeek.ToString() : "",
                    aRPatternSage != null ? aRPatternSage.DaysOfWeek.ToString() : "");
                AddConflictDetails(lCH, Trans("OF_RecurrenceInstance"),
                    aRPatternOTL != null ? aRPatternOTL.Instance.ToString() : "",
                    aRPatternSage != null ? aRPatternSage.Instance.ToString() : "");
                // "H:m:s" does not zero-pad, so 9:05:00 appears as "9:5:0".
                AddConflictDetails(lCH, Trans("OF_StartTime"),
                    aRPatternOTL != null ? aRPatternOTL.DateTimeFrom.ToString("H:m:s") : "",
                    aRPatternSage != null ? aRPatternSage.DateTimeFrom.ToString("H:m:s") : "");
                AddConflictDetails(lCH, Trans("OF_EndTime"),
                    aRPatternOTL != null ? aRPatternOTL.DateTimeTo.ToString("H:m:s") : "",
                    aRPatternSage != null ? aRPatternSage.DateTimeTo.ToString("H:m:s") : "");
                AddConflictDetails(lCH, Trans("OF_AllDayEvent"), aOTLAppointment.AllDayEvent.ToString(), aSageAppointment.AllDayEvent.ToString());
                // Pattern start and end dates reuse the same DateTimeFrom and DateTimeTo as the
                // time rows, shown here in the culture's short date pattern.
                AddConflictDetails(lCH, Trans("OF_PatternStartDate"),
                    aRPatternOTL != null ? aRPatternOTL.DateTimeFrom.ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern) : "",
                    aRPatternSage != null ? aRPatternSage.DateTimeFrom.ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern) : "");
                AddConflictDetails(lCH, Trans("OF_PatternEndDate"),
                    aRPatternOTL != null ? aRPatternOTL.DateTimeTo.ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern) : "",
                    aRPatternSage != null ? aRPatternSage.DateTimeTo.ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern) : "");
            }
            AddConflictDetails(lCH, Trans("OF_Subject"), aOTLAppointment.Subject, aSageAppointment.Subject);
            AddConflictDetails(lCH, Trans("OF_Body"), aOTLAppointment.Body, aSageAppointment.Body);
            AddConflictDetails(lCH, Trans("OF_ReminderMinutesBeforeStart"), aOTLAppointment.Reminder.ToString(), aSageAppointment.Reminder.ToString());
            AddConflictDetails(lCH, Trans("OF_ReminderTurnedOn"), aOTLAppointment.ReminderOn.ToString(), aSageAppointment.ReminderOn.ToString());
            AddConflictDetails(lCH, Trans("OF_Sensivity"), Trans(aOTLAppointment.Sensitivity.ToString()), Trans(aSageAppointment.Sensitivity.ToString()));
            AddConflictDetails(lCH, Trans("OF_Importance"), Trans(aOTLAppointment.ImportanceLevel.ToString()), Trans(aSageAppointment.ImportanceLevel.ToString()));
            // Attendee counts are numbers, yet they also pass through Trans.
            AddConflictDetails(lCH, Trans("OF_AttendeesCount"), Trans(aOTLAppointment.Recipients.Count.ToString()), Trans(aSageAppointment.Recipients.Count.ToString()));
            // Insert at index 0 keeps the newest conflict first in the shared list.
            SOSF_ConflictHeadersList.Instance().Insert(0, lCH);
        }
        public static void LogTaskConflict(SOSF_OutlookIntegrator aIntegrator, SOSF_IntegratedTask aOTLTask, SOSF_IntegratedTask aSageTask, SOSF_ConflictResolvingModes aConflictResolvingMode)
        {
            // Same flow as the appointment logger, but only a deleted Outlook task (not a declined
            // one) also selects the Sage side for the header.
            ValidateData(aConflictResolvingMode);
            string lModifiedBy = "";
            string lSubject = "";
            if ((aConflictResolvingMode == SOSF_ConflictResolvingModes.cmSageServerWins) || aOTLTask.Deleted)
            {
                lModifiedBy = aSageTask.ModifiedBy;
                lSubject = aSageTask.Subject;
            }
            else
            {
                lModifiedBy = aIntegrator.CurrentUserEmailAddress;
                lSubject = aOTLTask.Subject;
            }
            SOSF_ConflictHeader lCH = CreateConflictHeader(
                SOSF_IntegratedItemType.sitTask, SOSF_ConflictType.sctModification,
                aSageTask.ModificationDate, aOTLTask.ModificationDate, lModifiedBy,
                aSageTask.SageServerID.ToString(), aOTLTask.OutlookEntryID,
                lSubject, aConflictResolvingMode);
            AddConflictDetails(lCH, Trans("OF_StartDate"), aOTLTask.DateFrom.ToString(), aSageTask.DateFrom.ToString());
            AddConflictDetails(lCH, Trans("OF_DueDate"), aOTLTask.DateTo.ToString(), aSageTask.DateTo.ToString());
            AddConflictDetails(lCH, Trans("OF_Subject"), aOTLTask.Subject, aSageTask.Subject);
            AddConflictDetails(lCH, Trans("OF_Body"), aOTLTask.Body, aSageTask.Body);
            AddConflictDetails(lCH, Trans("OF_Reminder"), aOTLTask.ReminderOn.ToString(), aSageTask.ReminderOn.ToString());
            // When both reminders are off, the Sage reminder time is shown on both sides, so this
            // row shows no difference.
            if ((aOTLTask.ReminderOn == false) && (aSageTask.ReminderOn == false))
                AddConflictDetails(lCH, Trans("OF_ReminderTime"), aSageTask.Reminder.ToString(), aSageTask.Reminder.ToString());
            else
                AddConflictDetails(lCH, Trans("OF_ReminderTime"), aOTLTask.Reminder.ToString(), aSageTask.Reminder.ToString());
            AddConflictDetails(lCH, Trans("OF_Sensivity"), Trans(aOTLTask.Sensitivity.ToString()), Trans(aSageTask.Sensitivity.ToString()));
            AddConflictDetails(lCH, Trans("OF_Importance"), Trans(aOTLTask.ImportanceLevel.ToString()), Trans(aSageTask.ImportanceLevel.ToString()));
            // The raw status is shown, not GetUnifiedStatus, so deferred and not-started appear as
            // different values here.
            AddConflictDetails(lCH, Trans("OF_Status"), Trans(aOTLTask.Status.ToString()), Trans(aSageTask.Status.ToString()));
            SOSF_ConflictHeadersList.Instance().Insert(0, lCH);
        }

        public static void LogContactConflict(SOSF_OutlookIntegrator aIntegrator, SOSF_IntegratedContact aOTLContact, SOSF_IntegratedContact aSageContact, SOSF_ConflictResolvingModes aConflictResolvingMode)
        {
            // Header subject is first name, a space, then last name; when both are empty it is a
            // single space.
            ValidateData(aConflictResolvingMode);
            string lModifiedBy = "";
            string lSubject = "";
            if ((aConflictResolvingMode == SOSF_ConflictResolvingModes.cmSageServerWins) || aOTLContact.Deleted)
            {
                lModifiedBy = aSageContact.ModifiedBy;
                lSubject = aSageContact.FirstName + " " + aSageContact.LastName;
            }
            else
            {
                lModifiedBy = aIntegrator.CurrentUserEmailAddress;
                lSubject = aOTLContact.FirstName + " " + aOTLContact.LastName;
            }
            SOSF_ConflictHeader lCH = CreateConflictHeader(
                SOSF_IntegratedItemType.sitContact, SOSF_ConflictType.sctModification,
                aSageContact.ModificationDate, aOTLContact.ModificationDate,
                lModifiedBy,
                aSageContact.SageServerID.ToString(), aOTLContact.OutlookEntryID,
                lSubject, aConflictResolvingMode);

            AddConflictDetails(lCH, Trans("OF_FirstName"), aOTLContact.FirstName, aSageContact.FirstName);
            AddConflictDetails(lCH, Trans("OF_MiddleName"), aOTLContact.MiddleName, aSageContact.MiddleName);
            AddConflictDetails(lCH, Trans("OF_LastName"), aOTLContact.LastName, aSageContact.LastName);
            AddConflictDetails(lCH, Trans("OF_Suffix"), aOTLContact.Suffix, aSageContact.Suffix);
            AddConflictDetails(lCH, Trans("OF_Department"), aOTLContact.Department, aSageContact.Department);
            AddConflictDetails(lCH, Trans("OF_EmailAddress"), aOTLContact.EmailAddressPrimary, aSageContact.EmailAddressPrimary);
            AddConflictDetails(lCH, Trans("OF_Title"), aOTLContact.Title, aSageContact.Title);
            AddConflictDetails(lCH, Trans("OF_JobTitle"), aOTLContact.JobTitle, aSageContact.JobTitle);
            AddConflictDetails(lCH, Trans("OF_WebPage"), aOTLContact.WebPage, aSageContact.WebPage);
            AddConflictDetails(lCH, Trans("OF_CompanyName"), aOTLContact.CompanyName, aSageContact.CompanyName);
            // Address and phone rows read from sub-objects of each contact, so both sides must
            // have those objects set.
            AddConflictDetails(lCH, Trans("OF_Street"), aOTLContact.BusinessAddress.OTLStreet, aSageContact.BusinessAddress.OTLStreet);
            AddConflictDetails(lCH, Trans("OF_City"), aOTLContact.BusinessAddress.City, aSageContact.BusinessAddress.City);
            AddConflictDetails(lCH, Trans("OF_State"), aOTLContact.BusinessAddress.Province, aSageContact.BusinessAddress.Province);
            AddConflictDetails(lCH, Trans("OF_PostalCode"), aOTLContact.BusinessAddress.PostCode, aSageContact.BusinessAddress.PostCode);
            AddConflictDetails(lCH, Trans("OF_Country"), aOTLContact.BusinessAddress.OTLCountry, aSageContact.BusinessAddress.OTLCountry);
            AddConflictDetails(lCH, Trans("OF_BusinessFaxNumber"), aOTLContact.BusinessFaxNumber.OTLNumber, aSageContact.BusinessFaxNumber.OTLNumber);
            AddConflictDetails(lCH, Trans("OF_BusinessPhoneNumber"), aOTLContact.BusinessTelephoneNumber.OTLNumber, aSageContact.BusinessTelephoneNumber.OTLNumber);
            AddConflictDetails(lCH, Trans("OF_HomePhoneNumber"), aOTLContact.HomeTelephoneNumber.OTLNumber, aSageContact.HomeTelephoneNumber.OTLNumber);
            AddConflictDetails(lCH, Trans("OF_MobilePhoneNumber"), aOTLContact.MobileTelephoneNumber.OTLNumber, aSageContact.MobileTelephoneNumber.OTLNumber);
            SOSF_ConflictHeadersList.Instance().Insert(0, lCH);
        }
    
    }
 #endregion Persist layer aka Conflict Logger
}
