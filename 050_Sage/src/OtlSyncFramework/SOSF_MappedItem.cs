/*
 * Records the link between one Outlook item and its server record: the item type, the Outlook
 * entry, meeting and unique ids, the server id and a CRC32 taken from the integrated item.
 * Assigning OutlookEntryID takes a lock on the shared SOSF_MappedItemsList instance. If a
 * non-empty entry id changes, it asks that list to re-key the item under the new id. CompareTo
 * orders mapped items by entry id.
 */
using System;
using Sage.ExceptionHandling;

namespace Sage.OtlSyncFramework
{
    public class SOSF_MappedItem : IComparable
    {
        private string FOutlookEntryID;

        public SOSF_MappedItemType ItemType;

        public string OutlookEntryID
        {
            get
            {
                return FOutlookEntryID;
            }
            set
            {

                // Locking the list instance serialises entry-id changes with other code that locks
                // the same object.
                lock (SOSF_MappedItemsList.Instance())
                {
                    string lOldValue = FOutlookEntryID;
                    FOutlookEntryID = value;

                    // The first assignment (old value null or "") and assignments of the same id
                    // do not re-key anything.
                    if (lOldValue != null && lOldValue != "" && lOldValue != value)
                    {
                        SOSF_MappedItemsList.Instance().UpdateKeyEntryId(lOldValue, this);
                    }
                }
            }
        }
        public string OutlookMeetingID;
        public uint OutlookUniqueID;
        public uint SageServerCRC32;
        public int SageServerID;

        /// <summary>
        /// The entry id is set through the property, so re-keying in the list applies when it
        /// changes.
        /// </summary>
        public void SetMappingProperties(SOSF_MappedItemType aItemType, SOSF_IntegratedItem aIntegratedItem)
        {
            ItemType = aItemType;

            this.OutlookEntryID = aIntegratedItem.OutlookEntryID;
            this.OutlookUniqueID = aIntegratedItem.OutlookUniqueID;
            this.SageServerCRC32 = aIntegratedItem.CRC32();
            this.SageServerID = aIntegratedItem.SageServerID;

            // Only appointments carry a meeting id. Tasks and contacts are accepted with nothing
            // extra, and any other type throws after the common fields are already assigned.
            if (aIntegratedItem is SOSF_IntegratedAppointment)
            {
                this.OutlookMeetingID = ((SOSF_IntegratedAppointment)aIntegratedItem).OutlookMeetingID;
            }
            else if (aIntegratedItem is SOSF_IntegratedTask)
            {
            }
            else if (aIntegratedItem is SOSF_IntegratedContact)
            {
            }
            else
            {
                throw new SageAdvException("Unrecognized type: '" + aIntegratedItem.GetType().ToString() + "'",
                    "MJ913", SageExceptionImportanceLevel.ilMajorError, false);
            }

        }

        #region IComparable Members

        /// <summary>
        /// Uses culture-sensitive string comparison of the entry ids. Any argument that is not a
        /// SOSF_MappedItem throws.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is SOSF_MappedItem)
            {
                return this.OutlookEntryID.CompareTo(((SOSF_MappedItem)obj).OutlookEntryID);
            }
            else
            {
                throw new SageAdvException("Object is not OutlookSageMappedItem but" + obj.GetType().ToString(),
                    "MJ853", SageExceptionImportanceLevel.ilMajorError, false);
            }
        }

        #endregion

    }
}
