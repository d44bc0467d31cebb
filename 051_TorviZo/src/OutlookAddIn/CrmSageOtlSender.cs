/*
 * Synchronises Outlook tasks and appointments with a CRM server over one CRM session, opened when
 * the sender is constructed and logged out in Release. GetModifications sends a header-only
 * request and parses the returned sageTask and sageAppointment elements into
 * fIntegrator.NewModifiedDeletedSageItems. PushUpdates turns
 * fIntegrator.NewModifiedDeletedOutlookItems, plus the modified entries of
 * NewModifiedDeletedSageItems, into one XML document. It posts that document and applies the
 * server's map, unmap and failure entries to OutlookIntegratorIDMapper. Both lists live on the
 * shared integrator, so the mapping step depends on the items that were sent still being in those
 * lists when the response is read.
 */
using System;
using System.Text;

using Microsoft.Office.Interop.Outlook;
using TorviZo;

using Sage.SimpleLog;
using Sage.ExceptionHandling;
using Sage.StandaloneUtilities;

using System.Xml;

using System.Windows.Forms;

namespace OutlookAddIn
{
  /// <summary>
  /// CRM-specific sender that builds the XML request bodies by string concatenation, sends them
  /// through CrmOutlookPlugin.BrowseCrm, and parses the replies with XmlDocument.
  /// </summary>
  class CrmSageOtlSender : SageOtlSender
  {
    /// <summary>
    /// Session id passed to every BrowseCrm call, including the logout in Release; the constructor
    /// guarantees it is non-empty once an instance exists.
    /// </summary>
    private string fCRMSessionID;

    public CrmSageOtlSender(ValroTo aIntegrator) : base(aIntegrator)
    {
      // A new session is requested per sender instance, so each instance logs in and out on its
      // own.
      fCRMSessionID = CrmOutlookPlugin.Instance().GetNewSession();
      if (fCRMSessionID.Equals(""))
      {
        // An empty session id aborts construction with a major error, so no sender exists without
        // a session to send on.
        throw new SageAdvException("Cannot obtain CRM session",
          "MJ841", SageExceptionImportanceLevel.ilMajorError, false);
      }
    }

    public override void Release()
    {
      // Any exception from the base release or the logout is logged as a minor error and
      // swallowed. If base.Release throws, the logout call is not reached.
      try
      {
        base.Release();
        if (!fCRMSessionID.Equals(""))
        {
          // Logout uses the stLogout servlet with empty query and body strings; only the session
          // id matters here.
          CrmOutlookPlugin.Instance().BrowseCrm(CrmServletType.stLogout, "", "", fCRMSessionID);
        }
      }
      catch (Exception e1)
      {
        ValroTo.Logger.HandleException("MJ1008", e1, SageExceptionImportanceLevel.ilMinorError);
      }
    }

    /// <summary>
    /// Appends the three identity fields shared by tasks, appointments and recurring-appointment
    /// exceptions, with no enclosing element; the caller supplies the wrapper.
    /// </summary>
    private void CompileItemXML(SageIntegratedItem aItem, StringBuilder aResult)
    {
      aResult.Append(SageUtilities.WrapXmlValue("sageServerID", aItem.SageServerID));
      aResult.Append(SageUtilities.WrapXmlValue("sageOtlUniqueID", aItem.OutlookUniqueID));
      aResult.Append(SageUtilities.WrapXmlValue("sageIsDeleted", aItem.Deleted));
    }

    /// <summary>
    /// Appends the fields shared by whole appointments and by non-deleted exceptions of a recurring
    /// one, ending with the attendee list.
    /// </summary>
    private void CompileAppointmentSharedXML(SageIntegratedAppointment aAppointment, StringBuilder aResult)
    {
      aResult.Append(SageUtilities.WrapXmlValue("sageDeclined", aAppointment.Declined));
      aResult.Append(SageUtilities.WrapXmlValue("sageMeetingId", aAppointment.OutlookMeetingID));

      aResult.Append(SageUtilities.WrapXmlValue("sageStartDateTime", aAppointment.DateTimeFrom));
      aResult.Append(SageUtilities.WrapXmlValue("sageEndDateTime", aAppointment.DateTimeTo));
      aResult.Append(SageUtilities.WrapXmlValue("sageSubject", aAppointment.Subject));
      aResult.Append(SageUtilities.WrapXmlValue("sageBody", aAppointment.Body));
      aResult.Append(SageUtilities.WrapXmlValue("sageReminderOn", aAppointment.ReminderOn));
      aResult.Append(SageUtilities.WrapXmlValue("sageNotifyDelta", aAppointment.Reminder));
      // OlSensitivity orders olNormal, olPersonal, olPrivate, olConfidential, so both private and
      // confidential items are sent as sageIsPrivate true.
      aResult.Append(SageUtilities.WrapXmlValue("sageIsPrivate", (aAppointment.Sensitivity >= OlSensitivity.olPrivate)));
      aResult.Append(SageUtilities.WrapXmlValue("sagePriority", VelneNix.ConvertImportanceLevelToCRM(aAppointment.ImportanceLevel)));
      aResult.Append(SageUtilities.WrapXmlValue("sageOrganizerEmail", aAppointment.Organizer));

      aResult.Append("<sageAttendees>");

      // Attendees who declined are left out; if every attendee declined, an empty sageAttendees
      // element is still written.
      foreach (SageAttendee lAttendee in aAppointment.Recipients)
      {
        if (lAttendee.ResponseStatus != OlResponseStatus.olResponseDeclined)
        {
          aResult.Append(CompileAttendeeXML(lAttendee));
        }
      }

      aResult.Append("</sageAttendees>");
    }

