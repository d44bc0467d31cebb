/*
 * Holds one meeting attendee as an email address and an Outlook response status, with a readable
 * form for logging, two normalised key strings and an ordering by address.
 */
using System;
using Microsoft.Office.Interop.Outlook;
using Sage.ExceptionHandling;
using Sage.StandaloneUtilities;

namespace TorviZo
{
    public class SageAttendee:IComparable
    {
        public string EmailAddress;
        public OlResponseStatus ResponseStatus;

        public SageAttendee(string aEmailAddress, OlResponseStatus aResponseStatus)
        {
            EmailAddress = aEmailAddress;
            ResponseStatus = aResponseStatus;
        }

        public override string ToString()
        {
            return "TYPE:SageAttendee;" + "Email address:" + EmailAddress + ";" + "Response status:" + ResponseStatus + ";ENDTYPE:SageAttendee;";
        }

        public string CRC32String()
        {
            return "email:" + EmailAddress.Trim().ToLower() + "resp_stat:" + SageUtilities.BoolToXML(ResponseStatus == OlResponseStatus.olResponseDeclined); 
        }

        /// <summary>
        /// Declined attendees give an empty key and contribute nothing; all others give only the
        /// normalised address, with no status part.
        /// </summary>
        public string CRC32StringForConflicts()
        {
            if (ResponseStatus == OlResponseStatus.olResponseDeclined) return "";
            return "email:" + EmailAddress.Trim().ToLower(); ;
        }

        #region IComparable Members

        /// <summary>
        /// Orders by the raw address using culture-sensitive string comparison, without the
        /// trimming and lower-casing the key methods apply; a null or non-attendee argument throws.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is SageAttendee)
            {
                return (this.EmailAddress.CompareTo(((SageAttendee)obj).EmailAddress));
            }
            else
            {
                throw new SageAdvException("Wrong type", "MJ1068", SageExceptionImportanceLevel.ilMajorError, false);
            }
        }

        #endregion
    }
}
