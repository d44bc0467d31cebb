/*
 * Keeps the persisted table that maps Outlook items to server records, as one process-wide
 * instance obtained through Instance. The table is held in memory sorted by Outlook entry ID, and
 * Save writes it whole to an XML file after every add or remove. Callers must set Logger, call
 * Load to create the table, and set Initialised to true before lookups, counting or Save;
 * CheckInit enforces that last step. The class is also its own enumerator, walking the values in
 * entry ID order through one shared position.
 */
using System;
using System.Windows.Forms;
using System.IO;
using Sage.ExceptionHandling;
using Sage.Utilities;
using System.Xml.Serialization;
using Microsoft.Office.Interop.Outlook;
using System.Collections.Generic;

namespace Sage.OtlSyncFramework
{
    public class SOSF_MappedItemsList : System.Collections.IEnumerator, System.Collections.IEnumerable
    {
        /// <summary>
        /// Volatile, so a thread that sees a non-null reference outside the lock also sees a fully
        /// constructed object.
        /// </summary>
        private static volatile SOSF_MappedItemsList fOutlookIntegratorIDMapper;
        private static object fMutex = new object();

        public bool Initialised;
        public SageLogger Logger;
        private SortedList<string, SOSF_MappedItem> fDictionary;
        private string fFile;
        private int fCurrentPosition;

        private SOSF_MappedItemsList()
        {
            Initialised = false;
            fFile = null;
            fCurrentPosition = -1;
        }

