// Stand-in for the CRM web server that the Outlook add-in talks to (its valberen.dll handlers:
// logon, logout, do, Outlook, contactdump). It listens on 127.0.0.1 and answers from its own store,
// kept in memory: sessions, filed e-mails and attachments, and the CRM's contacts, tasks and
// appointments with their Outlook ids. Only the requests the add-in makes.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Threading;
using System.Web;
using System.Xml.Linq;

namespace CrmEndpoint
{
    /// <summary>One CRM record (contact, task or appointment): its fields as the sync XML names them.</summary>
    public class CrmRecord
    {
        public string Kind;             // "Contact", "Task", "Appointment"
        public int ID;
        public bool Deleted;
        public DateTime Updated;
        public string UpdatedBy = "";
        public readonly Dictionary<string, string> Fields = new Dictionary<string, string>();
        /// <summary>Nested lists kept as XML (sageAttendees, sageExceptions).</summary>
        public readonly Dictionary<string, XElement> Lists = new Dictionary<string, XElement>();
        public string this[string aName]
        {
            get { string lValue; return Fields.TryGetValue(aName, out lValue) ? lValue : ""; }
            set { Fields[aName] = value; }
        }
    }

    public class FiledEmail
    {
        public Dictionary<string, string> Fields = new Dictionary<string, string>();
        /// <summary>The original name of each attached file (the repeated attachment elements, "random=original").</summary>
        public readonly List<string> Attachments = new List<string>();
        public string this[string aName] { get { string lValue; return Fields.TryGetValue(aName, out lValue) ? lValue : ""; } }
    }

    public class CrmServer : IDisposable
    {
        private const string cDateFormat = "yyyy-MM-ddTHH:mm:ss";
        private readonly HttpListener fListener = new HttpListener();
        private readonly Thread fThread;
        private readonly object fLock = new object();
        private int fLastID;
        private Dictionary<string, string> fPendingContact = new Dictionary<string, string>();

        /// <summary>Users that may log on (user name to password); a user with an empty password logs on anonymously.</summary>
        public readonly Dictionary<string, string> Users = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>When true, a request without credentials gets 401 (the server wants a Windows/Basic log on).</summary>
        public bool RequireAuthentication;
        public readonly Dictionary<string, string> Sessions = new Dictionary<string, string>();
        public readonly List<CrmRecord> Records = new List<CrmRecord>();
        public readonly List<FiledEmail> Emails = new List<FiledEmail>();
        public readonly Dictionary<string, byte[]> Attachments = new Dictionary<string, byte[]>();
        /// <summary>The longest text each contact field may hold (Act=1901).</summary>
        public readonly Dictionary<string, int> FieldLengths = new Dictionary<string, int>();
        public readonly List<string> Log = new List<string>();

        public CrmServer(int aPort, string aInstallName)
        {
            Prefix = "http://127.0.0.1:" + aPort + "/" + aInstallName + "/valberen.dll/";
            foreach (string lField in "pers_firstname,pers_middlename,pers_lastname,pers_suffix,pers_department,pers_salutation,pers_title,comp_name,addr_city,addr_state,addr_country".Split(','))
                FieldLengths[lField] = 30;
            foreach (string lField in "addr_address1,addr_address2,addr_address3,addr_address4,pers_website,emai_emailaddress".Split(','))
                FieldLengths[lField] = 255;
            foreach (string lField in "phon_countrycodefax,phon_countrycodebusiness,phon_countrycodehome,phon_countrycodemobile".Split(','))
                FieldLengths[lField] = 5;
            foreach (string lField in "phon_areacodefax,phon_areacodebusiness,phon_areacodehome,phon_areacodemobile,addr_postcode".Split(','))
                FieldLengths[lField] = 10;
            foreach (string lField in "phon_numberfax,phon_numberbusiness,phon_numberhome,phon_numbermobile".Split(','))
                FieldLengths[lField] = 20;
            fListener.Prefixes.Add(Prefix);
            fListener.Start();
            fThread = new Thread(Serve) { IsBackground = true };
            fThread.Start();
        }

        public string Prefix { get; }

        public void Dispose()
        {
            try { fListener.Stop(); fListener.Close(); } catch (ObjectDisposedException) { }
        }

