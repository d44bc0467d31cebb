/*
 * Represents one changed or deleted occurrence of a recurring appointment, always linked to the
 * owning series it was built with. ReadFromExceptionItem loads it from an Outlook exception,
 * SaveCommonProperties writes its fields back to an appointment item, and CRC32String gives a
 * string for spotting changes. The owner supplies both the organizer the occurrence must carry and
 * the time of day of its original start.
 */
using System;
using System.Text;
using Microsoft.Office.Interop.Outlook;

using Sage.OtlSyncFramework;
using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
	public class SOSF_IntegratedRecurringAppointmentException : SOSF_IntegratedAppointment
	{
		private SOSF_IntegratedRecurringAppointment fOwner				= null;

		// Forced organizer - SMTP
		private string					fForcedOrganizerSMTP		= "";
		private System.DateTime			fOriginalDateTime			= System.DateTime.MinValue;
		
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="aOwner">Parent recurring appointment</param>
		public SOSF_IntegratedRecurringAppointmentException(SOSF_IntegratedRecurringAppointment aOwner)
		{
			// The owner's organizer is captured once here, so a later change to the owner is not
			// seen by this exception.
			fForcedOrganizerSMTP	= aOwner.Organizer;
			fOwner					= aOwner;
		}

		// One public property in addition to those inherited from SOSF_IntegratedAppointment
		public DateTime OriginalDateTime
		{
			// Only the date part of the stored value is kept. For example, a stored value of some
			// day at 00:00 with an owner starting at 14:30 gives that day at 14:30.
			get {return fOriginalDateTime.Date + fOwner.DateTimeFrom.TimeOfDay;}
			set {fOriginalDateTime = value;}
		}
		
		internal void ReadFromExceptionItem(Microsoft.Office.Interop.Outlook.Exception aException)
		{
			const string METHOD_NAME = "MJ903";
			
			SOSF_OutlookIntegrator.Logger.Log(METHOD_NAME, "Reading exception item from Outlook");

			if (!aException.Deleted)
			{
				ReadFromAppointmentItem(aException.AppointmentItem);
				// The comparison ignores case, and the organizer is overwritten only when it
				// differs from the owner's.
				if (string.Compare(Organizer, fForcedOrganizerSMTP, true) != 0)
					Organizer = fForcedOrganizerSMTP;
			}
			// Set after the read so that ReadFromAppointmentItem cannot override these values.
			// Deleted occurrences get them too, because they have no appointment item to read.
			Deleted				= aException.Deleted;
			OriginalDateTime	= aException.OriginalDate;
		}

		protected override void SaveCommonProperties(AppointmentItem aAppointmentItem)
		{
			const string METHOD_NAME = "MML60";
			SOSF_OutlookIntegrator.Logger.Log(METHOD_NAME, "Setup common data - Begin");

			if (aAppointmentItem != null)
			{
				aAppointmentItem.Start				= this.DateTimeFrom;
				aAppointmentItem.End				= this.DateTimeTo;
				aAppointmentItem.Subject			= this.Subject;
				aAppointmentItem.Body				= this.Body;
				aAppointmentItem.Importance			= this.ImportanceLevel;
				aAppointmentItem.ReminderMinutesBeforeStart = this.Reminder;
				aAppointmentItem.ReminderSet		= this.ReminderOn;
				aAppointmentItem.AllDayEvent		= this.AllDayEvent;
			}
			SOSF_OutlookIntegrator.Logger.Log("MML61", "Setup common data - End");
		}

		/// <summary>
		/// Overrides SOSF_IntegratedAppointment::ToString() and simply appends deleted and orig. date/time
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return "TYPE:SageIntegratedRecurringAppointmentException;" + base.ToString() + ";deleted:" + this.Deleted + 
				";original date/time:" + this.OriginalDateTime + ";ENDTYPE:SageIntegratedRecurringAppointmentException;";
		}

		/// <summary>
		/// Calculates modification stream to check against other modification streams
		/// </summary>
		/// <returns></returns>
		public override StringBuilder CRC32String()
		{
			StringBuilder result = null;
			// A deleted occurrence skips the base fields, so only its original date and deleted
			// flag go into the string.
			if (!Deleted) result = base.CRC32String();
			if (result == null) result = new StringBuilder();
			
			result.Append("origdt:" + this.OriginalDateTime.ToString("ddMMyyyyHHmmss"));
			result.Append("del:" + SageUtilities.BoolToXML(this.Deleted));

			return result;
		}
	}
}