        /// <summary>
        /// Double-checked locking: the unlocked test skips the lock once the instance exists. The
        /// second test, inside the lock, stops two threads that both saw null from each creating an
        /// instance.
        /// </summary>
        public static SOSF_MappedItemsList Instance()
        {
            if (fOutlookIntegratorIDMapper == null)
            {
                System.Threading.Monitor.Enter(fMutex);
                try
                {
                    if (fOutlookIntegratorIDMapper == null)
                    {
                        fOutlookIntegratorIDMapper = new SOSF_MappedItemsList();
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(fMutex);
                }
            }
            return fOutlookIntegratorIDMapper;
        }

        private void CheckInit()
        {
            if (!Initialised) throw new SageAdvException("Object not initialized", "MJ783", SageExceptionImportanceLevel.ilMajorError, false);
        }

        /// <summary>
        /// Stores the path for later Save calls. A missing file gives an empty table instead of an
        /// error. A duplicate entry ID in the file makes SortedList.Add throw, leaving only the
        /// items read before it, while the finally block still closes the stream.
        /// </summary>
        public void Load(string aFileName)
        {
            fFile = aFileName;

            if (File.Exists(fFile))
            {
                Logger.Log("MJ854", "Loading ID mapper from file:" + fFile);
                FileStream stream = new FileStream(fFile, FileMode.Open);
                try
                {
                    SOSF_MappedItem[] mappedItems = (SOSF_MappedItem[])(new XmlSerializer(typeof(SOSF_MappedItem[])).Deserialize(stream));
                    fDictionary = new SortedList<string, SOSF_MappedItem>();
                    foreach (SOSF_MappedItem item in mappedItems)
                        fDictionary.Add(item.OutlookEntryID, item);
                }
                finally
                {
                    stream.Close();
                }
            }
            else
            {
                Logger.Log("MJ855", "File :'" + fFile + "' does not exist. Creating new empty ID mapper");
                fDictionary = new SortedList<string, SOSF_MappedItem>();
            }

        }

        public void ResetData()
        {
            Logger.LogF("MJ884", "Resetting OutlookIntegratorIDMapper");
            SageUtilities.BackupFile(fFile);
            fDictionary = new SortedList<string, SOSF_MappedItem>();
            Save();
        }

        /// <summary>
        /// Re-keys a mapping whose Outlook entry ID changed: the old key is removed, and the
        /// updated object is added under its own entry ID, which also saves the file. An unknown
        /// old key does nothing. If AddMapping throws, the old entry is already gone from memory.
        /// </summary>
        public void UpdateKeyEntryId(string aOldEntryId, SOSF_MappedItem aUpdatedObject)
        {
            int index = fDictionary.IndexOfKey(aOldEntryId);
            if (index >= 0)
            {
                fDictionary.RemoveAt(index);
                AddMapping(aUpdatedObject);
            }
        }

        public SOSF_MappedItem FindUsingOutlookEntryID(string aEntryID)
        {
            Logger.Log("MJ1082", "Searching for mapper using Outlook EntryID=" + aEntryID);
            CheckInit();
            SOSF_MappedItem result;

            // IndexOfKey does a binary search on the sorted keys, whereas the other Find methods
            // scan every value.
            int indx = fDictionary.IndexOfKey(aEntryID);
            if (indx >= 0)
                result = fDictionary.Values[indx];
            else result = null;
            Logger.Log("MJ1083", "Result <> null:" + (result != null).ToString());

            return result;
        }

        public SOSF_MappedItem FindUsingOutlookMeetingID(string aMeetingID)
        {
            CheckInit();
            SOSF_MappedItem result = null;

            foreach (SOSF_MappedItem item in fDictionary.Values)
            {
                // Equals is called on aMeetingID, so it must not be null. The first match in entry
                // ID order wins.
                if (aMeetingID.Equals(item.OutlookMeetingID))
                {
                    result = item;
                    break;
                }
            }

            return result;
        }

        public SOSF_MappedItem FindUsingOutlookUniqueID(uint aUniqueID)
        {
            CheckInit();
            SOSF_MappedItem result = null;

            foreach (SOSF_MappedItem item in fDictionary.Values)
            {
                if (item.OutlookUniqueID == aUniqueID)
                {
                    result = item;
                    break;
                }
            }

            return result;
        }

        public int Count(SOSF_MappedItemType aItemType)
        {
            CheckInit();
            int res = 0;

            foreach (SOSF_MappedItem item in fDictionary.Values)
            {
                // Subset test on the type bits: an item counts when all its bits lie inside
                // aItemType. For example, with aItemType 3, an item of type 1 gives 1 & 3 = 1 and
                // counts; one of type 4 gives 0 and does not; one of type 0 always counts.
                if ((item.ItemType & aItemType) == item.ItemType) ++res;
            }
            return res;
        }

        public SOSF_MappedItem FindUsingServerID(int aSageServerID, SOSF_MappedItemType aItemType)
        {
            CheckInit();
            SOSF_MappedItem result = null;

            foreach (SOSF_MappedItem item in fDictionary.Values)
            {
                // Uses the same type test as Count, so one call can search several types. If more
                // than one item has this server ID, the first in entry ID order is returned.
                if ((item.SageServerID == aSageServerID) && ((item.ItemType & aItemType) == item.ItemType))
                {
                    result = item;
                    break;
                }
            }
            return result;
        }

        public void Save()
        {
            Logger.Log("MJ856", "Saving ID mapper into:" + fFile);
            CheckInit();
            // StreamWriter truncates the file, so the saved array completely replaces the previous
            // content, in key order, which is the form Load reads back.
            TextWriter writer = new StreamWriter(fFile);
            try
            {
                SOSF_MappedItem[] maps = new SOSF_MappedItem[fDictionary.Values.Count];
                fDictionary.Values.CopyTo(maps, 0);
                XmlSerializer serializer = new XmlSerializer(typeof(SOSF_MappedItem[]));
                serializer.Serialize(writer, maps);
            }
            finally
            {
                writer.Close();
            }
        }

        public void AddMapping(SOSF_MappedItem aMapping)
        {
            // A null entry ID throws from Trim before this check is made. A duplicate entry ID
            // throws from SortedList.Add before Save runs. Only Save calls CheckInit, so on an
            // uninitialised table the item stays in memory and then the call throws.
            if (aMapping.OutlookEntryID.Trim().Equals(""))
                throw new SageAdvException("Mapper cannot have empty Outlook Entry ID", "MJ880", SageExceptionImportanceLevel.ilMajorError, true);

            fDictionary.Add(aMapping.OutlookEntryID, aMapping);
            Save();
        }

        public void RemoveMappingUsingOutlookUniqueID(uint aOutlookUniqueId)
        {
            List<string> keys = new List<string>();
            
            //find all entry id's to remove, we cannot remove while iterating over the collection
            foreach (SOSF_MappedItem item in fDictionary.Values)
            {
                if (item.OutlookUniqueID.Equals(aOutlookUniqueId))
                    keys.Add(item.OutlookEntryID);
            }

            //remove all entries
            foreach (string key in keys)
            {
                fDictionary.Remove(key);
            }
            Save();
        }

        /// <summary>
        /// Removes every mapping with this server ID, whatever its item type, and returns true if
        /// at least one was removed. The file is saved even when nothing matched.
        /// </summary>
        public bool RemoveMappingUsingSageServerID(int aSageServerID)
        {
            bool result = false;
            List<string> keys = new List<string>();

            //find all entry id's to remove, we cannot remove while iterating over the collection
            foreach (SOSF_MappedItem item in fDictionary.Values)
            {
                if (item.SageServerID == aSageServerID)
                    keys.Add(item.OutlookEntryID);
            }

            //remove all entries
            foreach (string key in keys)
            {
                fDictionary.Remove(key);
                result = true;
            }
            Save();
            return result;
        }

        public int Count()
        {
            return fDictionary.Count;
        }

        /// <summary>
        /// Returns the table itself with its position reset. Two loops running over the singleton
        /// at once therefore share one cursor and disturb each other.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            Reset();
            return this;
        }

        public object Current
        {
            // Reading Current before MoveNext (position -1) or past the end makes Values throw
            // ArgumentOutOfRangeException.
            get { return fDictionary.Values[fCurrentPosition]; }
        }

        public bool MoveNext()
        {
            fCurrentPosition++;
            return fCurrentPosition < this.fDictionary.Count;
        }

        public void Reset()
        {
            fCurrentPosition = -1;
        }

}
}
