using System;
using System.Xml;
using Microsoft.Office.Interop.Outlook;

using Sage.OtlSyncFramework;
using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// Builds an appointment from the CRM's sageAppointment XML, as CompileAppointmentXML writes it.
	/// A recurrence pattern Outlook cannot hold gives a CrmSOSF_IntegratedRecurringAppointment, which
	/// the caller rejects.
	/// </summary>
	public class CrmSOSF_IntegratedAppointmentFactory
	{
		private CrmSOSF_IntegratedAppointmentFactory()
		{
		}

		public static SOSF_IntegratedAppointment CreateSageIntegratedAppointment(XmlNode aXmlNode)
		{
			SOSF_OutlookIntegrator.Logger.Log("MML13", "SageIntegratedAppointmentFactory->CreateSageIntegratedAppointment: Begin");
			SOSF_IntegratedAppointment result;
			if (!SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsDeleted") && SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsRecurrent"))
			{
				SOSF_RecurencePattern lCrmPattern = ReadPattern(aXmlNode);
				SOSF_IntegratedRecurringAppointment lRecurring;
				try
				{
					SOSF_RecurencePattern lOtlPattern = VelneNix.ConvertRecurrencePatternToOTL(lCrmPattern);
					lRecurring = new SOSF_IntegratedRecurringAppointment();
					lRecurring.Pattern = lOtlPattern;
				}
				catch (SageAdvException e)
				{
					if (e.ExceptionNumber != "MML91") throw;
					CrmSOSF_IntegratedRecurringAppointment lUnsupported = new CrmSOSF_IntegratedRecurringAppointment();
					lUnsupported.RecurrenceSubType = (int)lCrmPattern.RecurrenceType;
					lUnsupported.Pattern = lCrmPattern;
					lRecurring = lUnsupported;
				}
				ReadItemDetails(lRecurring, aXmlNode);
				ReadSharedDetails(lRecurring, aXmlNode);
				foreach (XmlNode lExceptionNode in aXmlNode.SelectNodes("sageExceptions/sageException"))
				{
					SOSF_IntegratedRecurringAppointmentException lException = new SOSF_IntegratedRecurringAppointmentException(lRecurring);
					lException.SageServerID = SageUtilities.GetSafeXMLNodeValueAsInt(lExceptionNode, "sageServerID");
					lException.OutlookUniqueID = SageUtilities.GetSafeXMLNodeValueAsUInt(lExceptionNode, "sageOtlUniqueID");
					lException.Deleted = SageUtilities.GetSafeXMLNodeValueAsBoolean(lExceptionNode, "sageIsDeleted");
					lException.OriginalDateTime = SageUtilities.GetSafeXMLNodeValueAsDateTime(lExceptionNode, "sageOriginalDateTime");
					if (!lException.Deleted)
						ReadSharedDetails(lException, lExceptionNode);
					lRecurring.Exceptions.Add(lException);
				}
				result = lRecurring;
			}
			else
			{
				result = new SOSF_IntegratedAppointment();
				ReadItemDetails(result, aXmlNode);
				if (!result.Deleted)
					ReadSharedDetails(result, aXmlNode);
			}
			SOSF_OutlookIntegrator.Logger.Log("MML14", "SageIntegratedAppointmentFactory->CreateSageIntegratedAppointment: End");
			return result;
		}

		private static void ReadItemDetails(SOSF_IntegratedAppointment aAppointment, XmlNode aXmlNode)
		{
			aAppointment.SageServerID = SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageServerID");
			aAppointment.OutlookUniqueID = SageUtilities.GetSafeXMLNodeValueAsUInt(aXmlNode, "sageOtlUniqueID");
			aAppointment.Deleted = SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsDeleted");
			aAppointment.CreationDate = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageCreatedDate");
			aAppointment.ModificationDate = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageUpdatedDate");
			aAppointment.ModifiedBy = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageUpdatedUserEmail");
		}

		private static void ReadSharedDetails(SOSF_IntegratedAppointment aAppointment, XmlNode aXmlNode)
		{
			aAppointment.Declined = SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageDeclined");
			aAppointment.OutlookMeetingID = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageMeetingId");
			DateTime lFrom = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageStartDateTime");
			DateTime lTo = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageEndDateTime");
			bool lAllDayEvent = false;
			VelneNix.ConvertEventDatesToOTL(ref lFrom, ref lTo, ref lAllDayEvent);
			aAppointment.DateTimeFrom = lFrom;
			aAppointment.DateTimeTo = lTo;
			aAppointment.AllDayEvent = lAllDayEvent;
			aAppointment.Subject = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageSubject");
			aAppointment.Body = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBody");
			aAppointment.ReminderOn = SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageReminderOn");
			aAppointment.Reminder = SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageNotifyDelta");
			aAppointment.Sensitivity = SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsPrivate") ?
				OlSensitivity.olPrivate : OlSensitivity.olNormal;
			aAppointment.ImportanceLevel = VelneNix.ConvertImportanceLevelToOTL(SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePriority"));
			foreach (XmlNode lAttendeeNode in aXmlNode.SelectNodes("sageAttendees/sageAttendee"))
			{
				aAppointment.Recipients.Add(new SOSF_Attendee(
					SageUtilities.GetSafeXMLNodeValueAsString(lAttendeeNode, "sageAttendeeEmail").Trim().ToLower(),
					(OlResponseStatus)SageUtilities.GetSafeXMLNodeValueAsInt(lAttendeeNode, "sageAttendeeResponseStatus")));
			}
			aAppointment.Organizer = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageOrganizerEmail");
		}

		private static SOSF_RecurencePattern ReadPattern(XmlNode aXmlNode)
		{
			SOSF_RecurencePattern lPattern = new SOSF_RecurencePattern();
			lPattern.RecurrenceType = (OlRecurrenceType)SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageRecurrenceType");
			lPattern.Interval = SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageRecurrenceInterval");
			lPattern.DaysOfWeek = (OlDaysOfWeek)SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageRecurrenceDayOfWeek");
			lPattern.DayOfMonth = SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageRecurrenceDayOfMonth");
			lPattern.Instance = SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageRecurrenceInstance");
			lPattern.DateTimeFrom = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageRecurrenceStartDateTime");
			DateTime lTo = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageRecurrenceEndDateTime");
			VelneNix.ConvertRecurrenceEndDateTimeToOTL(lPattern.DateTimeFrom, ref lTo);
			lPattern.DateTimeTo = lTo;
			return lPattern;
		}
	}
}
