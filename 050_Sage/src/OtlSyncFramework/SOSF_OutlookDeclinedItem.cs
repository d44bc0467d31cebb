/*
 * Records a meeting ID together with the local time the record was created, and orders records by
 * comparing meeting ID strings.
 */
using System;

namespace Sage.OtlSyncFramework
{
    public class SOSF_OutlookDeclinedItem:IComparable
    {
        public string MeetingID;
        public DateTime DeclinedAt;

        public SOSF_OutlookDeclinedItem(string aMeetingId)
        {
            MeetingID = aMeetingId;
            DeclinedAt = DateTime.Now;
        }

        public SOSF_OutlookDeclinedItem()
        {
            DeclinedAt = DateTime.Now;
        }

        /// <summary>
        /// Comparing with anything other than this type throws a major-level exception naming the
        /// other object's type rather than returning an order.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is SOSF_OutlookDeclinedItem)
            {
                return MeetingID.CompareTo(((SOSF_OutlookDeclinedItem)obj).MeetingID);
            }
            else
            {
                throw new Sage.ExceptionHandling.SageAdvException("Object is not OutlookDeclinedItem but" + obj.GetType().ToString(),
                                                                   "MJ852",
                                                                   ExceptionHandling.SageExceptionImportanceLevel.ilMajorError);
            }
        }
    }
}