    /// <summary>
    /// Builds one entry that reports an item's Outlook unique id back to the server, as Map_T for
    /// tasks and Map_A for appointments. Any other type throws MJ1011, which CompileToServerXML
    /// catches and logs as a skipped item.
    /// </summary>
    private static string CompileUpdateOtlIdXML(SageIntegratedItem aItem)
    {
      string lXMLTag;
      string lMeetingID = null;
      if (aItem is SageIntegratedTask)
      {
        lXMLTag = "Map_T";
      }
      else if (aItem is SageIntegratedAppointment)
      {
        lXMLTag = "Map_A";
        lMeetingID = ((SageIntegratedAppointment)aItem).OutlookMeetingID;
      }
      else
      {
        throw new SageAdvException("Invalid type", "MJ1011", SageExceptionImportanceLevel.ilMajorError, false);
      }

      StringBuilder lResult = new StringBuilder();

      lResult.Append("<" + lXMLTag + ">");
      lResult.Append(SageUtilities.WrapXmlValue("sageServerID", aItem.SageServerID));
      lResult.Append(SageUtilities.WrapXmlValue("sageOtlUniqueID", aItem.OutlookUniqueID));
      // The meeting id is written only when it is neither null nor empty, so a Map_A entry may
      // carry just the two ids.
      if ((lMeetingID != null) && (lMeetingID != ""))
      {
        lResult.Append(SageUtilities.WrapXmlValue("sageMeetingId", lMeetingID));
      }
      lResult.Append("</" + lXMLTag + ">");

      return lResult.ToString();
    }
    
    /// <summary>
    /// Each attendee is sent as its email address only; response status and other attendee data are
    /// not included.
    /// </summary>
    private static string CompileAttendeeXML(SageAttendee lAttendee)
    {
      return "<sageAttendee>" +
          SageUtilities.WrapXmlValue("sageAttendeeEmail", lAttendee.EmailAddress) +
        "</sageAttendee>";
    }

    /// <summary>
    /// Produces one sageAppointment or sageRecurringAppointment element. The recurrence block is
    /// added only for recurring appointments that are neither declined nor deleted. A declined or
    /// deleted recurring appointment still reports sageIsRecurrent true, but carries no pattern and
    /// no exceptions.
    /// </summary>
    private StringBuilder CompileAppointmentXML(SageIntegratedAppointment aAppointment)
    {
      ValroTo.Logger.Log("MJ842", "Compiling XML for appointment: '"+aAppointment.Subject+"' @"+aAppointment.DateTimeFrom.ToString());

      StringBuilder lResult = new StringBuilder();

      string lElementName = null;
      if (aAppointment is SageIntegratedRecurringAppointment)
      {
        lElementName = "sageRecurringAppointment";
      }
      else
      {
        lElementName = "sageAppointment";
      }
      lResult.Append("<" + lElementName + ">");

      CompileItemXML(aAppointment, lResult);
      CompileAppointmentSharedXML(aAppointment, lResult);

      ValroTo.Logger.Log("MJ843", "Appointment details added");

      lResult.Append(SageUtilities.WrapXmlValue("sageIsRecurrent", (aAppointment is SageIntegratedRecurringAppointment)));

      if ((aAppointment is SageIntegratedRecurringAppointment) && (!aAppointment.Declined) && (!aAppointment.Deleted))
      {
        SageIntegratedRecurringAppointment lRecurrAppointment = ((SageIntegratedRecurringAppointment)aAppointment);

        // The Outlook pattern is converted by VelneNix before its enum fields are cast to int for
        // the XML.
        SageRecurencePattern lPattern = VelneNix.ConvertRecurrencePatternToCRM(lRecurrAppointment.Pattern);

        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceType", (int)lPattern.RecurrenceType));
        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceInterval", lPattern.Interval));
        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceDayOfWeek", (int)lPattern.DaysOfWeek));
        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceDayOfMonth", lPattern.DayOfMonth));
        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceInstance", lPattern.Instance));
        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceStartDateTime", lPattern.DateTimeFrom));
        lResult.Append(SageUtilities.WrapXmlValue("sageRecurrenceEndDateTime", lPattern.DateTimeTo));

        lResult.Append("<sageExceptions>");

        // Each exception always gets the identity fields. Only non-deleted exceptions also get the
        // full shared appointment data.
        foreach (SageIntegratedRecurringAppointmentException lException in lRecurrAppointment.Exceptions)
        {
          lResult.Append("<sageException>");

          CompileItemXML(lException, lResult);

          if (lException.Deleted)
          {
            // For a deleted exception, the master's start time of day is added to
            // OriginalDateTime. For example, an OriginalDateTime at midnight and a master start of
            // 09:30 are sent as that day at 09:30.
            lResult.Append(SageUtilities.WrapXmlValue("sageOriginalDateTime", lException.OriginalDateTime + lRecurrAppointment.DateTimeFrom.TimeOfDay));
          }
          else
          {
            // A non-deleted exception sends OriginalDateTime unchanged, followed by its own
            // subject, times, attendees and other shared fields.
            lResult.Append(SageUtilities.WrapXmlValue("sageOriginalDateTime", lException.OriginalDateTime));
            CompileAppointmentSharedXML(lException, lResult);
          }
          lResult.Append("</sageException>");
        }
        
        lResult.Append("</sageExceptions>");

        ValroTo.Logger.Log("MJ844", "Recurrence details added");
      }

      lResult.Append("</" + lElementName + ">");

      ValroTo.Logger.Log("MJ845", "XML for appointment compiled");

      return lResult;
    }