        private void Serve()
        {
            while (fListener.IsListening)
            {
                HttpListenerContext lContext;
                try { lContext = fListener.GetContext(); }
                catch (Exception) { return; }
                try { Handle(lContext); }
                catch (Exception lException)
                {
                    lock (fLock) Log.Add("error: " + lException);
                    try { Reply(lContext, 500, lException.Message); } catch (Exception) { }
                }
            }
        }

        private static void Reply(HttpListenerContext aContext, int aStatus, string aText)
        {
            byte[] lBytes = Encoding.UTF8.GetBytes(aText);
            aContext.Response.StatusCode = aStatus;
            aContext.Response.ContentType = "text/html; charset=utf-8";
            aContext.Response.ContentLength64 = lBytes.Length;
            aContext.Response.OutputStream.Write(lBytes, 0, lBytes.Length);
            aContext.Response.OutputStream.Close();
        }

        private void Handle(HttpListenerContext aContext)
        {
            HttpListenerRequest lRequest = aContext.Request;
            string lHandler = lRequest.Url.AbsolutePath.Substring(lRequest.Url.AbsolutePath.LastIndexOf('/') + 1).ToLowerInvariant();
            var lQuery = HttpUtility.ParseQueryString(lRequest.Url.Query);
            byte[] lBody;
            using (MemoryStream lStream = new MemoryStream()) { lRequest.InputStream.CopyTo(lStream); lBody = lStream.ToArray(); }
            lock (fLock) Log.Add(lRequest.HttpMethod + " " + lHandler + " Act=" + lQuery["Act"]);

            if (RequireAuthentication && lRequest.Headers["Authorization"] == null)
            {
                aContext.Response.AddHeader("WWW-Authenticate", "Basic realm=\"CRM\"");
                Reply(aContext, 401, "Unauthorized");
                return;
            }
            if (lHandler == "logon")
            {
                string lPassword;
                string lUser = lQuery["user"] ?? "";
                if (!Users.TryGetValue(lUser, out lPassword) || lPassword != (lQuery["pwd"] ?? ""))
                {
                    Reply(aContext, 200, "");
                    return;
                }
                string lSID = Guid.NewGuid().ToString("N");
                lock (fLock) Sessions[lSID] = lUser;
                Reply(aContext, 200, lSID);
                return;
            }
            string lSession = lQuery["SID"];
            string lSessionUser;
            lock (fLock)
                if (lSession == null || !Sessions.TryGetValue(lSession, out lSessionUser))
                {
                    Reply(aContext, 200, "<html><body>Your session has expired. Please log on again.</body></html>");
                    return;
                }
            string lText = Encoding.UTF8.GetString(lBody);
            lock (fLock)
            {
                switch (lHandler)
                {
                    case "logout":
                        Sessions.Remove(lSession);
                        Reply(aContext, 200, "");
                        return;
                    case "do":
                        Reply(aContext, 200, Do(lQuery["Act"], lQuery, lText, lBody, lSessionUser));
                        return;
                    case "outlook":
                        Reply(aContext, 200, Page(lQuery["Act"], lQuery, lSessionUser));
                        return;
                    case "contactdump":
                        Reply(aContext, 200, lQuery["Act"] == "1904" ? GetModifications(lText) : PushUpdates(lText, lSessionUser));
                        return;
                }
            }
            Reply(aContext, 404, "Not found");
        }

