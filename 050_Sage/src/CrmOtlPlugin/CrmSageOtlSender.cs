/*
 * Synchronizes Outlook items with a CRM server through one CRM session per sender, opened in the
 * constructor and closed by Release. GetModifications sends a header-only request for the object
 * types enabled in fIntegrator.SyncObjectTypes. LoadItems parses the reply into
 * fIntegrator.NewModifiedDeletedSageItems. PushUpdates builds one document from
 * fIntegrator.NewModifiedDeletedOutlookItems, plus Outlook IDs for modified CRM items, and posts
 * it. The reply then adds, updates or removes entries in SOSF_MappedItemsList, and the failures it
 * reports are logged as skipped items. Problems with a single item during compiling or loading are
 * logged and that item is skipped, while a malformed or failed server response throws a major
 * error.
 */
using System;
using System.Xml;

using Microsoft.Office.Interop.Outlook;


using System.Text;

using Sage.ExceptionHandling;

using Sage.OtlSyncFramework;

using Sage.Utilities;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// Sender for the CRM target system that serializes items to CRM-specific XML and interprets
	/// the server's replies, working on the item lists held by the inherited fIntegrator.
	/// </summary>
	class CrmSageOtlSender : SOSF_OutlookSender
	{
		/// <summary>
		/// Session ID passed to every BrowseCrm call made by this instance. The constructor refuses
		/// an empty value, and Release sends a logout only when the value is non-empty.
		/// </summary>
		private string fCRMSessionID;

		/// <summary>
		/// 
		/// </summary>
		/// <param name="aIntegrator"></param>
		public CrmSageOtlSender(SOSF_OutlookIntegrator aIntegrator)
			: base(aIntegrator)
		{
			// A new session is requested for each sender rather than shared, so construction fails
			// with MJ841 when the plugin returns an empty string.
			fCRMSessionID = CrmOutlookPlugin.Instance().GetNewSessionForSynchronization();
			if (fCRMSessionID.Equals(""))
			{
				throw new SageAdvException("Cannot obtain CRM session", "MJ841", SageExceptionImportanceLevel.ilMajorError, false);
			}
		}

		public override void Release()
		{
			try
			{
				// The base release runs first, so if it throws, the logout below is skipped.
				// Either failure is logged as a minor error and swallowed, so Release itself does
				// not throw.
				base.Release();
				if (!(fCRMSessionID.Equals("")))
				{
					CrmOutlookPlugin.Instance().BrowseCrm(CrmServletType.stLogout, "", "", fCRMSessionID);
				}
			}
			catch (System.Exception E)
			{
                SOSF_OutlookIntegrator.Logger.HandleException("MJ1008", E, SageExceptionImportanceLevel.ilMinorError);
			}
		}

		//the following method compiles information common to all SOSF_IntegratedItem objects
		private void CompileItemXML(SOSF_IntegratedItem aItem, StringBuilder aResult)
		{
			// Appends in place to the caller's builder, so the caller must already have written
			// its opening tag. It is used for appointments, tasks, contacts and recurrence
			// exceptions alike.
			aResult.Append(SageUtilities.WrapXmlValue("sageServerID", aItem.SageServerID));
			aResult.Append(SageUtilities.WrapXmlValue("sageOtlUniqueID", aItem.OutlookUniqueID));
			aResult.Append(SageUtilities.WrapXmlValue("sageIsDeleted", aItem.Deleted));
		}

		/// <summary>
		/// Writes the content fields that regular appointments, recurring appointments and
		/// individual recurrence exceptions have in common, appending to the caller's builder after
		/// CompileItemXML has run.
		/// </summary>
		private void CompileAppointmentSharedXML(SOSF_IntegratedAppointment aAppointment, StringBuilder aResult)
		{
			aResult.Append(SageUtilities.WrapXmlValue("sageDeclined", aAppointment.Declined));
			aResult.Append(SageUtilities.WrapXmlValue("sageMeetingId", aAppointment.OutlookMeetingID));
			aResult.Append(SageUtilities.WrapXmlValue("sageStartDateTime", aAppointment.DateTimeFrom));
			// Unlike the start time, which is written as is, the end time goes through the
			// converter together with the AllDayEvent flag.
			aResult.Append(SageUtilities.WrapXmlValue("sageEndDateTime",
				VelneNix.ConvertEndDateTimeToCrm(aAppointment.DateTimeTo, aAppointment.AllDayEvent)));
			aResult.Append(SageUtilities.WrapXmlValue("sageSubject", aAppointment.Subject));
			aResult.Append(SageUtilities.WrapXmlValue("sageBody", aAppointment.Body));
			aResult.Append(SageUtilities.WrapXmlValue("sageReminderOn", aAppointment.ReminderOn));
			aResult.Append(SageUtilities.WrapXmlValue("sageNotifyDelta", aAppointment.Reminder));
			// The sensitivity's integer value is reduced to a flag: 2 or higher is sent as
			// private, and 0 or 1 as not private.
			aResult.Append(SageUtilities.WrapXmlValue("sageIsPrivate", ((int)aAppointment.Sensitivity >= 2)));
			aResult.Append(SageUtilities.WrapXmlValue("sagePriority", VelneNix.ConvertImportanceLevelToCRM(aAppointment.ImportanceLevel)));
			aResult.Append(SageUtilities.WrapXmlValue("sageOrganizerEmail", aAppointment.Organizer));
			// The attendees element is written even when Recipients is empty, producing an empty
			// container.
			aResult.Append("<sageAttendees>");
			foreach (SOSF_Attendee lAttendee in aAppointment.Recipients)
			{
				// Declined recipients are left out of the attendee list. Every other status,
				// including the organizer, is sent with its numeric response status.
				if (lAttendee.ResponseStatus != OlResponseStatus.olResponseDeclined)
				{ //skip declined attendees
					aResult.Append(CompileAttendeeXML(lAttendee));
				}
			}
			aResult.Append("</sageAttendees>");

		}

		/// <summary>
		/// Builds one entry reporting an Outlook ID for an item that came from CRM. The element
		/// name is chosen by runtime type: Map_T, Map_A or Map_C. Tasks are tested before
		/// appointments, and any other type throws MJ1011, which CompileToServerXML catches for
		/// that item only. For example, a contact with server ID 7 and unique ID 42 yields a Map_C
		/// element wrapping those two values.
		/// </summary>
		private static string CompileUpdateOtlIdXML(SOSF_IntegratedItem aItem)
		{
			string lTypeKeyWord = "";
			string lMeetingId = null;
			if (aItem is SOSF_IntegratedTask)
			{
				lTypeKeyWord = "Map_T";
			}
			else if (aItem is SOSF_IntegratedAppointment)
			{
				lTypeKeyWord = "Map_A";
				lMeetingId = (aItem as SOSF_IntegratedAppointment).OutlookMeetingID;
			}
			else if (aItem is SOSF_IntegratedContact)
			{
				lTypeKeyWord = "Map_C";
			}
			else
			{
				throw new SageAdvException("Invalid type", "MJ1011", SageExceptionImportanceLevel.ilMajorError, false);
			}
			StringBuilder lResult = new StringBuilder();
			lResult.Append("<" + lTypeKeyWord + ">");
			lResult.Append(SageUtilities.WrapXmlValue("sageServerID", aItem.SageServerID));
			lResult.Append(SageUtilities.WrapXmlValue("sageOtlUniqueID", aItem.OutlookUniqueID));
			// Tasks and contacts leave lMeetingId as null, and appointments with no meeting ID
			// give null or empty. In both cases the sageMeetingId element is omitted.
			if (lMeetingId != null && lMeetingId != "")
			{
				lResult.Append(SageUtilities.WrapXmlValue("sageMeetingId", lMeetingId));
			}
			lResult.Append("</" + lTypeKeyWord + ">");
			return lResult.ToString();
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="lAttendee"></param>
		/// <returns></returns>
		private static string CompileAttendeeXML(SOSF_Attendee lAttendee)
		{
			// The response status is sent as the integer value of OlResponseStatus, not its name.
			return
				"<sageAttendee>"
				+ SageUtilities.WrapXmlValue("sageAttendeeEmail", lAttendee.EmailAddress)
				+ SageUtilities.WrapXmlValue("sageAttendeeResponseStatus", ((int)lAttendee.ResponseStatus).ToString())
				+ "</sageAttendee>";
		}

		/// <summary>
		/// Returns its own builder, so the caller appends a finished element only after this method
		/// returns without error.
		/// </summary>
		private StringBuilder CompileAppointmentXML(SOSF_IntegratedAppointment aAppointment)
		{
			SOSF_OutlookIntegrator.Logger.Log("MJ842", "Compiling XML for appointment: '" + aAppointment.Subject + "' @" + aAppointment.DateTimeFrom.ToString());
			StringBuilder lResult = new StringBuilder();
			string lAppointmentName = null;
			// The root element name depends on the runtime type: recurring appointments are
			// wrapped in sageRecurringAppointment, all others in sageAppointment.
			if (aAppointment is SOSF_IntegratedRecurringAppointment) //Recurring appointment
			{
				lAppointmentName = "sageRecurringAppointment";
			}
			else //Regular appointment
			{
				lAppointmentName = "sageAppointment";
			}
			lResult.Append("<" + lAppointmentName + ">");
			CompileItemXML(aAppointment, lResult);
			CompileAppointmentSharedXML(aAppointment, lResult);
			SOSF_OutlookIntegrator.Logger.Log("MJ843", "Appointment details added");
			lResult.Append(SageUtilities.WrapXmlValue("sageIsRecurrent", (aAppointment is SOSF_IntegratedRecurringAppointment)));
			// The recurrence block is written only for recurring appointments that are neither
			// declined nor deleted. A deleted or declined series sends only its identification,
			// shared fields and sageIsRecurrent.
			if (aAppointment is SOSF_IntegratedRecurringAppointment && !aAppointment.Declined && !aAppointment.Deleted)
			{
				//local variables
				SOSF_IntegratedRecurringAppointment RecurrentAppointmentItem = (aAppointment as SOSF_IntegratedRecurringAppointment);
				// The Outlook pattern is first converted by VelneNix, and all recurrence fields
				// below are read from that converted pattern.
				SOSF_RecurencePattern RecurrencePattern = VelneNix.ConvertRecurrencePatternToCRM(RecurrentAppointmentItem.Pattern);
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceType", (int)RecurrencePattern.RecurrenceType));
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceInterval", RecurrencePattern.Interval));
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceDayOfWeek", (int)RecurrencePattern.DaysOfWeek));
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceDayOfMonth", RecurrencePattern.DayOfMonth));
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceInstance", RecurrencePattern.Instance));
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceStartDateTime", RecurrencePattern.DateTimeFrom));
				// The recurrence end is derived from both the converted start and end values, not
				// from the end alone.
				lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceEndDateTime",
					VelneNix.ConvertRecurrenceEndDateTimeToCrm(RecurrencePattern.DateTimeFrom, RecurrencePattern.DateTimeTo)));
				//Process the exceptions for the specific recurring appointment
				lResult.Append("<sageExceptions>");
				// Each exception always carries its identification fields and original occurrence
				// time. Its content fields are added only when it is not deleted, so a removed
				// occurrence sends just its IDs, the deleted flag and sageOriginalDateTime.
				foreach (SOSF_IntegratedRecurringAppointmentException ExceptionItem in RecurrentAppointmentItem.Exceptions)
				{
					lResult.Append("<sageException>");
					CompileItemXML(ExceptionItem, lResult);
					lResult.Append(SageUtilities.WrapXmlValue("sageOriginalDateTime", ExceptionItem.OriginalDateTime));
					if (!ExceptionItem.Deleted)
					{
						CompileAppointmentSharedXML(ExceptionItem, lResult);
					}
					lResult.Append("</sageException>");
				}
				lResult.Append("</sageExceptions>");
				SOSF_OutlookIntegrator.Logger.Log("MJ844", "Recurrence details added");
			}
			lResult.Append("</" + lAppointmentName + ">");
			SOSF_OutlookIntegrator.Logger.Log("MJ845", "XML for appointment compiled");
			return lResult;
		}

		/// <summary>
		/// Returns an empty string when the item may be sent; otherwise it returns a reason, which
		/// is also logged. CompileToServerXML turns a non-empty result into an exception that skips
		/// the item.
		/// </summary>
		private static string CheckItem(SOSF_IntegratedItem aItem)
		{
			string lResult = "";
			if (aItem is SOSF_IntegratedAppointment)
			{
				// Exceptions are checked first by recursing into this method, since they are
				// appointments too. The first exception that fails stops the check, and the series
				// is rejected with that exception's reason prefixed.
				if (aItem is SOSF_IntegratedRecurringAppointment)
				{  //Check exceptions
					foreach (SOSF_IntegratedRecurringAppointmentException lEx in (aItem as SOSF_IntegratedRecurringAppointment).Exceptions)
					{
						string lCheckExceptionResult = CheckItem(lEx);
						if (!lCheckExceptionResult.Equals(""))
						{
							lResult = "One of the exceptions of recurring appointment did not pass the CRM compatibility test: " + lCheckExceptionResult;
							SOSF_OutlookIntegrator.Logger.LogF("MJ1070", lResult);
							return lResult;
						}
					}
				}
				//Checks for appointments
				SOSF_IntegratedAppointment lAppointment = (aItem as SOSF_IntegratedAppointment);
				// Deleted or declined appointments skip all content checks and pass.
				if (!lAppointment.Deleted && !lAppointment.Declined)
				{ // not deleted and not declined appointment
					// Trim makes whitespace-only text count as empty, and both fields must be
					// empty to reject. A subject of spaces with a body of "x" still passes.
					if (lAppointment.Subject.Trim() == "" && lAppointment.Body.Trim() == "")
					{
						lResult = "Cannot send appointments with empty subject and body";
						SOSF_OutlookIntegrator.Logger.LogF("MJ990", lResult);
						return lResult;
					}
					if (lAppointment is SOSF_IntegratedRecurringAppointment) //Recurring appointment
					{
						SOSF_IntegratedRecurringAppointment lRecAppointment = (aItem as SOSF_IntegratedRecurringAppointment);
						// The test uses the recurring appointment's own DateTimeTo, read through
						// TorviVex.IsDateSet, not the Pattern object.
						if (!TorviVex.IsDateSet(lRecAppointment.DateTimeTo))
						{  //infinite pattern
							lResult = "Cannot send appointments with infinite recurrence pattern";
							SOSF_OutlookIntegrator.Logger.LogF("MJ991", lResult);
							return lResult;
						}
					}
				}
			}
			else if (aItem is SOSF_IntegratedTask)
			{ //Checks for tasks
				SOSF_IntegratedTask lTask = (aItem as SOSF_IntegratedTask);
				// Deleted tasks pass without checks; otherwise the same whitespace-trimmed subject
				// and body rule as for appointments applies.
				if (!(lTask).Deleted)
				{
					if (lTask.Subject.Trim() == "" && lTask.Body.Trim() == "")
					{
						lResult = "Cannot send tasks with empty subject and body";
						SOSF_OutlookIntegrator.Logger.LogF("MJ1053", lResult);
						return lResult;
					}
				}
			}
			else if (aItem is SOSF_IntegratedContact)
			{ //Checks for contacts
				SOSF_IntegratedContact lContact = (aItem as SOSF_IntegratedContact);
				// Deleted contacts pass. Otherwise both trimmed names must not be empty at the
				// same time, so a contact with only a last name is accepted.
				if (!(lContact).Deleted)
				{
					if (lContact.FirstName.Trim() == "" && lContact.LastName.Trim() == "")
					{
						lResult = "Cannot send contacts with empty first and last name";
						SOSF_OutlookIntegrator.Logger.LogF("MML113", lResult);
						return lResult;
					}
				}
			}
			else
			{
				// Any item that is not an appointment, task or contact is rejected here, before
				// any XML is built for it.
				lResult = "Unknown item type, not sending";
				SOSF_OutlookIntegrator.Logger.LogF("MJ992", lResult);
				return lResult;
			}
			return "";
		}

		private StringBuilder CompileToServerXML()
		{
			SOSF_OutlookIntegrator.Logger.Log("MJ846", "Compiling XML to be sent to server");
			// Separate buffers keep the output grouped by section whatever order the items come
			// in. Because each compile method returns a complete element before it is appended, a
			// failing item leaves nothing partial behind.
			StringBuilder lXMLAppointmentDetails = new StringBuilder();
			StringBuilder lXMLContactDetails = new StringBuilder();
			StringBuilder lXMLTaskDetails = new StringBuilder();
			StringBuilder lXMLUpdateOtlIdDetails = new StringBuilder();
			foreach (SOSF_IntegratedItem lItem in fIntegrator.NewModifiedDeletedOutlookItems)
			{
				try
				{
					// A null meeting ID is normalized to an empty string so the ID test below
					// needs only one comparison. Non-appointments keep the empty value.
					string lMeetingId = "";
					if (lItem is SOSF_IntegratedAppointment)
					{
						lMeetingId = (lItem as SOSF_IntegratedAppointment).OutlookMeetingID;
						if (lMeetingId == null)
						{
							lMeetingId = "";
						}
					}
					// An item needs a positive Outlook unique ID or a meeting ID. For example,
					// unique ID 0 with meeting ID "" is skipped with MJ989, while unique ID 0 with
					// a non-empty meeting ID is still sent.
					if (lItem.OutlookUniqueID <= 0 && lMeetingId == "")
					{
						throw new SageAdvException("Item has no Outlook Unique ID or Meeting ID assigned", "MJ989", SageExceptionImportanceLevel.ilMinorError, false);
					}
					string lCheckItemResult = CheckItem(lItem);
					if (!lCheckItemResult.Equals(""))
					{
						throw new SageAdvException(lCheckItemResult, "MJ993", SageExceptionImportanceLevel.ilMinorError, false);
					}
					if (lItem is SOSF_IntegratedAppointment)
					{
						lXMLAppointmentDetails.Append(CompileAppointmentXML(lItem as SOSF_IntegratedAppointment));
					}
					else if (lItem is SOSF_IntegratedTask)
					{
						lXMLTaskDetails.Append(CompileTaskXML(lItem as SOSF_IntegratedTask));
					}
					else if (lItem is SOSF_IntegratedContact)
					{
						lXMLContactDetails.Append(CompileContactXML(lItem as SOSF_IntegratedContact));
					}
					else
					{
						throw new SageAdvException("Unknown type of item:" + lItem.GetType().ToString(), "MJ847", SageExceptionImportanceLevel.ilMinorError, false);
					}
				}
				catch (System.Exception X)
				{
					// The failure is recorded against the item as skipped, and the loop continues
					// with the next item, so one bad item does not stop the upload.
					fIntegrator.LogSkippedItem(lItem, "Exception raised: " + X.Message, "Compiling XML with item to be sent to CRM server", "MJ1024");
					SOSF_OutlookIntegrator.Logger.HandleException("MJ826", X, SageExceptionImportanceLevel.ilMinorError);
				}
			}
			// Only CRM items flagged Modified produce an Outlook-ID entry. Unmodified items in
			// that list add nothing, and a failure here is also logged per item.
			foreach (SOSF_IntegratedItem lItem in fIntegrator.NewModifiedDeletedSageItems)
			{
				try
				{
					if (lItem.Modified)
					{
						lXMLUpdateOtlIdDetails.Append(CompileUpdateOtlIdXML(lItem));
					}
				}
				catch (System.Exception X)
				{
					fIntegrator.LogSkippedItem(lItem, "Exception raised: " + X.Message, "Compiling XML with newly assigned Outlook ID to be sent to CRM server", "MJ1025");
					SOSF_OutlookIntegrator.Logger.HandleException("MJ1009", X, SageExceptionImportanceLevel.ilMinorError);
				}
			}
			// The capacity is only an initial size; the 100 extra characters approximate the
			// wrapper tags, and the builder grows if more is needed.
			StringBuilder lResult = new StringBuilder(lXMLAppointmentDetails.Length + lXMLContactDetails.Length + lXMLTaskDetails.Length + 100);
			lResult.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
			// Sections are always written in the order contacts, tasks, appointments, Outlook IDs,
			// and a section with no items is still emitted as an empty element.
			lResult.Append("<sageOTLXMLDetails>");
			lResult.Append("<sageContacts>");
			lResult.Append(lXMLContactDetails);
			lResult.Append("</sageContacts>");
			lResult.Append("<sageTasks>");
			lResult.Append(lXMLTaskDetails);
			lResult.Append("</sageTasks>");
			lResult.Append("<sageAppointments>");
			lResult.Append(lXMLAppointmentDetails);
			lResult.Append("</sageAppointments>");
			lResult.Append("<sageOtlIds>");
			lResult.Append(lXMLUpdateOtlIdDetails);
			lResult.Append("</sageOtlIds>");
			lResult.Append("</sageOTLXMLDetails>");

			return lResult;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="aTask"></param>
		/// <returns></returns>
		private StringBuilder CompileTaskXML(SOSF_IntegratedTask aTask)
		{
			SOSF_OutlookIntegrator.Logger.Log("MJ967", "Compiling XML for task: '" + aTask.Subject + "' @" + aTask.DateFrom.ToString());
			StringBuilder lResult = new StringBuilder();
			string lTaskName = "sageTask";
			lResult.Append("<" + lTaskName + ">");
			CompileItemXML(aTask, lResult);
			lResult.Append(SageUtilities.WrapXmlValue("sageStartDate",
				VelneNix.ConvertDateTimeToCRM(aTask.DateFrom)));
			lResult.Append(SageUtilities.WrapXmlValue("sageEndDate",
				VelneNix.ConvertDateTimeToCRM(aTask.DateTo)));
			lResult.Append(SageUtilities.WrapXmlValue("sageSubject", aTask.Subject));
			lResult.Append(SageUtilities.WrapXmlValue("sageBody", aTask.Body));
			lResult.Append(SageUtilities.WrapXmlValue("sagePriority", VelneNix.ConvertImportanceLevelToCRM(aTask.ImportanceLevel)));
			lResult.Append(SageUtilities.WrapXmlValue("sagePercentComplete", aTask.PercentComplete));
			lResult.Append(SageUtilities.WrapXmlValue("sageStatus", VelneNix.ConvertStatusToCRM(aTask.Status)));
			lResult.Append(SageUtilities.WrapXmlValue("sageReminderOn", aTask.ReminderOn));
			lResult.Append(SageUtilities.WrapXmlValue("sageReminderTime", VelneNix.ConvertDateTimeToCRM(aTask.Reminder)));
			lResult.Append(SageUtilities.WrapXmlValue("sageIsPrivate", ((int)aTask.Sensitivity >= 2)));
			lResult.Append("<sageAttendees>");
			lResult.Append(CompileAttendeeXML(new SOSF_Attendee("CURRENT", OlResponseStatus.olResponseOrganized)));
			lResult.Append("</sageAttendees>");
			SOSF_OutlookIntegrator.Logger.Log("MJ968", "Task details added");
			lResult.Append("</" + lTaskName + ">");
			SOSF_OutlookIntegrator.Logger.Log("MJ969", "XML for task compiled");
			return lResult;
		}

		private StringBuilder CompileContactXML(SOSF_IntegratedContact aContact)
		{
			SOSF_OutlookIntegrator.Logger.Log("MML114", "Compiling XML for contact: '" + aContact.FirstName + " " + aContact.LastName);
			StringBuilder lResult = new StringBuilder();
			string lContactName = "sageContact";
			lResult.Append("<" + lContactName + ">");
			CompileItemXML(aContact, lResult);
			lResult.Append(SageUtilities.WrapXmlValue("sageCreatedDate", aContact.CreationDate));
			lResult.Append(SageUtilities.WrapXmlValue("sageUpdatedDate", aContact.ModificationDate));
			lResult.Append(SageUtilities.WrapXmlValue("sageUpdatedUserEmail", aContact.ModifiedBy));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonFirstName", aContact.FirstName));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonMiddleName", aContact.MiddleName));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonLastName", aContact.LastName));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonSuffix", aContact.Suffix));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonDepartment", aContact.Department));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonEmailAddress", aContact.EmailAddressPrimary));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonSalutation", aContact.Title));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonJobTitle", aContact.JobTitle));
			lResult.Append(SageUtilities.WrapXmlValue("sagePersonWebSite", aContact.WebPage));
			lResult.Append(SageUtilities.WrapXmlValue("sageCompanyName", aContact.CompanyName));
			lResult.Append(SageUtilities.WrapXmlValue("sageStreet", aContact.BusinessAddress.Street1));
			lResult.Append(SageUtilities.WrapXmlValue("sageStreet2", aContact.BusinessAddress.Street2));
			lResult.Append(SageUtilities.WrapXmlValue("sageStreet3", aContact.BusinessAddress.Street3));
			lResult.Append(SageUtilities.WrapXmlValue("sageStreet4", aContact.BusinessAddress.Street4));
			lResult.Append(SageUtilities.WrapXmlValue("sageCity", aContact.BusinessAddress.City));
			lResult.Append(SageUtilities.WrapXmlValue("sageState", aContact.BusinessAddress.Province));
			lResult.Append(SageUtilities.WrapXmlValue("sagePostCode", aContact.BusinessAddress.PostCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageCountry", aContact.BusinessAddress.Country));
			lResult.Append(SageUtilities.WrapXmlValue("sageBusinessFaxCountryCode", aContact.BusinessFaxNumber.CountryCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageBusinessFaxAreaCode", aContact.BusinessFaxNumber.AreaCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageBusinessFaxNumber", aContact.BusinessFaxNumber.LocalNumber));
			lResult.Append(SageUtilities.WrapXmlValue("sageBusinessPhoneCountryCode", aContact.BusinessTelephoneNumber.CountryCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageBusinessPhoneAreaCode", aContact.BusinessTelephoneNumber.AreaCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageBusinessPhoneNumber", aContact.BusinessTelephoneNumber.LocalNumber));
			lResult.Append(SageUtilities.WrapXmlValue("sageHomePhoneCountryCode", aContact.HomeTelephoneNumber.CountryCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageHomePhoneAreaCode", aContact.HomeTelephoneNumber.AreaCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageHomePhoneNumber", aContact.HomeTelephoneNumber.LocalNumber));
			lResult.Append(SageUtilities.WrapXmlValue("sageMobilePhoneCountryCode", aContact.MobileTelephoneNumber.CountryCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageMobilePhoneAreaCode", aContact.MobileTelephoneNumber.AreaCode));
			lResult.Append(SageUtilities.WrapXmlValue("sageMobilePhoneNumber", aContact.MobileTelephoneNumber.LocalNumber));

			SOSF_OutlookIntegrator.Logger.Log("MML115", "Contact details added");
			lResult.Append("</" + lContactName + ">");
			SOSF_OutlookIntegrator.Logger.Log("MML116", "XML for contact compiled");
			return lResult;
		}

		/// <summary>
		/// Connection info generated for logging purposes.
		/// </summary>
		/// <returns>Connection info 'Server:xxx; Installation:xxx; UserName:xxx; '</returns>
		public override string TargetSystemConnectionString()
		{
			// The three properties are read from the plugin each time this method is called, so
			// the result reflects the current connection settings.
			return "Server:" + CrmOutlookPlugin.DelphiPlugin.GetProperty("ServerName")
				+ "; Installation:" + CrmOutlookPlugin.DelphiPlugin.GetProperty("InstallationName")
				+ "; UserName:" + CrmOutlookPlugin.DelphiPlugin.GetProperty("UserName") + "; ";
		}

		/// <summary>
		/// The header is inserted verbatim as already-built XML, while the details go through
		/// WrapXmlValue. GetModifications passes an empty details string here; PushUpdates sends
		/// its document without this wrapper.
		/// </summary>
		public string GetXMLMessage(string aXMLHeader, string aXMLDetails)
		{
			StringBuilder lResult = new StringBuilder();

			lResult.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"no\"?>");
			lResult.Append("<sageOTLXMLMessage>");
			lResult.Append(aXMLHeader);
			lResult.Append(SageUtilities.WrapXmlValue("sageOTLXMLDetails", aXMLDetails));
			lResult.Append("</sageOTLXMLMessage>");

			return lResult.ToString();
		}

		/// <summary>
		/// Builds the request header: the three last-sync times, six download and upload flags
		/// converted with BoolToXML, and the status, stack trace and error texts as given.
		/// </summary>
		public string GetXMLMessageHeader(bool ADownloadContacts, bool ADownloadTasks, bool ADownloadAppointments,
			bool AUploadContacts, bool AUploadTasks, bool AUploadAppointments, string AStatus, string AStackTrace, string AErrorMessage)
		{
			StringBuilder lResult = new StringBuilder();
			//Extending time interval with 10 minutes to account and prevent missing items because
			//  local and server times are not synchronized
			TimeSpan lDtDeltaToExtend = new TimeSpan(0, -10, 0);

			lResult.Append("<sageOTLXMLHeader>");
			lResult.Append(SageUtilities.WrapXmlValue("sageOTLVersion", Convert.ToString((int)fIntegrator.OutlookVersion)));
			// Each stored sync time is moved back by the negative ten-minute delta through
			// AddSafeDateTimeDelta before conversion. For example, a last appointment sync at
			// 12:00 is sent as 11:50.
			lResult.Append(SageUtilities.WrapXmlValue("sageLastAppointmentSyncDate",
				SageUtilities.DateToXML(SageUtilities.AddSafeDateTimeDelta(SOSF_SynchronizationSettings.LastAppointmentSyncTime, lDtDeltaToExtend))));
			lResult.Append(SageUtilities.WrapXmlValue("sageLastTaskSyncDate",
				SageUtilities.DateToXML(SageUtilities.AddSafeDateTimeDelta(SOSF_SynchronizationSettings.LastTaskSyncTime, lDtDeltaToExtend))));
			lResult.Append(SageUtilities.WrapXmlValue("sageLastContactSyncDate",
				SageUtilities.DateToXML(SageUtilities.AddSafeDateTimeDelta(SOSF_SynchronizationSettings.LastContactSyncTime, lDtDeltaToExtend))));
			lResult.Append(SageUtilities.WrapXmlValue("sageDownloadContacts", SageUtilities.BoolToXML(ADownloadContacts)));
			lResult.Append(SageUtilities.WrapXmlValue("sageDownloadTasks", SageUtilities.BoolToXML(ADownloadTasks)));
			lResult.Append(SageUtilities.WrapXmlValue("sageDownloadAppointments", SageUtilities.BoolToXML(ADownloadAppointments)));
			lResult.Append(SageUtilities.WrapXmlValue("sageUploadContacts", SageUtilities.BoolToXML(AUploadContacts)));
			lResult.Append(SageUtilities.WrapXmlValue("sageUploadTasks", SageUtilities.BoolToXML(AUploadTasks)));
			lResult.Append(SageUtilities.WrapXmlValue("sageUploadAppointments", SageUtilities.BoolToXML(AUploadAppointments)));
			lResult.Append(SageUtilities.WrapXmlValue("sageStatus", AStatus));
			lResult.Append(SageUtilities.WrapXmlValue("sageStackTrace", AStackTrace));
			lResult.Append(SageUtilities.WrapXmlValue("sageErrorMessage", AErrorMessage));
			lResult.Append("</sageOTLXMLHeader>");
			return lResult.ToString();
		}

		/// <summary>
		/// Parses one batch of server nodes into CRM items and appends them to
		/// fIntegrator.NewModifiedDeletedSageItems. ProcessXMLModificationsMessage clears the list
		/// only on its first call, so the batches accumulate.
		/// </summary>
		protected void LoadItems(XmlNodeList aXmlNodeList, bool aClearList)
		{
			if (aClearList) fIntegrator.NewModifiedDeletedSageItems.Clear();
			SOSF_IntegratedItem lItem = null;
			int lResponseCount = aXmlNodeList.Count;
			int lResponseIdx = 0;
			foreach (XmlNode lNode in aXmlNodeList)
			{
				try
				{
					// Progress is reported with a running index before each node is parsed; three
					// nodes report 0, 1 and 2 out of 3.
					fIntegrator.FireOnProgress("ParsingResp1", lResponseIdx++, lResponseCount);
					// Resetting here makes a skipped-item log refer to the current node, or to
					// null when the factory itself failed, rather than to the previous node's
					// item.
					lItem = null;
					if (lNode.Name == "sageAppointment")
						lItem = CrmSOSF_IntegratedAppointmentFactory.CreateSageIntegratedAppointment(lNode);
					else if (lNode.Name == "sageTask")
						lItem = CrmSOSF_IntegratedTaskFactory.CreateSageIntegratedTask(lNode);
					else if (lNode.Name == "sageContact")
						lItem = CrmSOSF_IntegratedContactFactory.CreateSageIntegratedContact(lNode);
					// A node name other than the three handled ones, or a factory that returns
					// null, leaves lItem null and skips the node with MML92.
					if (lItem == null) throw new SageAdvException("Incorrect item type", "MML92", SageExceptionImportanceLevel.ilMinorError, false);
					// Items created as CrmSOSF_IntegratedRecurringAppointment are rejected rather
					// than added.
					if (lItem is CrmSOSF_IntegratedRecurringAppointment) //connector error, not server error
						throw new SageAdvException("Incorrect recurring appointment pattern type", "MML93", SageExceptionImportanceLevel.ilMinorError, false);
					// A non-deleted appointment is accepted only when its Recipients list contains
					// the current user's email address; otherwise it is skipped with MJ1089.
					if (!lItem.Deleted && lItem is SOSF_IntegratedAppointment
						&& (lItem as SOSF_IntegratedAppointment).Recipients.IndexOf(SOSF_OutlookIntegrator.Instance().CurrentUserEmailAddress) < 0)
						// Axapta connector(using Progress for caching) can synchronize appointment only if
						//  it is created by current user. Users that are added as exceptions only are also unable
						//  to get appointment.
						throw new SageAdvException("So far CRM Outlook Plugin can't synchronize recurring appointments for users that are added to exception only", "MJ1089", SageExceptionImportanceLevel.ilMinorError, false);
					// Unlike CheckItem, the names are compared without trimming, so only names
					// that are exactly empty are rejected here.
					if (lItem is SOSF_IntegratedContact
						&& (lItem as SOSF_IntegratedContact).FirstName.Equals("")
						&& (lItem as SOSF_IntegratedContact).LastName.Equals(""))
						throw new SageAdvException("CRM Outlook plugin cannot synchronize contacts with empty first and last name", "MML117", SageExceptionImportanceLevel.ilMinorError, false);
					fIntegrator.NewModifiedDeletedSageItems.Add(lItem);
				}
				catch (System.Exception X)
				{
					// Any failure for a node logs it as skipped and continues, so the item is
					// simply not added to the list.
					fIntegrator.LogSkippedItem(lItem, "Exception raised: " + X.Message, "Parsing XML message recived from CRM server", "MML94");
					SOSF_OutlookIntegrator.Logger.HandleException("MML95", X, SageExceptionImportanceLevel.ilMinorError);
				}
			}

		}

		/// <summary>
		/// Rejects a reply before parsing: null, whitespace-only, or not starting with "&lt;?xml"
		/// (compared case-insensitively). An HTML error page such as "&lt;html&gt;…" fails with
		/// MJ1061, and the whole reply is included in the message.
		/// </summary>
		private void CheckResponse(string aResponse)
		{
			if (aResponse == null)
			{
				throw new SageAdvException("Null response from the server", "MJ1059", SageExceptionImportanceLevel.ilMajorError, false);
			}
			if (aResponse.Trim() == "")
			{
				throw new SageAdvException("Empty response from the server", "MJ1060", SageExceptionImportanceLevel.ilMajorError, false);
			}
			if (!aResponse.ToLower().StartsWith("<?xml"))
			{
				throw new SageAdvException("Invalid response from the server: '" + aResponse + "'", "MJ1061", SageExceptionImportanceLevel.ilMajorError, false);
			}
		}

		/// <summary>
		/// Turns the reply to GetModifications into CRM items. The reply must contain exactly one
		/// sageXMLParserStatus element whose text is "Success"; any other value aborts the whole
		/// download with a major error.
		/// </summary>
		protected void ProcessXMLModificationsMessage(string aXMLMessage)
		{
			fIntegrator.FireOnProgress("ParsingResp1", 0, false);
			CheckResponse(aXMLMessage);

			XmlDocument lXmlDoc = new XmlDocument();
			// With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
			// server's XML.
			lXmlDoc.XmlResolver = null;
			lXmlDoc.LoadXml(aXMLMessage);

			XmlNodeList lXmlNodeList = null;
			lXmlNodeList = lXmlDoc.GetElementsByTagName("sageXMLParserStatus");
			if (lXmlNodeList.Count != 1)
			{
				throw new SageAdvException("Cannot verify CRM server status", "MJ1113", SageExceptionImportanceLevel.ilMajorError, false);
			}
			if (lXmlNodeList[0].InnerText != "Success")
			{
				// Any of the diagnostic tags may be missing, and a missing one makes its lookup
				// fail. That failure is only logged, so MJ1120 is still thrown afterwards.
				try
				{
					SOSF_OutlookIntegrator.Logger.LogF("MJ1115", "XML Parser status:'" + lXmlNodeList[0].InnerText + "'");
					SOSF_OutlookIntegrator.Logger.LogF("MJ1116", "XML Parser stack on status:'" + lXmlDoc.GetElementsByTagName("sageStackOnXMLParserStatus")[0].InnerText + "'");
					SOSF_OutlookIntegrator.Logger.LogF("MJ1117", "Server exception:'" + lXmlDoc.GetElementsByTagName("sageExceptionMessage")[0].InnerText + "'");
					SOSF_OutlookIntegrator.Logger.LogF("MJ1118", "Server stack on exception:'" + lXmlDoc.GetElementsByTagName("sageStackOnException")[0].InnerText + "'");
				}
				catch (System.Exception X)
				{
					SOSF_OutlookIntegrator.Logger.HandleException("MJ1119", X, SageExceptionImportanceLevel.ilMinorError);
				}
				throw new SageAdvException("There was an error on the CRM Server side", "MJ1120", SageExceptionImportanceLevel.ilMajorError, false);
			}

			// Contacts are loaded first with aClearList true, which drops the previous list
			// contents once per reply. Tasks and appointments are then appended.
			// GetElementsByTagName matches these names at any depth in the document.
			lXmlNodeList = lXmlDoc.GetElementsByTagName("sageContact");
			LoadItems(lXmlNodeList, true);
			lXmlNodeList = lXmlDoc.GetElementsByTagName("sageTask");
			LoadItems(lXmlNodeList, false);
			lXmlNodeList = lXmlDoc.GetElementsByTagName("sageAppointment");
			LoadItems(lXmlNodeList, false);
		}

		/// <summary>
		/// Handles the reply to PushUpdates, processing only the first SuccessfulElements and the
		/// first FailedElements element and reporting progress at 0, 50 and 100. A major error
		/// while processing the successful elements propagates, so the failed elements are then not
		/// processed.
		/// </summary>
		private void PushUpdates_ProcessResponse(string aResponse)
		{
			fIntegrator.FireOnProgress("ParsingResp2", 0, false);
			CheckResponse(aResponse);

			XmlDocument lXmlDoc = new XmlDocument();
			lXmlDoc.XmlResolver = null;
			lXmlDoc.LoadXml(aResponse);

			XmlNodeList lXmlNodeList = lXmlDoc.GetElementsByTagName("SuccessfulElements");
			if (lXmlNodeList.Count > 0)
			{
				PushUpdates_ProcessSuccesfulElements(lXmlNodeList.Item(0));
			}
			fIntegrator.FireOnProgress("ParsingResp2", 50, false);
			lXmlNodeList = lXmlDoc.GetElementsByTagName("FailedElements");
			if (lXmlNodeList.Count > 0)
			{
				PushUpdates_ProcessFailedElements(lXmlNodeList.Item(0));
			}
			fIntegrator.FireOnProgress("ParsingResp2", 100, false);
		}

		/// <summary>
		/// Each child must be map or unmap and have exactly two children, sageServerID and
		/// sageOtlUniqueID. Anything else throws a major error that ends processing of the
		/// remaining children. Non-numeric IDs make the Parse calls throw.
		/// </summary>
		private void PushUpdates_ProcessSuccesfulElements(XmlNode aElements)
		{
			foreach (XmlNode lNode in aElements.ChildNodes)
			{
				if (lNode.Name != "map" && lNode.Name != "unmap")
				{
					throw new SageAdvException("Unrecognized node: '" + lNode.InnerText + "'", "MJ911", SageExceptionImportanceLevel.ilMajorError, false);
				}
				bool lIsMapping = (lNode.Name == "map");
				if (lNode.ChildNodes.Count != 2)
				{
					throw new SageAdvException("Wrong number of child nodes", "MJ885", SageExceptionImportanceLevel.ilMajorError, false);
				}
				int lServerID = -1;
				uint lOtlUniqueID = 0;
				foreach (XmlNode lNode2 in lNode.ChildNodes)
				{
					if (lNode2.Name == "sageServerID")
					{
						lServerID = int.Parse(lNode2.InnerText);
					}
					else if (lNode2.Name == "sageOtlUniqueID")
					{
						lOtlUniqueID = uint.Parse(lNode2.InnerText);
					}
					else
					{
						throw new SageAdvException("Unrecognized child node:'" + lNode2.Name + "'", "MJ908", SageExceptionImportanceLevel.ilMajorError, false);
					}
				}
				// Entries with server ID ≤ 0 and unique ID 0 are ignored. The lookup uses only the
				// Outlook unique ID. A map entry creates a mapping when none exists and refreshes
				// it when one does. An unmap entry removes an existing mapping and does nothing
				// otherwise.
				if (lServerID > 0 || lOtlUniqueID != 0)
				{
					SOSF_MappedItem lMapping = SOSF_MappedItemsList.Instance().FindUsingOutlookUniqueID(lOtlUniqueID);
					if (lIsMapping && lMapping == null)
					{ //add mapping
						// The new mapping takes its content from the item that was sent. If no
						// sent item has that unique ID, nothing is added and only MJ912 is logged.
						SOSF_IntegratedItem lItem = fIntegrator.NewModifiedDeletedOutlookItems.FindUsingOutlookUniqueId(lOtlUniqueID);
						if (lItem != null)
						{
							lMapping = new SOSF_MappedItem();
							SetMappingProperties(lServerID, lOtlUniqueID, lMapping, lItem);
							SOSF_MappedItemsList.Instance().AddMapping(lMapping);
						}
						else
						{
							SOSF_OutlookIntegrator.Logger.LogF("MJ912", "Unable to find sent item for outlook unique id:" + lOtlUniqueID);
						}
					}
					else if (lIsMapping && lMapping != null)
					{ //update mapping
						SOSF_IntegratedItem lItem = fIntegrator.NewModifiedDeletedOutlookItems.FindUsingOutlookUniqueId(lOtlUniqueID);
						if (lItem != null)
						{
							// This path edits an existing mapping object in place, so the list is
							// saved explicitly afterwards.
							SetMappingProperties(lServerID, lOtlUniqueID, lMapping, lItem);
							SOSF_MappedItemsList.Instance().Save();
						}
						else
						{
							SOSF_OutlookIntegrator.Logger.LogF("MJ914", "Unable to find sent item for outlook unique id:" + lOtlUniqueID);
						}
					}
					else if (!lIsMapping && lMapping != null)
					{ //remove mapping
						SOSF_MappedItemsList.Instance().RemoveMappingUsingOutlookUniqueID(lMapping.OutlookUniqueID);
					}
					else { /* no need to report something */ }
				}
			}
		}

		/// <summary>
		/// Fills a mapping from the server's reply and the item that was sent. SageServerCRC32
		/// stores the checksum of the item as sent.
		/// </summary>
		private void SetMappingProperties(int aServerID, uint aOtlUniqueID, SOSF_MappedItem aMapping, SOSF_IntegratedItem aSentItem)
		{
			aMapping.OutlookEntryID = aSentItem.OutlookEntryID;
			aMapping.OutlookUniqueID = aOtlUniqueID;
			aMapping.SageServerCRC32 = aSentItem.CRC32();
			aMapping.SageServerID = aServerID;
			// The item type follows the runtime type, and only appointments copy a meeting ID. An
			// unrecognized type throws MJ913 after the IDs and checksum have already been written,
			// so on the add path AddMapping is not reached.
			if (aSentItem is SOSF_IntegratedAppointment)
			{
				if (aSentItem is SOSF_IntegratedRecurringAppointment)
				{
					aMapping.ItemType = SOSF_MappedItemType.itRecurringAppointment;
				}
				else
				{
					aMapping.ItemType = SOSF_MappedItemType.itRegularAppointment;
				}
				aMapping.OutlookMeetingID = (aSentItem as SOSF_IntegratedAppointment).OutlookMeetingID;
			}
			else if (aSentItem is SOSF_IntegratedTask)
			{
				aMapping.ItemType = SOSF_MappedItemType.itTask;
			}
			else if (aSentItem is SOSF_IntegratedContact)
			{
				aMapping.ItemType = SOSF_MappedItemType.itContact;
			}
			else
			{
				throw new SageAdvException("Unrecognized type: '" + aSentItem.GetType().ToString() + "'", "MJ913", SageExceptionImportanceLevel.ilMajorError, false);
			}
		}

		/// <summary>
		/// Each failure entry must be named Appointment, Task or Contact and have exactly three
		/// children: sageServerID, sageOtlUniqueID and ErrorMessage. Any other shape throws a major
		/// error and stops processing of the remaining entries.
		/// </summary>
		private void PushUpdates_ProcessFailedElements(XmlNode aElements)
		{
			foreach (XmlNode n1 in aElements.ChildNodes)
			{
				if (n1.Name != "Appointment" && n1.Name != "Task" && n1.Name != "Contact")
				{
					throw new SageAdvException("Unrecognized node: '" + n1.InnerText + "'", "MJ915", SageExceptionImportanceLevel.ilMajorError, false);
				}
				if (n1.ChildNodes.Count != 3)
				{
					throw new SageAdvException("Wrong number of child nodes", "MJ916", SageExceptionImportanceLevel.ilMajorError, false);
				}
				int lServerID = -1;
				uint lOtlUniqueID = 0;
				string lErrorMessage = "";
				foreach (XmlNode n2 in n1.ChildNodes)
				{
					if (n2.Name == "sageServerID")
					{
						lServerID = int.Parse(n2.InnerText);
					}
					else if (n2.Name == "sageOtlUniqueID")
					{
						lOtlUniqueID = uint.Parse(n2.InnerText);
					}
					else if (n2.Name == "ErrorMessage")
					{
						lErrorMessage = n2.InnerText;
					}
					else
					{
						throw new SageAdvException("Unrecognized child node:'" + n2.Name + "'", "MJ918", SageExceptionImportanceLevel.ilMajorError, false);
					}
				}

				// The unique ID is looked up first among the sent Outlook items, then among the
				// CRM items whose Outlook ID was reported. The first match is logged as skipped
				// with the matching context; if neither matches, the error is only written to the
				// log.
				SOSF_IntegratedItem lSentItem = fIntegrator.NewModifiedDeletedOutlookItems.FindUsingOutlookUniqueId(lOtlUniqueID);
				SOSF_IntegratedItem lSentSageItem = fIntegrator.NewModifiedDeletedSageItems.FindUsingOutlookUniqueId(lOtlUniqueID);
				if (lSentItem != null)
				{
					fIntegrator.LogSkippedItem(lSentItem, "Exception raised on the CRM server: " + lErrorMessage, "Writing item on the CRM server", "MJ1028");
					SOSF_OutlookIntegrator.Logger.LogF("MJ917",
						string.Format("Error writing on the server (server id: {0}, otl unique id: {1}) - error message:'{2}'",
						lServerID, lOtlUniqueID, lErrorMessage));
				}
				else if (lSentSageItem != null)
				{
					fIntegrator.LogSkippedItem(lSentSageItem, "Exception raised on the CRM server: " + lErrorMessage, "Updating Outlook ID on the CRM server", "MJ1029");
					SOSF_OutlookIntegrator.Logger.LogF("MJ1027",
						string.Format("Error writing on the server (server id: {0}, otl unique id: {1}) - error message:'{2}'",
						lServerID, lOtlUniqueID, lErrorMessage));
				}
				else
				{
					SOSF_OutlookIntegrator.Logger.LogF("MJ919",
						string.Format("Error writing on the server (server id: {0}, otl unique id: {1}) - error message:'{2}'",
						lServerID, lOtlUniqueID, lErrorMessage));
				}
			}
		}

		/// <summary>
		/// Downloads changes from CRM: sends Act=1904 with the plugin version, client code page and
		/// sync object types in the query string, then parses the reply into CRM items.
		/// </summary>
		override public void GetModifications()
		{
			fIntegrator.FireOnProgress("CommWithCrm1", 0, false);
			string lHeader = "outlookpluginversion=" + CrmGlobalSettings.OutlookPluginVersion
				+ "&Act=1904"
				+ "&CP=" + CrmGlobalSettings.ClientCodePage
				+ "&syncobjects=" + fIntegrator.SyncObjectTypes;
			StringBuilder lMessage = new StringBuilder();
			// Download flags come from the SyncObjectTypes bit flags, and all upload flags are
			// false. For example, soContacts|soTasks requests contacts and tasks but not
			// appointments. The details part is an empty string.
			lMessage.Append(GetXMLMessage(GetXMLMessageHeader(
				((fIntegrator.SyncObjectTypes & SOSF_SyncObjectTypes.soContacts) == SOSF_SyncObjectTypes.soContacts),
				((fIntegrator.SyncObjectTypes & SOSF_SyncObjectTypes.soTasks) == SOSF_SyncObjectTypes.soTasks),
				((fIntegrator.SyncObjectTypes & SOSF_SyncObjectTypes.soAppointments) == SOSF_SyncObjectTypes.soAppointments),
				false, false, false, //do we update the server?
				"", "", ""), ""));
			if (CrmGlobalSettings.DebugLevel >= 2)
			{
				SOSF_OutlookIntegrator.Logger.LogF("MJ1022", "Query for server to get new and modified stuff:\r\n" + lMessage.ToString() + "\r\n");
			}
			String lResponse = CrmOutlookPlugin.Instance().BrowseCrm(
				CrmServletType.stContactDump, lHeader, lMessage.ToString(), fCRMSessionID);
			if (CrmGlobalSettings.DebugLevel >= 2)
			{
				SOSF_OutlookIntegrator.Logger.LogF("MJ1023", "New and modified stuff from CRM:\r\n" + lResponse + "\r\n");
			}

			// The reply is trimmed before parsing, so leading whitespace does not cause the
			// "<?xml" prefix test in CheckResponse to fail.
			ProcessXMLModificationsMessage(lResponse.Trim());
		}

		/// <summary>
		/// outlook -> crm
		/// </summary>
		override public void PushUpdates()
		{
			// Uploads Outlook changes: sends the compiled document with Act=1903 and otherwise the
			// same query parameters as GetModifications, then applies the server's success and
			// failure lists to the mappings.
			fIntegrator.FireOnProgress("CommWithCrm2", 0, false);
			// At debug level 2 or higher, both the outgoing document and the server's reply are
			// logged in full.
			StringBuilder lMessage = CompileToServerXML();
			if (CrmGlobalSettings.DebugLevel >= 2)
			{
				SOSF_OutlookIntegrator.Logger.LogF("MJ1020", "Updates from Outlook to Server:\r\n" + lMessage.ToString() + "\r\n");
			}
			string lResponse = CrmOutlookPlugin.Instance().BrowseCrm(
				CrmServletType.stContactDump,
				"outlookpluginversion=" + CrmGlobalSettings.OutlookPluginVersion
					+ "&Act=1903&CP=" + CrmGlobalSettings.ClientCodePage + "&syncobjects=" + fIntegrator.SyncObjectTypes,
				lMessage.ToString(), fCRMSessionID).Trim();
			if (CrmGlobalSettings.DebugLevel >= 2)
			{
				SOSF_OutlookIntegrator.Logger.LogF("MJ1021", "Response from CRM server:\r\n" + lResponse + "\r\n");
			}

			PushUpdates_ProcessResponse(lResponse);
		}
	}
}