    /// <summary>
    /// Decides whether an item may be sent. Every failing rule is logged through LogF before false
    /// is returned, so an item with an empty subject and body and an open-ended recurrence produces
    /// two log entries.
    /// </summary>
    private static bool CheckItem(SageIntegratedItem aItem)
    {
      bool lCheckOK = true;

      if (aItem is SageIntegratedAppointment)
      {
        #region appointment validations
        if (aItem is SageIntegratedRecurringAppointment)
        {
          // Each exception is checked recursively through the appointment branch. The first
          // exception that fails rejects the whole recurring appointment at once, before the
          // master's own checks run.
          foreach (SageIntegratedRecurringAppointmentException lException in ((SageIntegratedRecurringAppointment)aItem).Exceptions)
          {
            if (!CheckItem(lException))
            {
              ValroTo.Logger.LogF("MJ1070", "One of the exceptions of recurring appointment did not pass the CRM compatibility test");
              return false;
            }
          }
        }

        SageIntegratedAppointment lAppointment = ((SageIntegratedAppointment)aItem);

        // Deleted and declined appointments skip the content checks, since only their identity and
        // status are sent.
        if (!(lAppointment.Deleted || lAppointment.Declined))
        {
          // Rejection needs both subject and body to be blank after trimming; a non-blank value in
          // either one is enough to pass.
          if ((lAppointment.Subject.Trim() == "") && (lAppointment.Body.Trim() == ""))
          {
            ValroTo.Logger.LogF("MJ990", "Cannot send appointments with empty subject and body");
            lCheckOK = false;
          }

          if (lAppointment is SageIntegratedRecurringAppointment)
          {
            SageIntegratedRecurringAppointment lRecairryngAppointment = ((SageIntegratedRecurringAppointment)aItem);

            // The test reads DateTimeTo on the appointment itself, not on its Pattern; an unset
            // date is logged as an infinite recurrence.
            if (!SageOutlookUtilities.IsDateSet(lRecairryngAppointment.DateTimeTo))
            {
              ValroTo.Logger.LogF("MJ991", "Cannot send appointments with infinite recurrence pattern");
              lCheckOK = false;
            }
          }
        }
        #endregion
      }
      else if (aItem is SageIntegratedTask)
      {
        #region tasks validations
        SageIntegratedTask lTask = (SageIntegratedTask)aItem;
        // Deleted tasks skip the content check, matching the appointment rule.
        if (!lTask.Deleted)
        {
          if ((lTask.Subject.Trim() == "") && (lTask.Body.Trim() == ""))
          {
            ValroTo.Logger.LogF("MJ1053", "Cannot send tasks with empty subject and body");
            lCheckOK = false;
          }
        }
        #endregion
      }
      else
      {
        ValroTo.Logger.LogF("MJ992", "Unknown item type, not sending");
        lCheckOK = false;
      }

      return lCheckOK;
    }