        private string Do(string aAct, System.Collections.Specialized.NameValueCollection aQuery, string aText, byte[] aBody, string aUser)
        {
            switch (aAct)
            {
                case "571": // a file for an e-mail being filed
                    Attachments[aQuery["NewFileName"]] = aBody;
                    return "OK";
                case "1901": // the longest value of each field asked for
                    return string.Join(",", aText.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                        .Select(f => f.Split('=')[0]).Where(FieldLengths.ContainsKey).Select(f => f + "=" + FieldLengths[f]));
                case "1348":
                    if (aText.TrimStart().StartsWith("<?xml"))
                    {   // e-mails filed from Outlook
                        foreach (XElement lEmail in XDocument.Parse(aText).Root.Elements("email"))
                        {
                            FiledEmail lFiled = new FiledEmail();
                            foreach (XElement lField in lEmail.Elements())
                                if (lField.Name.LocalName == "attachment") lFiled.Attachments.Add(lField.Value.Substring(lField.Value.IndexOf('=') + 1));
                                else lFiled.Fields[lField.Name.LocalName] = lField.Value;
                            Emails.Add(lFiled);
                        }
                        return Encoding.UTF8.GetByteCount(aText).ToString();
                    }
                    // a contact's details to fill in the new person screen: name=UTF-8 hex lines
                    fPendingContact = new Dictionary<string, string>();
                    foreach (string lLine in aText.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        int lEquals = lLine.IndexOf('=');
                        if (lEquals > 0) fPendingContact[lLine.Substring(0, lEquals)] = FromHex(lLine.Substring(lEquals + 1));
                    }
                    return fPendingContact.Count.ToString();
                case "1913": // duplicate check of the contact about to be added
                    string lFirst, lLast;
                    fPendingContact.TryGetValue("pers_firstname", out lFirst);
                    fPendingContact.TryGetValue("pers_lastname", out lLast);
                    CrmRecord lSame = Records.FirstOrDefault(r => r.Kind == "Contact" && !r.Deleted
                        && string.Equals(r["sagePersonFirstName"], lFirst ?? "", StringComparison.OrdinalIgnoreCase)
                        && string.Equals(r["sagePersonLastName"], lLast ?? "", StringComparison.OrdinalIgnoreCase));
                    return lSame == null ? "" : "A person named " + lFirst + " " + lLast + " already exists (ID " + lSame.ID + ").";
            }
            return "Unknown action";
        }

        private static string FromHex(string aHex)
        {
            byte[] lBytes = new byte[aHex.Length / 2];
            for (int i = 0; i < lBytes.Length; i++) lBytes[i] = byte.Parse(aHex.Substring(i * 2, 2), NumberStyles.HexNumber);
            return Encoding.UTF8.GetString(lBytes);
        }

        /// <summary>The pages the CRM shows in the plugin's browser window.</summary>
        private string Page(string aAct, System.Collections.Specialized.NameValueCollection aQuery, string aUser)
        {
            var lExtra = HttpUtility.ParseQueryString(aQuery["ExtraQuery"] ?? "");
            switch (aAct)
            {
                case "1347":
                    return "<html><body>Filed " + aQuery["pMsgCount"] + " e-mail(s): " + SecurityElement.Escape(aQuery["pSubject"]) + "</body></html>";
                case "140": case "141": case "1200": case "1201":
                    {   // the new person screen, saved as the details sent before fill it
                        CrmRecord lContact = NewRecord("Contact", aUser);
                        Dictionary<string, string> p = fPendingContact;
                        Func<string, string> v = k => { string s; return p.TryGetValue(k, out s) ? s : ""; };
                        lContact["sagePersonFirstName"] = v("pers_firstname"); lContact["sagePersonMiddleName"] = v("pers_middlename");
                        lContact["sagePersonLastName"] = v("pers_lastname"); lContact["sagePersonSuffix"] = v("pers_suffix");
                        lContact["sagePersonDepartment"] = v("pers_department"); lContact["sagePersonEmailAddress"] = v("emai_emailaddressbusiness");
                        lContact["sagePersonSalutation"] = v("pers_salutation"); lContact["sagePersonJobTitle"] = v("pers_title");
                        lContact["sagePersonWebSite"] = v("pers_website"); lContact["sageCompanyName"] = v("comp_name");
                        lContact["sageStreet"] = v("addr_address1"); lContact["sageStreet2"] = v("addr_address2");
                        lContact["sageStreet3"] = v("addr_address3"); lContact["sageStreet4"] = v("addr_address4");
                        lContact["sageCity"] = v("addr_city"); lContact["sageState"] = v("addr_state");
                        lContact["sagePostCode"] = v("addr_postcode"); lContact["sageCountry"] = v("addr_country");
                        foreach (string[] lPhone in new[] { new[] { "BusinessFax", "fax" }, new[] { "BusinessPhone", "business" }, new[] { "HomePhone", "home" }, new[] { "MobilePhone", "mobile" } })
                        {
                            lContact["sage" + lPhone[0] + "CountryCode"] = v("phon_countrycode" + lPhone[1]);
                            lContact["sage" + lPhone[0] + "AreaCode"] = v("phon_areacode" + lPhone[1]);
                            lContact["sage" + lPhone[0] + "Number"] = v("phon_number" + lPhone[1]);
                        }
                        lContact["sageOtlUniqueID"] = lExtra["contact_OutlookUniqueID"] ?? "0";
                        return "<html><body>Person " + lContact.ID + " saved: " + SecurityElement.Escape(lContact["sagePersonFirstName"] + " " + lContact["sagePersonLastName"]) + "</body></html>";
                    }
                case "220":
                    {
                        int lID;
                        int.TryParse(lExtra["Key2"], out lID);
                        CrmRecord lContact = Records.FirstOrDefault(r => r.Kind == "Contact" && r.ID == lID && !r.Deleted);
                        if (lContact == null) return "<html><body>Person " + lID + " not found</body></html>";
                        return "<html><body>Person " + lID + ": " + SecurityElement.Escape(lContact["sagePersonFirstName"] + " " + lContact["sagePersonLastName"])
                            + " &lt;" + SecurityElement.Escape(lContact["sagePersonEmailAddress"]) + "&gt;</body></html>";
                    }
            }
            return "<html><body>Action " + aAct + "</body></html>";
        }

