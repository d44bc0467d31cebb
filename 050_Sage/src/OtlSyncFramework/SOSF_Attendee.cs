using System;
using Microsoft.Office.Interop.Outlook;
using Sage.ExceptionHandling;

namespace Sage.OtlSyncFramework
{
    /// <summary>
    /// Attendee may or may not be recepient. It depends on the kind of attendee. Primarly attendee will be recepient 
    /// as default. Optional and required attendees will be recepients but resource, as room or screen, wont. Therefore
    /// it is important to distinguesh resource from optional or required attendee.
    /// In ordinary appointment attendee can be required, optional or resource.
    /// In exchange it is odd but it is the only way to solve the problem theoretically.
    /// In direct connection, attendee can be either required, optional. (Recepient.AttendeeType... Resource not defined at all)
    /// In Cached Exchange Mode, all attendees are required.
    /// Also optional and required attendees may be resent with Outlook function (Meeting.Forward). Other facts:
    /// - If one attendee has responded at least to one meeting invitation (ResponseStatus != 0), Exchange server and 
    /// attached Outlook insist that attendee is resource and consider it as such.
    /// - Generally, checking if attendee is in this.Recepients (By email) dosen't work. It always returns no matter which 
    /// Outlook type, person type (resource, optional, required) etc. Resent meeting and meeting which is calculated in
    /// direct connection, optional and required attendees wont be recepients
    /// since C# discovers recepients by calling MeetingItem.Forward(). So checking if missing attendee is required or optional
    /// is fairly complicated. For resent meetings, identifying required attendee is almost impossible. Optional can be 
    /// identified by calling MeetingItem.Forward() that discovers attendee as optional (TO>CC and cast to recepient doesn't throw exception)
    /// </summary>
    public class SOSF_Attendee : IComparable
    {
        public string EmailAddress;
        public OlResponseStatus ResponseStatus;

        public SOSF_Attendee(string aEmailAddress, OlResponseStatus aResponseStatus)
        {
            EmailAddress = aEmailAddress;
            ResponseStatus = aResponseStatus;
        }

        public override string ToString()
        {
            return "TYPE:SageAttendee;" +
                    "Email address:" + EmailAddress + ";" +
                    "Response status:" + ResponseStatus + ";" +
                   "ENDTYPE:SageAttendee;";
        }

        public string CRC32String()
        {
            // The address is trimmed and lower-cased so that case or padding differences do not
            // change the checksum; this needs a non-null address.
            return "email:" + EmailAddress.Trim().ToLower() +
                   "declined:" + (this.ResponseStatus == OlResponseStatus.olResponseDeclined).ToString();
        }

        public string CRC32StringForConflicts()
        {
            // Declined attendees contribute nothing, so a decline does not count as a conflict.
            if (this.ResponseStatus == OlResponseStatus.olResponseDeclined) return "";
            return "email:" + EmailAddress.Trim().ToLower();
        }

        /// <summary>
        /// Sorting uses the raw address, unlike the checksums, so " A@x" and "a@x" sort apart yet
        /// hash the same.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is SOSF_Attendee)
            {
                return EmailAddress.CompareTo(((SOSF_Attendee)obj).EmailAddress);
            }
            else
            {
                throw new SageAdvException("Wrong type", "MJ1068", SageExceptionImportanceLevel.ilMajorError);
            }
        }
    }
}