    /// <summary>
    /// Builds the full upload document. Each Outlook item is validated and compiled inside its own
    /// try block, so one bad item is logged as skipped and the rest are still sent. The output
    /// sections are always in the same order: contacts, tasks, appointments, then Outlook-id maps.
    /// </summary>
    private StringBuilder CompileToServerXML()
    {
      ValroTo.Logger.Log("MJ846", "Compiling XML to be sent to server");

      StringBuilder lModificationsXML = new StringBuilder();
      StringBuilder lContactsXML = new StringBuilder();
      StringBuilder lTasksXML = new StringBuilder();
      StringBuilder lOtlMapsXML = new StringBuilder();

      foreach (SageIntegratedItem lTmpItem in fIntegrator.NewModifiedDeletedOutlookItems)
      {
        SageIntegratedItem lItem = lTmpItem;
        try
        {
          string lMeetingID = "";
          if (lItem is SageIntegratedAppointment)
          {
            lMeetingID = ((SageIntegratedAppointment)lItem).OutlookMeetingID;
            // A null meeting id is treated as empty so that the identity test below works on both.
            if (lMeetingID == null)
            {
              lMeetingID = "";
            }
          }

          // An item needs a positive Outlook unique id or a non-empty meeting id. The server
          // response is later matched on the unique id, and the meeting id is the only other
          // identifier written.
          if ((lItem.OutlookUniqueID <= 0) && (lMeetingID == ""))
          {
            throw new SageAdvException("Item has no Outlook Unique ID or Meeting ID assigned", "MJ989", SageExceptionImportanceLevel.ilMinorError, false);
          }

          if (!CheckItem(lItem))
          {
            throw new SageAdvException("Item not suitable to be sent", "MJ993", SageExceptionImportanceLevel.ilMinorError, false);
          }

          if (lItem is SageIntegratedAppointment)
          {
            lModificationsXML.Append(CompileAppointmentXML((SageIntegratedAppointment)lItem));
          }
          else if (lItem is SageIntegratedTask)
          {
            lTasksXML.Append(CompileTaskXML((SageIntegratedTask)lItem));
          }
          else
          {
            throw new SageAdvException("Unknown type of item:" + lItem.GetType().ToString(),
              "MJ847", SageExceptionImportanceLevel.ilMinorError, false);
          }
        }
        catch (Exception e1)
        {
          fIntegrator.LogSkippedItem(lItem, "Exception raised: " + e1.Message, "Compiling XML with item to be sent to CRM server", "MJ1024");
          ValroTo.Logger.HandleException("MJ826", e1, SageExceptionImportanceLevel.ilMinorError);
        }
      }

      // Items that came from the server are revisited only if marked Modified. For those, the
      // server is told which Outlook unique id now belongs to its record.
      foreach (SageIntegratedItem lTmpItem in fIntegrator.NewModifiedDeletedSageItems)
      {
        SageIntegratedItem lItem = lTmpItem;
        try
        {
          if (lItem.Modified)
          {
            lOtlMapsXML.Append(CompileUpdateOtlIdXML(lItem));
          }
        }
        catch (Exception e1)
        {
          fIntegrator.LogSkippedItem(lItem, "Exception raised: " + e1.Message, "Compiling XML with newly assigned Outlook ID to be sent to CRM server", "MJ1025");
          ValroTo.Logger.HandleException("MJ1009", e1, SageExceptionImportanceLevel.ilMinorError);
        }
      }

      // The capacity is only an initial size; StringBuilder grows as needed, so the extra 100
      // characters are just headroom for the wrapper tags.
      StringBuilder lResult = new StringBuilder(lModificationsXML.Length + lContactsXML.Length 
        + lTasksXML.Length + 100);

      lResult.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");

      lResult.Append("<sageOTLXMLDetails>");

      lResult.Append("<sageContacts>");
      lResult.Append(lContactsXML);
      lResult.Append("</sageContacts>");

      lResult.Append("<sageTasks>");
      lResult.Append(lTasksXML);
      lResult.Append("</sageTasks>");

      lResult.Append("<sageAppointments>");
      lResult.Append(lModificationsXML);
      lResult.Append("</sageAppointments>");

      lResult.Append("<sageOtlIds>");
      lResult.Append(lOtlMapsXML);
      lResult.Append("</sageOtlIds>");

      lResult.Append("</sageOTLXMLDetails>");

      return lResult;
    }

    /// <summary>
    /// Produces one sageTask element. Unlike appointments, no attendee data is read from the task.
    /// </summary>
    private StringBuilder CompileTaskXML(SageIntegratedTask aTask)
    {
      ValroTo.Logger.Log("MJ967", "Compiling XML for task: '" + aTask.Subject + "' @" + aTask.DateFrom.ToString());

      StringBuilder lResult = new StringBuilder();

      string lElementName = "sageTask";
      lResult.Append("<" + lElementName + ">");

      CompileItemXML(aTask, lResult);
      lResult.Append(SageUtilities.WrapXmlValue("sageStartDate", aTask.DateFrom));
      lResult.Append(SageUtilities.WrapXmlValue("sageEndDate", aTask.DateTo));
      lResult.Append(SageUtilities.WrapXmlValue("sageSubject", aTask.Subject));
      lResult.Append(SageUtilities.WrapXmlValue("sageBody", aTask.Body));
      lResult.Append(SageUtilities.WrapXmlValue("sagePriority", VelneNix.ConvertImportanceLevelToCRM(aTask.ImportanceLevel)));
      lResult.Append(SageUtilities.WrapXmlValue("sageStatus", VelneNix.ConvertStatusToCRM(aTask.Status)));
      lResult.Append(SageUtilities.WrapXmlValue("sageReminderOn", aTask.ReminderOn));
      lResult.Append(SageUtilities.WrapXmlValue("sageReminderTime", aTask.Reminder));
      lResult.Append(SageUtilities.WrapXmlValue("sageIsPrivate", (aTask.Sensitivity >= OlSensitivity.olPrivate)));

      lResult.Append("<sageAttendees>");
      // The attendee list always holds exactly one entry, whose email is the literal CURRENT; the
      // organised status given here is not written, because CompileAttendeeXML emits only the
      // email.
      lResult.Append(CompileAttendeeXML(new SageAttendee("CURRENT", OlResponseStatus.olResponseOrganized)));
      lResult.Append("</sageAttendees>");

      ValroTo.Logger.Log("MJ968", "Task details added");

      lResult.Append("</" + lElementName + ">");

      ValroTo.Logger.Log("MJ969", "XML for task compiled");

      return lResult;
    }