        /// <summary>A new record in the store, as a CRM user creates one; it gets the next id.</summary>
        public CrmRecord NewRecord(string aKind, string aUser)
        {
            lock (fLock)
            {
                CrmRecord lRecord = new CrmRecord { Kind = aKind, ID = ++fLastID, Updated = DateTime.Now, UpdatedBy = aUser };
                lRecord["sageOtlUniqueID"] = "0";
                Records.Add(lRecord);
                return lRecord;
            }
        }

        /// <summary>A task a CRM user enters.</summary>
        public CrmRecord AddTask(string aSubject, DateTime aDue, string aUser)
        {
            CrmRecord lTask = NewRecord("Task", aUser);
            lTask["sageSubject"] = aSubject; lTask["sageBody"] = ""; lTask["sageStartDate"] = DateTime.Today.ToString(cDateFormat);
            lTask["sageEndDate"] = aDue.ToString(cDateFormat); lTask["sageStatus"] = "Pending"; lTask["sagePercentComplete"] = "0";
            lTask["sagePriority"] = "Normal"; lTask["sageReminderOn"] = "false"; lTask["sageReminderTime"] = aDue.ToString(cDateFormat);
            lTask["sageIsPrivate"] = "false";
            return lTask;
        }

        /// <summary>An appointment a CRM user enters, with the user (aAttendee) invited.</summary>
        public CrmRecord AddAppointment(string aSubject, DateTime aStart, DateTime aEnd, string aAttendee, string aUser)
        {
            CrmRecord lAppointment = NewRecord("Appointment", aUser);
            lAppointment["sageSubject"] = aSubject; lAppointment["sageBody"] = ""; lAppointment["sageDeclined"] = "false";
            lAppointment["sageMeetingId"] = ""; lAppointment["sageStartDateTime"] = aStart.ToString(cDateFormat);
            lAppointment["sageEndDateTime"] = aEnd.ToString(cDateFormat); lAppointment["sageReminderOn"] = "false";
            lAppointment["sageNotifyDelta"] = "15"; lAppointment["sageIsPrivate"] = "false"; lAppointment["sagePriority"] = "Normal";
            lAppointment["sageOrganizerEmail"] = aAttendee; lAppointment["sageIsRecurrent"] = "false";
            lAppointment.Lists["sageAttendees"] = new XElement("sageAttendees", new XElement("sageAttendee",
                new XElement("sageAttendeeEmail", aAttendee), new XElement("sageAttendeeResponseStatus", "1")));
            return lAppointment;
        }

