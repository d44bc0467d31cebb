using System;
using System.Xml;
using Microsoft.Office.Interop.Outlook;

using Sage.OtlSyncFramework;
using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// A factory class for tasks
	/// </summary>
	public class CrmSOSF_IntegratedTaskFactory
	{
		/// <summary>
		/// The private constructor prevents instances; all use is through the static
		/// CreateSageIntegratedTask.
		/// </summary>
		private CrmSOSF_IntegratedTaskFactory()
		{
		}

		#region *** PUBLIC

		/// <summary>Creates a new Sage Integrated Task based on the passed XMLNode that contains the necessary info
		/// SOSF.XML_ROOT-SOSF.XML_SAGE_ITEM-SOSF.XML_TASK-STD_TASK_FIELDS
		/// </summary>
		/// <param name="aXmlNode"></param>
		/// <returns>An initialized SageIntegratedTask object filled with the values from the xml node</returns>
		public static SOSF_IntegratedTask CreateSageIntegratedTask(XmlNode aXmlNode)
		{
			// The log codes differ per step, so Begin and End entries can be matched in the log.
			const string METHOD_NAME = "MML10";
			SOSF_OutlookIntegrator.Logger.Log(METHOD_NAME, "SageIntegratedTaskFactory->CreateSageIntegratedTask: Begin");

			// ReadTaskDetails fills every field, and the empty check runs after it, so it sees the
			// parsed Subject and Body.
			SOSF_IntegratedTask result = new SOSF_IntegratedTask();
			ReadTaskDetails(result, aXmlNode);
			// Empty tasks cannot be synchronized
			if ((result.Subject == "") && (result.Body == ""))
				throw new SageAdvException("Cannot synchronize task with empty subject and body", "MJ1235", SageExceptionImportanceLevel.ilMajorError, false);

			// Reached only if the task has a subject or a body; a task with both empty throws
			// MJ1235 above.
			SOSF_OutlookIntegrator.Logger.Log("MML19", "SageIntegratedTaskFactory->CreateSageIntegratedTask: End");
			return result;
		}
		#endregion

		#region *** PRIVATE
		
		// Fills in the fields of the Sage task based on the key/values of the xml node
		private static void ReadTaskDetails(SOSF_IntegratedTask aSageTask, XmlNode aXmlNode)
		{
			// The GetSafe readers are given one node, and every field name is read relative to it.
			const string METHOD_NAME = "MML11";
			SOSF_OutlookIntegrator.Logger.Log(METHOD_NAME, "SageIntegratedTaskFactory->ReadTaskDetails: Begin");

			// A null task skips all reads silently, so the caller gets no error for it.
			if (aSageTask != null)
			{
				// Server fields keep their raw values; only dates, status and priority go through
				// VelneNix.
				aSageTask.SageServerID				= SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageServerID");
				aSageTask.OutlookUniqueID			= SageUtilities.GetSafeXMLNodeValueAsUInt(aXmlNode, "sageOtlUniqueID");
				aSageTask.CreationDate				= SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageCreatedDate");
				aSageTask.ModificationDate			= SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageUpdatedDate");
				aSageTask.ModifiedBy                = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageUpdatedUserEmail");
				aSageTask.Deleted					= SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsDeleted");

				// Dates and times
				DateTime dtmHolder;
				// Start, end and reminder are parsed as DateTime and then converted to the Outlook
				// form before they are stored.
				dtmHolder							= SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageStartDateTime");
				aSageTask.DateFrom					= VelneNix.ConvertDateTimeToOTL(dtmHolder);

				dtmHolder							= SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageEndDateTime");
				aSageTask.DateTo					= VelneNix.ConvertDateTimeToOTL(dtmHolder);

				// Get subject/body, dates, times - seems to be the same for all appointments
				aSageTask.Subject					= SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageSubject");
				// Subject and Body feed the empty-task check in CreateSageIntegratedTask, so they
				// must stay strings.
				aSageTask.Body						= SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBody");

				// Get/convert the status - Sage/Act
				string statusHolder					= SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageStatus");
				// Status and priority arrive as text codes and are mapped by the converter, not
				// parsed as numbers.
				aSageTask.Status					= VelneNix.ConvertStatusToOTL(statusHolder);
		
				// Get percent complete 
				aSageTask.PercentComplete			= SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sagePercentComplete");

				// Get/convert the priority - Sage/Act
				string priorityHolder				= SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePriority");
				// The text priority becomes the Outlook importance level.
				aSageTask.ImportanceLevel			= VelneNix.ConvertImportanceLevelToOTL(priorityHolder);

				// Get reminder info - date/time - Sage/Act
				dtmHolder							= SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageNotifyDateTime");
				// The reminder moment is converted the same way as the start and end dates; the
				// on/off flag is read separately.
				aSageTask.Reminder					= VelneNix.ConvertDateTimeToOTL(dtmHolder);
				aSageTask.ReminderOn				= SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageReminderOn");

				// Private/not private
				aSageTask.Sensitivity				= SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsPrivate") ?
					OlSensitivity.olPrivate : OlSensitivity.olNormal;
			}
			SOSF_OutlookIntegrator.Logger.Log("MML12", "SageIntegratedTaskFactory->ReadTaskDetails: End");
		}
		#endregion
	}
}
