/*
 * Keeps a list of SOSF_Attendee objects with case-insensitive lookup by email address. Add rejects
 * null attendees, null or empty addresses, and addresses already present in any letter case.
 */
using System;
using System.Collections.Generic;

namespace Sage.OtlSyncFramework
{
    public class SOSF_AttendeesList : List<SOSF_Attendee>
    {
        /// <summary>
        /// Scans linearly, comparing lower-cased addresses, and returns the first matching index or
        /// -1 when none matches; a null argument throws.
        /// </summary>
        public int IndexOf(string aEmailAddress)
        {
            int lRet = -1;
            string lLowerCaseAdd = aEmailAddress.ToLower();
            for (int i = 0; i < this.Count; i++)
            {
                if (this[i].EmailAddress.ToLower() == lLowerCaseAdd)
                {
                    lRet = i;
                    break;
                }
            }
            return lRet;
        }

        /// <summary>
        /// Hides List.Add only when called through this type; through a List&lt;SOSF_Attendee&gt;
        /// reference, nulls and duplicates get in.
        /// </summary>
        public new void Add(SOSF_Attendee aAttendee)
        {
            if (aAttendee == null) return;
            if (aAttendee.EmailAddress == null) return;
            if ((aAttendee.EmailAddress == "")) return;
            if (IndexOf(aAttendee.EmailAddress) >= 0) return;
            base.Add(aAttendee);
        }
    }
}