        /// <summary>A person a CRM user enters.</summary>
        public CrmRecord AddContact(string aFirstName, string aLastName, string aEmail, string aUser)
        {
            CrmRecord lContact = NewRecord("Contact", aUser);
            foreach (string lField in "sagePersonMiddleName,sagePersonSuffix,sagePersonDepartment,sagePersonSalutation,sagePersonJobTitle,sagePersonWebSite,sageCompanyName,sageStreet,sageStreet2,sageStreet3,sageStreet4,sageCity,sageState,sagePostCode,sageCountry,sageBusinessFaxCountryCode,sageBusinessFaxAreaCode,sageBusinessFaxNumber,sageBusinessPhoneCountryCode,sageBusinessPhoneAreaCode,sageBusinessPhoneNumber,sageHomePhoneCountryCode,sageHomePhoneAreaCode,sageHomePhoneNumber,sageMobilePhoneCountryCode,sageMobilePhoneAreaCode,sageMobilePhoneNumber".Split(','))
                lContact[lField] = "";
            lContact["sagePersonFirstName"] = aFirstName; lContact["sagePersonLastName"] = aLastName; lContact["sagePersonEmailAddress"] = aEmail;
            return lContact;
        }

        /// <summary>A CRM user changes (or deletes) a record.</summary>
        public void Touch(CrmRecord aRecord, string aUser)
        {
            lock (fLock) { aRecord.Updated = DateTime.Now; aRecord.UpdatedBy = aUser; }
        }

        private static readonly Dictionary<string, string> fTaskOutNames = new Dictionary<string, string>
        {
            { "sageStartDate", "sageStartDateTime" }, { "sageEndDate", "sageEndDateTime" }, { "sageReminderTime", "sageNotifyDateTime" }
        };

        /// <summary>Act=1904: the records changed since the last sync dates in the header, of the kinds asked for.</summary>
        private string GetModifications(string aMessage)
        {
            XElement lHeader = XDocument.Parse(aMessage).Root.Element("sageOTLXMLHeader");
            StringBuilder lResult = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?><sageOTLXMLResponse><sageXMLParserStatus>Success</sageXMLParserStatus>");
            foreach (string[] lKind in new[] { new[] { "Contact", "Contacts" }, new[] { "Task", "Tasks" }, new[] { "Appointment", "Appointments" } })
            {
                lResult.Append("<sage" + lKind[1] + ">");
                if ((string)lHeader.Element("sageDownload" + lKind[1]) == "true")
                {
                    DateTime lSince = DateTime.ParseExact((string)lHeader.Element("sageLast" + lKind[0] + "SyncDate"), cDateFormat, CultureInfo.InvariantCulture);
                    foreach (CrmRecord lRecord in Records.Where(r => r.Kind == lKind[0] && r.Updated >= lSince))
                        lResult.Append(RecordXml(lRecord));
                }
                lResult.Append("</sage" + lKind[1] + ">");
            }
            return lResult.Append("</sageOTLXMLResponse>").ToString();
        }

        private static string Wrap(string aName, string aValue) { return "<" + aName + ">" + SecurityElement.Escape(aValue ?? "") + "</" + aName + ">"; }

        private static string RecordXml(CrmRecord aRecord)
        {
            StringBuilder lXml = new StringBuilder("<sage" + aRecord.Kind + ">");
            lXml.Append(Wrap("sageServerID", aRecord.ID.ToString()));
            lXml.Append(Wrap("sageIsDeleted", aRecord.Deleted ? "true" : "false"));
            lXml.Append(Wrap("sageCreatedDate", aRecord.Updated.ToString(cDateFormat)));
            lXml.Append(Wrap("sageUpdatedDate", aRecord.Updated.ToString(cDateFormat)));
            lXml.Append(Wrap("sageUpdatedUserEmail", aRecord.UpdatedBy));
            foreach (KeyValuePair<string, string> lField in aRecord.Fields)
            {
                string lName = lField.Key;
                if (aRecord.Kind == "Task" && fTaskOutNames.ContainsKey(lName)) lName = fTaskOutNames[lName];
                if (lName == "sageServerID" || lName == "sageIsDeleted" || lName == "sageCreatedDate" || lName == "sageUpdatedDate" || lName == "sageUpdatedUserEmail") continue;
                lXml.Append(Wrap(lName, lField.Value));
            }
            foreach (XElement lList in aRecord.Lists.Values) lXml.Append(lList.ToString(SaveOptions.DisableFormatting));
            return lXml.Append("</sage" + aRecord.Kind + ">").ToString();
        }