    /// <summary>
    /// Returns text of the form "Server:a; Installation:b; UserName:c; " built from three
    /// DelphiPlugin properties, each followed by a semicolon and a space.
    /// </summary>
    public override string TargetSystemConnectionString()
    {
      return "Server:" +
        CrmOutlookPlugin.DelphiPlugin.GetProperty("ServerName") + "; " +
        "Installation:" +
        CrmOutlookPlugin.DelphiPlugin.GetProperty("InstallationName") + "; " +
        "UserName:" +
        CrmOutlookPlugin.DelphiPlugin.GetProperty("UserName") + "; ";
    }

    /// <summary>
    /// Wraps a header and details in a sageOTLXMLMessage document. The header is appended as raw
    /// XML, while the details go through WrapXmlValue under a sageOTLXMLDetails element.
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
    /// Builds the sageOTLXMLHeader element. Flag order is three download flags (contacts, tasks,
    /// appointments) followed by three upload flags in the same order.
    /// </summary>
    public string GetXMLMessageHeader(bool ADownloadContacts, bool ADownloadTasks, bool ADownloadAppointments,
      bool AUploadContacts, bool AUploadTasks, bool AUploadAppointments, 
      string AStatus, string AStackTrace, string AErrorMessage)
    {
      StringBuilder lResult = new StringBuilder();

      // Each stored last-sync time is moved back ten minutes before sending. For example, a last
      // task sync at 12:00 is reported as 11:50, so the next request overlaps the previous window.
      TimeSpan lMinTimeDelta = new TimeSpan(0, -10, 0);

      lResult.Append("<sageOTLXMLHeader>");

      // The Outlook version enum is sent as its integer value.
      lResult.Append(SageUtilities.WrapXmlValue("sageOTLVersion", Convert.ToString((int)fIntegrator.OutlookVersion)));

      lResult.Append(SageUtilities.WrapXmlValue("sageLastAppointmentSyncDate",
        SageUtilities.DateToXML(
          SageUtilities.AddSafeDateTimeDelta(SageSynchronizationSettings.LastAppointmentSyncTime, lMinTimeDelta))));
      lResult.Append(SageUtilities.WrapXmlValue("sageLastTaskSyncDate",
        SageUtilities.DateToXML(
          SageUtilities.AddSafeDateTimeDelta(SageSynchronizationSettings.LastTaskSyncTime, lMinTimeDelta))));
      lResult.Append(SageUtilities.WrapXmlValue("sageLastContactSyncDate",
        SageUtilities.DateToXML(
          SageUtilities.AddSafeDateTimeDelta(SageSynchronizationSettings.LastContactSyncTime, lMinTimeDelta))));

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
    /// Parses server elements into integrator items and appends them to
    /// NewModifiedDeletedSageItems. Only sageAppointment and sageTask nodes are built. Any other
    /// name throws Incorrect item type, and each failure is logged per node without stopping the
    /// loop.
    /// </summary>
    protected void LoadItems(XmlNodeList aXmlNodeList, bool aClearList)
    {
      // Only the caller's first call should clear, so that items loaded by later calls in the same
      // response are kept.
      if (aClearList)
        fIntegrator.NewModifiedDeletedSageItems.Clear();

      SageIntegratedItem lParsedItem = null;
      int lIndex = aXmlNodeList.Count;
      int i = 0;
      foreach (XmlNode lSageNode in aXmlNodeList)
      {
        try
        {
          // Progress is reported before parsing each node, as the zero-based index against the
          // total node count.
          fIntegrator.FireOnProgress("ParsingResp1", i++, lIndex);
          
          // Reset each time so a failure before parsing completes logs a null item instead of the
          // previous node's item.
          lParsedItem = null;
          if (lSageNode.Name == "sageAppointment")
            lParsedItem = SageIntegratedAppointmentFactory.CreateSageIntegratedAppointment(lSageNode);
          else if (lSageNode.Name == "sageTask")
            lParsedItem = SageIntegratedTaskFactory.CreateSageIntegratedTask(lSageNode);
            
          if (lParsedItem == null)
            throw new SageAdvException("Incorrect item type",
              "MML92", SageExceptionImportanceLevel.ilMinorError, false);

          // The factory can return a FensaTecIntegratedRecurringAppointment, and such items are
          // rejected here rather than added to the list.
          if (lParsedItem is FensaTecIntegratedRecurringAppointment)
            throw new SageAdvException("Incorrect recurring appointment pattern type",
              "MML93", SageExceptionImportanceLevel.ilMinorError, false);

          if (lParsedItem is SageIntegratedAppointment)
          {
            // An appointment whose recipients do not include the current user's email address is
            // rejected with MJ1089.
            if (((SageIntegratedAppointment)lParsedItem).Recipients.IndexOf(
              ValroTo.Instance().CurrentUserEmailAddress) < 0)
              throw new SageAdvException("So far CRM Outlook Plugin can't synchronize recurring appointments for user that are added to exception only",
                "MJ1089", SageExceptionImportanceLevel.ilMinorError, false);
          }
            
          fIntegrator.NewModifiedDeletedSageItems.Add(lParsedItem);
        }
        catch (Exception e1)
        {
          fIntegrator.LogSkippedItem(lParsedItem, "Exception raised: " + e1.Message, "Parsing XML message recived from CRM server", "MML94");          
          ValroTo.Logger.HandleException("MML95", e1, SageExceptionImportanceLevel.ilMinorError);
        }
      }
    }

    /// <summary>
    /// Rejects a null, blank, or non-XML reply with a major error before any parsing. The prefix
    /// test ignores case but not leading whitespace, which is why callers trim the response first.
    /// </summary>
    private void CheckResponse(string aResponse)
    {
      if (aResponse == null)
      {
        throw new SageAdvException("Null response from the server",
          "MJ1059", SageExceptionImportanceLevel.ilMajorError, false);
      }
      if (aResponse.Trim() == "")
      {
        throw new SageAdvException("Empty response from the server",
          "MJ1060", SageExceptionImportanceLevel.ilMajorError, false);
      }
      if (!aResponse.ToLower().StartsWith("<?xml"))
      {
        throw new SageAdvException("Invalid response from the server",
          "MJ1061", SageExceptionImportanceLevel.ilMajorError, false);
      }
    }


    /// <summary>
    /// Processes the XML messages that modifications complete
    /// </summary>
    /// <param name="aXMLMessage"></param>
    protected void ProcessXMLModificationsMessage(string aXMLMessage)
    {
      // Starts the ParsingResp1 progress at zero before the response is validated.
      fIntegrator.FireOnProgress("ParsingResp1", 0, false);
      CheckResponse(aXMLMessage);

      XmlDocument lXmlDoc = new XmlDocument();
      // With a null resolver, external DTDs and entities referenced by the server reply are not
      // fetched while loading.
      lXmlDoc.XmlResolver = null;
      lXmlDoc.LoadXml(aXMLMessage);

      XmlNodeList lSageItems = null;

      // The contact pass comes first because it is the only call with aClearList set to true.
      // Tasks and appointments are then appended to the same list.
      lSageItems = lXmlDoc.GetElementsByTagName("sageContact");
      LoadItems(lSageItems, true);

      lSageItems = lXmlDoc.GetElementsByTagName("sageTask");
      LoadItems(lSageItems, false);

      // GetElementsByTagName searches at every depth, so sageAppointment elements nested anywhere
      // in the reply are loaded; elements with other names, such as sageRecurringAppointment, are
      // not matched.
      lSageItems = lXmlDoc.GetElementsByTagName("sageAppointment");
      LoadItems(lSageItems, false);
    }

    /// <summary>
    /// Applies the push reply. Only the first SuccessfulElements and the first FailedElements
    /// element are read. Exceptions from either step are not caught here, so a malformed entry
    /// stops all further processing of the reply.
    /// </summary>
    private void PushUpdates_ProcessResponse(string aResponse)
    {
      fIntegrator.FireOnProgress("ParsingResp2", 0, false);
      
      CheckResponse(aResponse);

      XmlDocument lXmlDoc = new XmlDocument();
      lXmlDoc.XmlResolver = null;
      lXmlDoc.LoadXml(aResponse);

      XmlNodeList lSageItems = lXmlDoc.GetElementsByTagName("SuccessfulElements");
      if (lSageItems.Count > 0)
      {
        // Successful elements are applied before failures are logged, and progress is reported at
        // 50 between the two steps.
        PushUpdates_ProcessSuccesfulElements(lSageItems.Item(0));
      }

      fIntegrator.FireOnProgress("ParsingResp2", 50, false);

      lSageItems = lXmlDoc.GetElementsByTagName("FailedElements");
      if (lSageItems.Count > 0)
      {
        PushUpdates_ProcessFailedElements(lSageItems.Item(0));
      }

      fIntegrator.FireOnProgress("ParsingResp2", 100, false);
    }


    /// <summary>
    /// Updates the id mapper from the server's map and unmap entries. Each entry must have exactly
    /// two children, named sageServerID and sageOtlUniqueID. Anything else throws a major error,
    /// and a non-numeric value makes int.Parse or uint.Parse throw.
    /// </summary>
    private void PushUpdates_ProcessSuccesfulElements( XmlNode aElements)
    {
      foreach (XmlNode lMap in aElements.ChildNodes)
      {
        if ((lMap.Name != "map") && (lMap.Name != "unmap"))
        {
          throw new SageAdvException("Unrecognized node: '" + lMap.InnerText + "'",
            "MJ911", SageExceptionImportanceLevel.ilMajorError, false);
        }

        bool lIsMap = (lMap.Name == "map");

        if (lMap.ChildNodes.Count != 2)
        {
          throw new SageAdvException("Wrong number of child nodes",
            "MJ885", SageExceptionImportanceLevel.ilMajorError, false);
        }

        // The defaults of -1 and 0 mark ids that were missing from the entry.
        int lSageServerID = -1;
        uint lSageOtlUniqueID = 0;
        foreach (XmlNode lNode in lMap.ChildNodes)
        {
          if (lNode.Name == "sageServerID")
          {
            lSageServerID = int.Parse(lNode.InnerText);
          }
          else if (lNode.Name == "sageOtlUniqueID")
          {
            lSageOtlUniqueID = uint.Parse(lNode.InnerText);
          }
          else
          {
            throw new SageAdvException("Unrecognized child node:'" + lNode.Name + "'",
              "MJ908", SageExceptionImportanceLevel.ilMajorError, false);
          }
        }

        // An entry is skipped only when the server id is not positive and the Outlook id is zero;
        // otherwise the mapper is looked up by Outlook id, even if that id is 0.
        if ((lSageServerID > 0) || (lSageOtlUniqueID != 0))
        {

          OutlookSageMappedItem lMappedItem = OutlookIntegratorIDMapper.Instance().FindUsingOutlookUniqueID(lSageOtlUniqueID);

          // Map with no existing mapping: the sent item is looked up by Outlook id, and a new
          // mapping is filled and added. For example, server id 42 and Outlook id 7, with item 7
          // in the outgoing list, becomes a new mapping of 7 to 42.
          if (lIsMap && (lMappedItem == null))
          {
            SageIntegratedItem lItemToSave = fIntegrator.NewModifiedDeletedOutlookItems.FindUsingOutlookUniqueId(lSageOtlUniqueID);
            if (lItemToSave != null)
            {
              lMappedItem = new OutlookSageMappedItem();
              SetMappingProperties(lSageServerID, lSageOtlUniqueID, lMappedItem, lItemToSave);
              OutlookIntegratorIDMapper.Instance().AddMapping(lMappedItem);
            }
            else
            {
              ValroTo.Logger.LogF("MJ912", "Unable to find sent item for outlook unique id:" + lSageOtlUniqueID);
            }
          }
          else if (lIsMap && (lMappedItem != null))
          {
            // Map with an existing mapping: it is refreshed from the sent item, and the mapper is
            // saved explicitly because no mapping is added.
            SageIntegratedItem lItemToSave = fIntegrator.NewModifiedDeletedOutlookItems.FindUsingOutlookUniqueId(lSageOtlUniqueID);
            if (lItemToSave != null)
            {
              SetMappingProperties(lSageServerID, lSageOtlUniqueID, lMappedItem, lItemToSave);
              OutlookIntegratorIDMapper.Instance().Save();
            }
            else
            {
              ValroTo.Logger.LogF("MJ914", "Unable to find sent item for outlook unique id:" + lSageOtlUniqueID);
            }
          }
          else if ((!lIsMap) && (lMappedItem != null))
          {
            // Unmap removes the mapping by the id stored in the mapping, which equals the
            // looked-up Outlook id.
            OutlookIntegratorIDMapper.Instance().RemoveMappingUsingOutlookUniqueID(lMappedItem.OutlookUniqueID);
          }
          else
          {
            //lIsMap is false and we don't have this item, we are fine
          }
        }
      }
    }

    /// <summary>
    /// Copies the ids, Outlook entry id, CRC32 and item type onto the mapping. The fields are set
    /// before the type test, so an unrecognised type leaves a partly filled mapping when the
    /// exception is thrown.
    /// </summary>
    private void SetMappingProperties(int aServerID, uint aOtlUniqueID, OutlookSageMappedItem aMapping, SageIntegratedItem aSentItem)
    {
      aMapping.OutlookEntryID = aSentItem.OutlookEntryID;
      aMapping.OutlookUniqueID = aOtlUniqueID;
      // The CRC32 of the item as sent is stored alongside the ids.
      aMapping.SageServerCRC32 = aSentItem.CRC32();
      aMapping.SageServerID = aServerID;
      if (aSentItem is SageIntegratedAppointment)
      {
        if (aSentItem is SageIntegratedRecurringAppointment)
        {
          aMapping.ItemType = OutlookMappedItemType.itRecurringAppointment;
        }
        else
        {
          aMapping.ItemType = OutlookMappedItemType.itRegularAppointment;
        }
        // Both regular and recurring appointments also store the meeting id; tasks do not set it.
        aMapping.OutlookMeetingID = ((SageIntegratedAppointment)aSentItem).OutlookMeetingID;
      }
      else if (aSentItem is SageIntegratedTask)
      {
        aMapping.ItemType = OutlookMappedItemType.itTask;
      }
      else
      {
        throw new SageAdvException("Unrecognized type: '" + aSentItem.GetType().ToString() + "'",
          "MJ913", SageExceptionImportanceLevel.ilMajorError, false);
      }
    }

    /// <summary>
    /// Logs each server-side write failure against the item it concerns. Only Appointment nodes
    /// with exactly three children (the two ids and ErrorMessage) are accepted; anything else
    /// throws a major error.
    /// </summary>
    private void PushUpdates_ProcessFailedElements(XmlNode aElements)
    {
      foreach (XmlNode lMap in aElements.ChildNodes)
      {
        if (lMap.Name != "Appointment")
        {
          throw new SageAdvException("Unrecognized node: '" + lMap.InnerText + "'",
            "MJ915", SageExceptionImportanceLevel.ilMajorError, false);
        }

        if (lMap.ChildNodes.Count != 3)
        {
          throw new SageAdvException("Wrong number of child nodes",
            "MJ916", SageExceptionImportanceLevel.ilMajorError, false);
        }

        int lSageServerID = -1;
        uint lSageOtlUniqueID = 0;
        string lSageErrorMessage = "";
        foreach (XmlNode lNode in lMap.ChildNodes)
        {
          if (lNode.Name == "sageServerID")
          {
            lSageServerID = int.Parse(lNode.InnerText);
          }
          else if (lNode.Name == "sageOtlUniqueID")
          {
            lSageOtlUniqueID = uint.Parse(lNode.InnerText);
          }
          else if (lNode.Name == "ErrorMessage")
          {
            lSageErrorMessage = lNode.InnerText;
          }
          else
          {
            throw new SageAdvException("Unrecognized child node:'" + lNode.Name + "'",
              "MJ918", SageExceptionImportanceLevel.ilMajorError, false);
          }
        }

        // Both outgoing lists are searched by Outlook id. A match in the Outlook list means an
        // item write failed, and a match only in the server list means an id update failed.
        SageIntegratedItem lItemToSend = fIntegrator.NewModifiedDeletedOutlookItems.FindUsingOutlookUniqueId(lSageOtlUniqueID);
        SageIntegratedItem lSentMapItem = fIntegrator.NewModifiedDeletedSageItems.FindUsingOutlookUniqueId(lSageOtlUniqueID);
        
        if (lItemToSend != null)
        {
          fIntegrator.LogSkippedItem(lItemToSend, "Exception raised on the CRM server: " + lSageErrorMessage,
            "Writing item on the CRM server", "MJ1028");
          ValroTo.Logger.LogF("MJ917", string.Format("Error writing on the server (server id: {0}, otl unique id: {1}) - error message:'{2}'",
            lSageServerID, lSageOtlUniqueID, lSageErrorMessage));
        }
        else if (lSentMapItem != null)
        {
          fIntegrator.LogSkippedItem(lSentMapItem, "Exception raised on the CRM server: " + lSageErrorMessage,
            "Updating Outlook ID on the CRM server", "MJ1029");
          ValroTo.Logger.LogF("MJ1027", string.Format("Error writing on the server (server id: {0}, otl unique id: {1}) - error message:'{2}'",
            lSageServerID, lSageOtlUniqueID, lSageErrorMessage));
        }
        else
        {
          // When neither list holds the id, the failure is still logged, but no skipped item is
          // recorded.
          ValroTo.Logger.LogF("MJ919", string.Format("Error writing on the server (server id: {0}, otl unique id: {1}) - error message:'{2}'",
            lSageServerID, lSageOtlUniqueID, lSageErrorMessage));
        }
      }
    }

    /// <summary>
    /// Requests new and changed items from the server. It sends a header with all download flags
    /// false and all upload flags true, and empty details, then loads the reply into
    /// NewModifiedDeletedSageItems.
    /// </summary>
    public override void GetModifications()
    {
      fIntegrator.FireOnProgress("CommWithCrm1", 0, false);
      string lGetParams = "outlookpluginversion=" + CrmGlobalSettings.OutlookPluginVersion + "&Act=1904&CP=" +
        CrmGlobalSettings.ClientCodePage + "&syncobjects=" + fIntegrator.SyncObjectTypes;
      StringBuilder lPushParams = new StringBuilder();
      lPushParams.Append(GetXMLMessage(GetXMLMessageHeader(false, false, false, true, true, true, "", "", ""), ""));

      // At debug level 2 or above, the full request and reply are written to the log.
      if (CrmGlobalSettings.DebugLevel >= 2)
      {
        ValroTo.Logger.LogF("MJ1022", "Query for server to get new and modified stuff:\r\n" + lPushParams.ToString() + "\r\n");
      }

      string lCRMResponse = CrmOutlookPlugin.Instance().BrowseCrm(CrmServletType.stContactDump, lGetParams, lPushParams.ToString(), fCRMSessionID);

      if (CrmGlobalSettings.DebugLevel >= 2)
      {
        ValroTo.Logger.LogF("MJ1023", "New and modified stuff from CRM:\r\n" + lCRMResponse + "\r\n");
      }

      // The reply is trimmed so that leading whitespace does not fail the "<?xml" prefix check.
      ProcessXMLModificationsMessage(lCRMResponse.Trim());
    }

    /// <summary>
    /// Uploads the compiled changes on the same session and applies the reply to the id mapper.
    /// CompileToServerXML reads both integrator lists, so they must still hold the sent items when
    /// the response is processed.
    /// </summary>
    public override void PushUpdates()
    {
      fIntegrator.FireOnProgress("CommWithCrm2", 0, false);

      StringBuilder lPushParams = CompileToServerXML();

      if (CrmGlobalSettings.DebugLevel >= 2)
      {
        ValroTo.Logger.LogF("MJ1020", "Updates from Outlook to Server:\r\n" + lPushParams.ToString() + "\r\n");
      }

      // Same query string as GetModifications except for the Act value, which selects the push
      // request on the same stContactDump servlet.
      string lGetParams = "outlookpluginversion=" + CrmGlobalSettings.OutlookPluginVersion + "&Act=1903&CP=" +
        CrmGlobalSettings.ClientCodePage + "&syncobjects=" + fIntegrator.SyncObjectTypes;
      string lCRMResponse = CrmOutlookPlugin.Instance().BrowseCrm(CrmServletType.stContactDump, lGetParams, lPushParams.ToString(), fCRMSessionID).Trim();

      if (CrmGlobalSettings.DebugLevel >= 2)
      {
        ValroTo.Logger.LogF("MJ1021", "Response from CRM server:\r\n" + lCRMResponse + "\r\n");
      }

      PushUpdates_ProcessResponse(lCRMResponse);
    }
  }
}
