// Stand-in for the Redemption library (registered under the crmoutlookplugin2.* ProgIDs): "safe"
// wrappers that read an Outlook item's recipients and MAPI properties without the security prompt,
// and the MAPI utilities. They read the Outlook stand-in's items. Only the members the add-in calls.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace Redemption
{
    public class SafeRecipients
    {
        private readonly Outlook.Recipients fRecipients;
        internal SafeRecipients(Outlook.Recipients aRecipients) { fRecipients = aRecipients; }
        public int Count { get { return fRecipients == null ? 0 : fRecipients.Count; } }
    }

    /// <summary>A MAPI address as Redemption gives it: its properties by tag.</summary>
    public class MAPIAddressEntry
    {
        private readonly Dictionary<int, object> fFields = new Dictionary<int, object>();
        internal MAPIAddressEntry(string aAddressType, string aEmail)
        {
            fFields[0x3002001E] = aAddressType; // PR_ADDRTYPE
            fFields[0x39FE001E] = aEmail;       // PR_EMAIL
            fFields[0x3003001E] = aEmail;       // PR_EMAIL_ADDRESS
        }
        public IDictionary<int, object> Fields { get { return fFields; } }
    }

    public abstract class SafeItem
    {
        public object Item { get; set; }
        protected Outlook.OutlookItem OutlookItem { get { return (Outlook.OutlookItem)Item; } }
        public object get_Fields(int PropTag) { return OutlookItem.MapiProperties[PropTag]; }
        public int GetIDsFromNames(string GUID, int ID) { return Outlook.MapiProperties.GetNamedId(GUID, ID) << 16; }
    }

    [ComVisible(true), ProgId("crmoutlookplugin2.Mail")]
    public class SafeMailItem : SafeItem
    {
        /// <summary>The sender (for an appointment its organizer), or null when the item has none.</summary>
        public MAPIAddressEntry Sender
        {
            get
            {
                if (Item is Outlook.MailItem && ((Outlook.MailItem)Item).SenderEmailAddress != "")
                    return new MAPIAddressEntry(((Outlook.MailItem)Item).SenderEmailType, ((Outlook.MailItem)Item).SenderEmailAddress);
                if (Item is Outlook._AppointmentItem && ((Outlook._AppointmentItem)Item).Organizer != "")
                    return new MAPIAddressEntry("SMTP", ((Outlook._AppointmentItem)Item).Organizer);
                return null;
            }
        }
        public string SenderEmailAddress
        {
            get
            {
                if (Item is Outlook.MailItem) return ((Outlook.MailItem)Item).SenderEmailAddress;
                if (Item is Outlook._AppointmentItem) return ((Outlook._AppointmentItem)Item).Organizer;
                return "";
            }
        }
        public SafeRecipients Recipients { get { return new SafeRecipients(Item is Outlook.MailItem ? ((Outlook.MailItem)Item).Recipients : null); } }
    }

    [ComVisible(true), ProgId("crmoutlookplugin2.Appointment")]
    public class SafeAppointmentItem : SafeItem
    {
        public SafeRecipients Recipients { get { return new SafeRecipients(((Outlook._AppointmentItem)Item).Recipients); } }
    }

    [ComVisible(true), ProgId("crmoutlookplugin2.Task")]
    public class SafeTaskItem : SafeItem
    {
        public SafeRecipients Recipients { get { return new SafeRecipients(((Outlook.TaskItem)Item).Recipients); } }
    }

    [ComVisible(true), ProgId("crmoutlookplugin2.Contact")]
    public class SafeContactItem : SafeItem { }

    [ComVisible(true), ProgId("crmoutlookplugin2.SafeMeetingItem")]
    public class SafeMeetingItem : SafeItem
    {
        public SafeRecipients Recipients { get { return new SafeRecipients(((Outlook.MeetingItem)Item).Recipients); } }
    }

    public interface IMAPIUtils
    {
        object HrGetOneProp(object MAPIProp, int PropTag);
        int GetIDsFromNames(object MAPIProp, string GUID, object ID, bool bCreate);
        string HrArrayToString(object InputArray);
        void Cleanup();
    }

    /// <summary>Reads properties from an item's or address's MAPIOBJECT.</summary>
    public class MAPIUtils : IMAPIUtils
    {
        public object HrGetOneProp(object MAPIProp, int PropTag)
        {
            object lValue = ((Outlook.MapiProperties)MAPIProp)[PropTag];
            if (lValue == null) throw new COMException("MAPI_E_NOT_FOUND", unchecked((int)0x8004010F));
            return lValue;
        }
        public int GetIDsFromNames(object MAPIProp, string GUID, object ID, bool bCreate) { return Outlook.MapiProperties.GetNamedId(GUID, Convert.ToInt32(ID)) << 16; }
        /// <summary>A binary property as hex text, as MAPI prints it.</summary>
        public string HrArrayToString(object InputArray)
        {
            StringBuilder lResult = new StringBuilder();
            if (InputArray is byte[]) foreach (byte lByte in (byte[])InputArray) lResult.Append(lByte.ToString("X2"));
            return lResult.ToString();
        }
        public void Cleanup() { }
    }

    [ComVisible(true), ProgId("crmoutlookplugin2.MAPIUtils")]
    public class MAPIUtilsClass : MAPIUtils { }
}
