// Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): items, folders and the
// session, kept in memory by the Outlook host stand-in. Only the members the add-in calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>The MAPI properties of one item or address, keyed by property id (the upper 16 bits of a tag).</summary>
    public class MapiProperties
    {
        private static readonly Dictionary<string, int> fNamedIds = new Dictionary<string, int>();
        private readonly Dictionary<int, object> fValues = new Dictionary<int, object>();

        /// <summary>The property id given to a named property (GUID + id), as MAPI maps names to ids from 0x8000 up.</summary>
        public static int GetNamedId(string aGuid, int aId)
        {
            lock (fNamedIds)
            {
                string lKey = aGuid.ToUpperInvariant() + "/" + aId;
                int lId;
                if (!fNamedIds.TryGetValue(lKey, out lId)) { lId = 0x8000 + fNamedIds.Count; fNamedIds[lKey] = lId; }
                return lId;
            }
        }
        public object this[int aTag]
        {
            get { object lValue; return fValues.TryGetValue((aTag >> 16) & 0xFFFF, out lValue) ? lValue : null; }
            set { fValues[(aTag >> 16) & 0xFFFF] = value; }
        }
        public void SetNamed(string aGuid, int aId, object aValue) { fValues[GetNamedId(aGuid, aId)] = aValue; }
        public object GetNamed(string aGuid, int aId) { object lValue; return fValues.TryGetValue(GetNamedId(aGuid, aId), out lValue) ? lValue : null; }
    }

    public class UserProperty
    {
        public string Name { get; set; }
        public OlUserPropertyType Type { get; set; }
        public object Value { get; set; }
    }

    public class UserProperties : IEnumerable
    {
        private readonly List<UserProperty> fList = new List<UserProperty>();
        public int Count { get { return fList.Count; } }
        public UserProperty Find(string Name, object Custom = null) { return fList.Find(p => string.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase)); }
        public UserProperty Add(string Name, OlUserPropertyType Type, object AddToFolderFields = null, object DisplayFormat = null)
        {
            UserProperty lProperty = new UserProperty { Name = Name, Type = Type };
            fList.Add(lProperty);
            return lProperty;
        }
        public IEnumerator GetEnumerator() { return fList.GetEnumerator(); }
    }

    public class AddressEntry
    {
        public string Name { get; set; } = "";
        public string Address { get; set; } = "";
        /// <summary>"SMTP", or "EX" for an Exchange user whose SMTP address is in PR_EMAIL.</summary>
        public string Type { get; set; } = "SMTP";
        public AddressEntries Members { get; } = new AddressEntries();
        public object MAPIOBJECT { get; } = new MapiProperties();
    }

    public class AddressEntries : List<AddressEntry> { }

    public class Recipient
    {
        public string Name { get; set; } = "";
        public string Address { get; set; } = "";
        public int Type { get; set; } = (int)OlMeetingRecipientType.olRequired;
        public OlDisplayType DisplayType { get; set; } = OlDisplayType.olUser;
        public OlResponseStatus MeetingResponseStatus { get; set; }
        public OlTrackingStatus TrackingStatus { get; set; }
        public AddressEntry AddressEntry { get; set; }
        public bool Resolved { get; private set; }
        public bool Resolve()
        {
            if (AddressEntry == null) AddressEntry = new AddressEntry { Name = Name, Address = Address };
            Resolved = true;
            return true;
        }
    }

    public class Recipients : IEnumerable
    {
        private readonly List<Recipient> fList = new List<Recipient>();
        public int Count { get { return fList.Count; } }
        public Recipient this[object Index] { get { return fList[Convert.ToInt32(Index) - 1]; } }
        public Recipient Add(string Name)
        {
            Recipient lRecipient = new Recipient { Name = Name, Address = Name, AddressEntry = new AddressEntry { Name = Name, Address = Name } };
            fList.Add(lRecipient);
            return lRecipient;
        }
        public void Remove(int Index) { fList.RemoveAt(Index - 1); }
        public bool ResolveAll() { fList.ForEach(r => r.Resolve()); return true; }
        public IEnumerator GetEnumerator() { return fList.GetEnumerator(); }
    }

    public class Attachment
    {
        public string FileName { get; set; } = "";
        public string DisplayName { get { return FileName; } }
        public byte[] Content { get; set; } = new byte[0];
        public void SaveAsFile(string Path) { System.IO.File.WriteAllBytes(Path, Content); }
    }

    public class Attachments : IEnumerable
    {
        private readonly List<Attachment> fList = new List<Attachment>();
        public int Count { get { return fList.Count; } }
        public Attachment this[object Index] { get { return fList[Convert.ToInt32(Index) - 1]; } }
        public Attachment Add(string aFileName, byte[] aContent)
        {
            Attachment lAttachment = new Attachment { FileName = aFileName, Content = aContent };
            fList.Add(lAttachment);
            return lAttachment;
        }
        public IEnumerator GetEnumerator() { return fList.GetEnumerator(); }
    }

    /// <summary>What every Outlook item shares: its id, folder, user properties and MAPI properties.</summary>
    public abstract class OutlookItem
    {
        private static int fLastId;
        internal MAPIFolder fFolder;
        public string EntryID { get; internal set; }
        public DateTime CreationTime { get; internal set; } = DateTime.Now;
        public DateTime LastModificationTime { get; internal set; } = DateTime.Now;
        public string Subject { get; set; } = "";
        public string Body { get; set; } = "";
        public OlImportance Importance { get; set; } = OlImportance.olImportanceNormal;
        public OlSensitivity Sensitivity { get; set; } = OlSensitivity.olNormal;
        public UserProperties UserProperties { get; } = new UserProperties();
        public object MAPIOBJECT { get; } = new MapiProperties();
        public MapiProperties MapiProperties { get { return (MapiProperties)MAPIOBJECT; } }
        public MAPIFolder Parent { get { return fFolder; } }

        /// <summary>Stores the item in its folder; a new item gets its entry id and fires the folder's ItemAdd.</summary>
        public virtual void Save()
        {
            LastModificationTime = DateTime.Now;
            if (EntryID == null)
            {
                EntryID = "00000000" + System.Threading.Interlocked.Increment(ref fLastId).ToString("X8") + Guid.NewGuid().ToString("N").ToUpperInvariant();
                if (fFolder != null) fFolder.Items.Store(this);
            }
        }

        /// <summary>Removes the item from its folder and moves it to Deleted Items (which fires ItemAdd there).</summary>
        public virtual void Delete()
        {
            if (fFolder == null) return;
            MAPIFolder lDeleted = fFolder.Session == null ? null : fFolder.Session.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems);
            fFolder.Items.Remove(this);
            if (lDeleted != null && lDeleted != fFolder) { fFolder = lDeleted; lDeleted.Items.Store(this); }
            else fFolder = null;
        }
    }

    public class MailItem : OutlookItem
    {
        public Attachments Attachments { get; } = new Attachments();
        public Recipients Recipients { get; } = new Recipients();
        public OlBodyFormat BodyFormat { get; set; } = OlBodyFormat.olFormatPlain;
        public string HTMLBody { get; set; } = "";
        public string SenderName { get; set; } = "";
        public string SenderEmailAddress { get; set; } = "";
        public string SenderEmailType { get; set; } = "SMTP";
        public string ReceivedByName { get; set; } = "";
        public DateTime ReceivedTime { get; set; } = DateTime.Now;
        public DateTime SentOn { get; set; } = DateTime.Now;
        public bool Sent { get; set; }
    }

    public class _AppointmentItem : OutlookItem
    {
        private RecurrencePattern fPattern;
        internal _AppointmentItem fMaster;
        internal DateTime fOriginalDate;
        public DateTime Start { get; set; } = DateTime.Now;
        public DateTime End { get; set; } = DateTime.Now.AddHours(1);
        public string Location { get; set; } = "";
        public bool AllDayEvent { get; set; }
        public bool ReminderSet { get; set; }
        public int ReminderMinutesBeforeStart { get; set; } = 15;
        public string Organizer { get; set; } = "";
        public OlMeetingStatus MeetingStatus { get; set; } = OlMeetingStatus.olNonMeeting;
        public OlResponseStatus ResponseStatus { get; set; } = OlResponseStatus.olResponseNone;
        public Recipients Recipients { get; } = new Recipients();
        public bool IsRecurring { get { return fPattern != null; } }
        public int Duration { get { return (int)(End - Start).TotalMinutes; } set { End = Start.AddMinutes(value); } }

        public RecurrencePattern GetRecurrencePattern()
        {
            if (fPattern == null) fPattern = new RecurrencePattern(this);
            return fPattern;
        }
        public void ClearRecurrencePattern() { fPattern = null; }

        /// <summary>Deleting one occurrence of a series leaves a deleted exception in the series.</summary>
        public override void Delete()
        {
            if (fMaster == null) { base.Delete(); return; }
            foreach (Exception lException in fMaster.GetRecurrencePattern().Exceptions)
                if (lException.AppointmentItem == this) lException.Deleted = true;
            fMaster.LastModificationTime = DateTime.Now;
        }

        /// <summary>A meeting gets its global object id (the PSETID_Meeting/0x23 binary property) when first saved; a series keeps its recurrence type.</summary>
        public override void Save()
        {
            const string PSETID_Meeting = "{6ED8DA90-450B-101B-98DA-00AA003F1305}";
            if (Recipients.Count > 0 && MapiProperties.GetNamed(PSETID_Meeting, 35) == null)
                MapiProperties.SetNamed(PSETID_Meeting, 35, Guid.NewGuid().ToByteArray());
            if (fMaster != null) { fMaster.LastModificationTime = DateTime.Now; return; }
            MapiProperties.SetNamed("{00062002-0000-0000-C000-000000000046}", 0x8231, fPattern == null ? 0 : (int)fPattern.RecurrenceType + 1);
            base.Save();
        }
    }

    public class AppointmentItem : _AppointmentItem { }

    public class MeetingItem : OutlookItem
    {
        private readonly AppointmentItem fAppointment;
        public MeetingItem(AppointmentItem aAppointment) { fAppointment = aAppointment; }
        public Recipients Recipients { get; } = new Recipients();
        public AppointmentItem GetAssociatedAppointment(bool AddToCalendar) { return fAppointment; }
    }

    public class TaskItem : OutlookItem
    {
        public DateTime StartDate { get; set; } = new DateTime(4501, 1, 1);
        public DateTime DueDate { get; set; } = new DateTime(4501, 1, 1);
        public DateTime DateCompleted { get; set; } = new DateTime(4501, 1, 1);
        public int PercentComplete { get; set; }
        public OlTaskStatus Status { get; set; }
        public bool Complete { get { return Status == OlTaskStatus.olTaskComplete; } }
        public bool ReminderSet { get; set; }
        public DateTime ReminderTime { get; set; } = new DateTime(4501, 1, 1);
        public string Mileage { get; set; } = "";
        public int TotalWork { get; set; }
        public Recipients Recipients { get; } = new Recipients();
    }

    public class ContactItem : OutlookItem
    {
        public string FirstName { get; set; } = "";
        public string MiddleName { get; set; } = "";
        public string LastName { get; set; } = "";
        public string Suffix { get; set; } = "";
        public string Title { get; set; } = "";
        public string JobTitle { get; set; } = "";
        public string Department { get; set; } = "";
        public string CompanyName { get; set; } = "";
        public string WebPage { get; set; } = "";
        public string Email1Address { get; set; } = "";
        public string Email1AddressType { get; set; } = "SMTP";
        public string BusinessAddressStreet { get; set; } = "";
        public string BusinessAddressCity { get; set; } = "";
        public string BusinessAddressState { get; set; } = "";
        public string BusinessAddressPostalCode { get; set; } = "";
        public string BusinessAddressCountry { get; set; } = "";
        public string BusinessFaxNumber { get; set; } = "";
        public string BusinessTelephoneNumber { get; set; } = "";
        public string HomeTelephoneNumber { get; set; } = "";
        public string MobileTelephoneNumber { get; set; } = "";
        public string FullName { get { return (FirstName + " " + LastName).Trim(); } }
    }

    public class Exception
    {
        public AppointmentItem AppointmentItem { get; internal set; }
        public bool Deleted { get; internal set; }
        public DateTime OriginalDate { get; internal set; }
    }

    public class Exceptions : IEnumerable
    {
        internal readonly List<Exception> fList = new List<Exception>();
        public int Count { get { return fList.Count; } }
        public Exception this[int Index] { get { return fList[Index - 1]; } }
        public IEnumerator GetEnumerator() { return fList.GetEnumerator(); }
    }

    public class RecurrencePattern
    {
        private readonly _AppointmentItem fMaster;
        internal RecurrencePattern(_AppointmentItem aMaster) { fMaster = aMaster; PatternStartDate = aMaster.Start.Date; }
        public OlRecurrenceType RecurrenceType { get; set; }
        public int Interval { get; set; } = 1;
        public OlDaysOfWeek DayOfWeekMask { get; set; }
        public int DayOfMonth { get; set; }
        public int MonthOfYear { get; set; }
        public int Instance { get; set; }
        public int Occurrences { get; set; }
        public bool NoEndDate { get; set; } = true;
        public DateTime PatternStartDate { get; set; }
        public DateTime PatternEndDate { get; set; } = new DateTime(4501, 1, 1);
        public DateTime StartTime { get { return fMaster.Start; } set { fMaster.Start = fMaster.Start.Date + value.TimeOfDay; } }
        public DateTime EndTime { get { return fMaster.End; } set { fMaster.End = fMaster.Start.Date + value.TimeOfDay; } }
        public Exceptions Exceptions { get; } = new Exceptions();

        /// <summary>The occurrence that starts at aStart: an exception item, created on first access; a deleted occurrence is gone.</summary>
        public AppointmentItem GetOccurrence(DateTime StartDate)
        {
            Exception lKnown = Exceptions.fList.Find(e => e.OriginalDate == StartDate);
            if (lKnown != null && !lKnown.Deleted) return lKnown.AppointmentItem;
            if (lKnown != null || StartDate.TimeOfDay != fMaster.Start.TimeOfDay || StartDate.Date < PatternStartDate.Date)
                throw new COMException("You changed one of the recurrences of this item, and this instance no longer exists.", unchecked((int)0x8004010F));
            AppointmentItem lOccurrence = new AppointmentItem
            {
                Subject = fMaster.Subject, Body = fMaster.Body, Location = fMaster.Location, Start = StartDate,
                End = StartDate + (fMaster.End - fMaster.Start), EntryID = fMaster.EntryID, Organizer = fMaster.Organizer
            };
            lOccurrence.fMaster = fMaster;
            lOccurrence.fOriginalDate = StartDate;
            lOccurrence.MapiProperties.SetNamed("{00062002-0000-0000-C000-000000000046}", 0x8231, (int)RecurrenceType + 1);
            Exceptions.fList.Add(new Exception { AppointmentItem = lOccurrence, OriginalDate = StartDate });
            return lOccurrence;
        }
    }
}