        /// <summary>Act=1903: stores the items sent from Outlook and the Outlook ids given to CRM records; answers what was mapped.</summary>
        private string PushUpdates(string aMessage, string aUser)
        {
            XElement lDetails = XDocument.Parse(aMessage).Root;
            StringBuilder lDone = new StringBuilder();
            StringBuilder lFailed = new StringBuilder();
            foreach (XElement lItem in lDetails.Descendants().Where(e => e.Name == "sageContact" || e.Name == "sageTask" || e.Name == "sageAppointment" || e.Name == "sageRecurringAppointment"))
            {
                string lKind = lItem.Name == "sageContact" ? "Contact" : lItem.Name == "sageTask" ? "Task" : "Appointment";
                int lID = (int?)lItem.Element("sageServerID") ?? 0;
                string lUniqueID = (string)lItem.Element("sageOtlUniqueID") ?? "0";
                CrmRecord lRecord = Records.FirstOrDefault(r => r.Kind == lKind && (lID > 0 ? r.ID == lID : r["sageOtlUniqueID"] == lUniqueID && lUniqueID != "0"));
                if (lID > 0 && lRecord == null)
                {
                    lFailed.Append("<" + lKind + ">" + Wrap("sageServerID", lID.ToString()) + Wrap("sageOtlUniqueID", lUniqueID) + Wrap("ErrorMessage", "Record not found") + "</" + lKind + ">");
                    continue;
                }
                if ((string)lItem.Element("sageIsDeleted") == "true")
                {
                    if (lRecord != null) { lRecord.Deleted = true; Touch(lRecord, aUser); }
                    lDone.Append("<unmap>" + Wrap("sageServerID", lID.ToString()) + Wrap("sageOtlUniqueID", lUniqueID) + "</unmap>");
                    continue;
                }
                if (lRecord == null) lRecord = NewRecord(lKind, aUser);
                foreach (XElement lField in lItem.Elements())
                    if (lField.HasElements || lField.Name == "sageAttendees" || lField.Name == "sageExceptions") lRecord.Lists[lField.Name.LocalName] = new XElement(lField);
                    else lRecord[lField.Name.LocalName] = lField.Value;
                lRecord["sageIsRecurrent"] = lItem.Name == "sageRecurringAppointment" ? "true" : lRecord["sageIsRecurrent"];
                Touch(lRecord, aUser);
                lDone.Append("<map>" + Wrap("sageServerID", lRecord.ID.ToString()) + Wrap("sageOtlUniqueID", lUniqueID) + "</map>");
            }
            XElement lIds = lDetails.Element("sageOtlIds");
            if (lIds != null)
                foreach (XElement lMap in lIds.Elements())
                {
                    int lID = (int?)lMap.Element("sageServerID") ?? 0;
                    CrmRecord lRecord = Records.FirstOrDefault(r => r.ID == lID);
                    if (lRecord == null) continue;
                    lRecord["sageOtlUniqueID"] = (string)lMap.Element("sageOtlUniqueID");
                    if (lMap.Element("sageMeetingId") != null) lRecord["sageMeetingId"] = (string)lMap.Element("sageMeetingId");
                    lDone.Append("<map>" + Wrap("sageServerID", lID.ToString()) + Wrap("sageOtlUniqueID", lRecord["sageOtlUniqueID"]) + "</map>");
                }
            return "<?xml version=\"1.0\" encoding=\"UTF-8\"?><sageOTLXMLResponse><SuccessfulElements>" + lDone + "</SuccessfulElements><FailedElements>" + lFailed + "</FailedElements></sageOTLXMLResponse>";
        }
    }

    public static class Program
    {
        /// <summary>CrmEndpoint [port] [install name] [user]: serves until Enter is pressed.</summary>
        public static void Main(string[] aArgs)
        {
            int lPort = aArgs.Length > 0 ? int.Parse(aArgs[0]) : 8123;
            using (CrmServer lServer = new CrmServer(lPort, aArgs.Length > 1 ? aArgs[1] : "crm"))
            {
                lServer.Users[aArgs.Length > 2 ? aArgs[2] : "admin"] = "";
                Console.WriteLine("CRM endpoint on " + lServer.Prefix + " - Enter ends it");
                Console.ReadLine();
            }
        }
    }
}
