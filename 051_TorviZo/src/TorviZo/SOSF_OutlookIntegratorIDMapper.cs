using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;
using System.Collections;
using Sage.StandaloneUtilities;
using Sage.ExceptionHandling;
using Sage.Interop.CRM;
using System.Web;
using System.Xml.XPath;

namespace TorviZo
{
    /// <summary>
    /// Object mapping object information for given item
    /// </summary>
    public class OutlookSageMappedItem : System.IComparable
    {
        /// <summary>
        /// What event was taken when this object was created
        /// </summary>
        public OutlookMappedItemType ItemType;
        /// <summary>
        /// Outlook identificator of attached item
        /// </summary>
        private string FOutlookEntryID;

        public string OutlookEntryID
        {
            get { return FOutlookEntryID; }
            set
            {
                // The lock is taken on the mapper singleton itself, so any other code that locks
                // on that instance waits for this key update.
                lock (OutlookIntegratorIDMapper.Instance())
                {
                    //We need to update id keys in the mapper
                    string lOldEntryID = FOutlookEntryID;
                    FOutlookEntryID = value;
                    // A mapping that never had an entry id is not in the dictionary yet, so no key
                    // update is needed. If the value did not change, the key is not touched
                    // either.
                    if (lOldEntryID != null && lOldEntryID != "" && lOldEntryID != value)
                    {
                        // The key must be updated after the field is set, because AddMapping reads
                        // the new OutlookEntryID to build the new key.
                        OutlookIntegratorIDMapper.Instance().UpdateKeyEntryId(lOldEntryID, this);
                    }
                }
            }
        }
        /// <summary>
        /// Outlook meeting id of attached item
        /// </summary>
        public string OutlookMeetingID;
        /// <summary>
        /// Outlook unique id (as a numeric value) of attached item
        /// </summary>
        public UInt32 OutlookUniqueID;
        /// <summary>
        /// Sage server persistent CRC32
        /// </summary>
        public UInt32 SageServerCRC32;
        /// <summary>
        /// Server id of attached item
        /// </summary>
        public Int32 SageServerID;

        /// <summary>
        /// Sets standard mapping properties
        /// </summary>
        /// <param name="aItemType"></param>
        /// <param name="aIntegratedItem"></param>
        public void SetMappingProperties(OutlookMappedItemType aItemType, SageIntegratedItem aIntegratedItem)
        {
            ItemType = aItemType;
            // This goes through the property setter, so on a mapping that is already stored it
            // also moves the dictionary key.
            OutlookEntryID = aIntegratedItem.OutlookEntryID;
            OutlookUniqueID = aIntegratedItem.OutlookUniqueID;
            SageServerCRC32 = aIntegratedItem.CRC32();
            SageServerID = aIntegratedItem.SageServerID;

            if (aIntegratedItem is SageIntegratedAppointment)
            {
                OutlookMeetingID = ((SageIntegratedAppointment)aIntegratedItem).OutlookMeetingID;
            }
            else if (aIntegratedItem is SageIntegratedTask)
            {
                //Do nothing
            }
            else
            {
                throw new SageAdvException("Unrecognized type: '" + aIntegratedItem.GetType().ToString() + "'", "MJ913", SageExceptionImportanceLevel.ilMajorError, false);
            }
        }
        #region IComparable Members

        public int CompareTo(object obj)
        {
            if (obj is OutlookSageMappedItem)
            {
                // Ordering is by entry id only, the same key the mapper's dictionary uses.
                return this.OutlookEntryID.CompareTo(((OutlookSageMappedItem)obj).OutlookEntryID);
            }
            else
            {
                throw new SageAdvException("Object is not OutlookSageMappedItem but" + obj.GetType().ToString(), "MJ853", SageExceptionImportanceLevel.ilMajorError, false);
            }
        }

        #endregion
    }
    /// <summary>
    /// This class will store Sage Server IDs for Outlook Unique IDs
    /// </summary>
    public class OutlookIntegratorIDMapper : IEnumerator, IEnumerable
    {
        static private object fMutex = new object();

        public bool Initialised;
        public SageLogger Logger;

        private static volatile OutlookIntegratorIDMapper fOutlookIntegratorIDMapper;

        private SortedList<string, OutlookSageMappedItem> fDictionary;
        private string fFile = null;

        //IEnumerator implementation
        private int fCurrentPosition = -1;

        private OutlookIntegratorIDMapper()
        {
            Initialised = false;
            fFile = null;
            fCurrentPosition = -1;
        }
        /// <summary>
        /// This is double-checked locking: the field is volatile, so a second thread never sees a
        /// half-built instance.
        /// </summary>
        public static OutlookIntegratorIDMapper Instance()
        {
            //Classic thread-safe singleton
            if (fOutlookIntegratorIDMapper == null)
            {
                lock (fMutex)
                {
                    if (fOutlookIntegratorIDMapper == null)
                    {
                        fOutlookIntegratorIDMapper = new OutlookIntegratorIDMapper();
                    }
                }
            }
            return fOutlookIntegratorIDMapper;
        }

        /// <summary>
        /// Initialised is never set inside this class. Callers must set it, or every find, count
        /// and save call throws.
        /// </summary>
        private void CheckInit()
        {
            if (!Initialised)
                throw new SageAdvException("Object not initialized", "MJ783", SageExceptionImportanceLevel.ilMajorError, false);
        }
        /// <summary>
        /// Loads mapper from file; if file does not exist an empty mapper is created
        /// </summary>
        /// <param name="aFileName"></param>
        public void Load(string aFileName)
        {
            fFile = aFileName;
            if (File.Exists(fFile))
            {
                Logger.Log("MJ854", "Loading ID mapper from file:" + fFile);
                using (FileStream lStreamFrom = new FileStream(fFile, FileMode.Open))
                {

                    // The file holds a plain array of mappings; the dictionary is rebuilt from it
                    // keyed by entry id.
                    XmlSerializer lDeserializer = new XmlSerializer(typeof(OutlookSageMappedItem[]));

                    OutlookSageMappedItem[] lMappings = (OutlookSageMappedItem[])lDeserializer.Deserialize(lStreamFrom);
                    fDictionary = new SortedList<string, OutlookSageMappedItem>();
                    foreach (OutlookSageMappedItem lMapping in lMappings)
                    {
                        // Add throws on a duplicate entry id, so a file with repeated ids fails to
                        // load.
                        fDictionary.Add(lMapping.OutlookEntryID, lMapping);
                    }
                    lStreamFrom.Close();
                }
            }
            else
            {
                Logger.Log("MJ855", "File :'" + fFile + "' does not exist. Creating new empty ID mapper");
                fDictionary = new SortedList<string, OutlookSageMappedItem>();
            }
        }
        public void ResetData()
        {
            Logger.LogF("MJ884", "Resetting OutlookIntegratorIDMapper");
            fDictionary = new SortedList<string, OutlookSageMappedItem>();
            Save();
        }

        /// <summary>
        /// This function is called when the Outlook Entry ID of a mapping has changed, so that the mapping is stored under its new key
        /// </summary>
        /// <param name="aOldEntryId"></param>
        /// <param name="aUpdatedObject"></param>
        public void UpdateKeyEntryId(string aOldEntryId, OutlookSageMappedItem aUpdatedObject)
        {
            // If the old key is missing, nothing changes and the mapping is not added under the
            // new key.
            int lIndex = fDictionary.IndexOfKey(aOldEntryId);
            if (lIndex >= 0)
            {
                fDictionary.RemoveAt(lIndex);
                // AddMapping also saves the file, so every entry id change is written to disk at
                // once.
                AddMapping(aUpdatedObject);
            }
        }
        /// <summary>
        /// Find item in dictionary based on its Outlook Entry ID
        /// </summary>
        /// <param name="aEntryID">Outlook entry ID</param>
        /// <returns>MapperItem object</returns>
        public OutlookSageMappedItem FindUsingOutlookEntryID(string aEntryID)
        {
            Logger.Log("MJ1082", "Searching for mapper using Outlook EntryID=" + aEntryID);
            CheckInit();
            OutlookSageMappedItem lResult;
            int lIndex = fDictionary.IndexOfKey(aEntryID);
            if (lIndex >= 0)
            {
                lResult = (OutlookSageMappedItem)fDictionary.Values[lIndex];
            }
            else
            {
                lResult = null;
            }
            Logger.Log("MJ1083", "Result <> null:" + (lResult != null));
            return lResult;
        }

        /// <summary>
        /// Find item in dictionary based on its Outlook MeetingID
        /// </summary>
        /// <param name="aMeetingID">Outlook meeting ID</param>
        /// <returns>MapperItem object</returns>
        public OutlookSageMappedItem FindUsingOutlookMeetingID(string aMeetingID)
        {
            CheckInit();
            OutlookSageMappedItem lResult = null;
            foreach (OutlookSageMappedItem lOutlookSageMappedItem in fDictionary.Values)
            {
                if (string.Equals(lOutlookSageMappedItem.OutlookMeetingID, aMeetingID))
                {
                    lResult = lOutlookSageMappedItem;
                    break;
                }
            }
            return lResult;
        }
        /// <summary>
        /// Find item in dictionary based on its Outlook Unique ID
        /// </summary>
        public OutlookSageMappedItem FindUsingOutlookUniqueID(UInt32 aUniqueID)
        {
            CheckInit();
            OutlookSageMappedItem lResult = null;
            foreach (OutlookSageMappedItem lOutlookSageMappedItem in fDictionary.Values)
            {
                if (lOutlookSageMappedItem.OutlookUniqueID == aUniqueID)
                {
                    lResult = lOutlookSageMappedItem;
                    break;
                }
            }
            return lResult;
        }
        /// <summary>
        /// Counts items with specified type
        /// </summary>
        /// <param name="aItemType"></param>
        /// <returns></returns>
        public int Count(OutlookMappedItemType aItemType)
        {
            CheckInit();
            int lResult = 0;
            foreach (OutlookSageMappedItem lItem in fDictionary.Values)
            {
                // The test checks that the item's type flags are a subset of the requested flags.
                // For example, with a request of A|B, items of type A, B or A|B all count. An item
                // whose type is 0 always counts.
                if ((lItem.ItemType & aItemType) == lItem.ItemType)
                {
                    lResult++;
                }
            }
            return lResult;
        }
        /// <summary>
        /// Find item in dictionary based on its Server ID; only returns items of specified type
        /// </summary>
        public OutlookSageMappedItem FindUsingServerID(Int32 aSageServerID, OutlookMappedItemType aItemType)
        {
            CheckInit();
            OutlookSageMappedItem lResult = null;
            foreach (OutlookSageMappedItem lOutlookSageMappedItem in fDictionary.Values)
            {
                if (lOutlookSageMappedItem.SageServerID == aSageServerID && (lOutlookSageMappedItem.ItemType & aItemType) == lOutlookSageMappedItem.ItemType)
                {
                    lResult = lOutlookSageMappedItem;
                    break;
                }
            }
            return lResult;
        }
        /// <summary>
        /// Save mapper data into file 
        /// </summary>
        public void Save()
        {
            Logger.Log("MJ856", "Saving ID mapper into:" + fFile);
            CheckInit();
            TextWriter lWrt = new StreamWriter(fFile);
            try
            {
                // The values are copied into an array because XmlSerializer writes the array type
                // that Load expects, not the sorted list.
                OutlookSageMappedItem[] lParams = new OutlookSageMappedItem[fDictionary.Values.Count];
                fDictionary.Values.CopyTo(lParams, 0);

                XmlSerializer lSerializer = new XmlSerializer(typeof(OutlookSageMappedItem[]));
                lSerializer.Serialize(lWrt, lParams);
            }
            finally
            {
                lWrt.Close();
            }
        }
        /// <summary>
        /// Add mapping
        /// </summary>
        /// <param name="aMapping"></param>
        public void AddMapping(OutlookSageMappedItem aMapping)
        {
            //OLEntryID is maintained in mapper, therefore this sanity check will ensure that mapper with empty 
            //OLEntryID to not exist             
            if (aMapping.OutlookEntryID.Trim().Equals(""))
            {
                throw new SageAdvException("Mapper cannot have empty Outlook Entry ID", "MJ880", SageExceptionImportanceLevel.ilMajorError, true);
            }
            // Add throws if the entry id is already a key, so a mapping cannot be added twice.
            fDictionary.Add(aMapping.OutlookEntryID, aMapping);
            Save();
        }
        /// <summary>
        /// Removes mapping using Outlook unique id 
        /// </summary>
        public void RemoveMappingUsingOutlookUniqueID(UInt32 aOutlookUniqueId)
        {
            // Keys are collected first and removed afterwards, because removing from the list
            // while iterating its values would break the enumeration.
            List<string> lResults = new List<string>();
            foreach (OutlookSageMappedItem lOutlookSageMappedItem in fDictionary.Values)
            {
                if (lOutlookSageMappedItem.OutlookUniqueID == aOutlookUniqueId)
                {
                    lResults.Add(lOutlookSageMappedItem.OutlookEntryID);
                }
            }
            foreach (string lResultItem in lResults)
            {
                fDictionary.Remove(lResultItem);
            }
            Save();
        }
        /// <summary>
        /// Removes mapping using Server comm_communicationid 
        /// </summary>
        public bool RemoveMappingUsingSageServerID(Int32 aSageServerID)
        {
            bool lResult = false;
            List<string> lResults = new List<string>();
            foreach (OutlookSageMappedItem lOutlookSageMappedItem in fDictionary.Values)
            {
                if (lOutlookSageMappedItem.SageServerID == aSageServerID)
                {
                    lResults.Add(lOutlookSageMappedItem.OutlookEntryID);
                }
            }
            foreach (string lResultItem in lResults)
            {
                fDictionary.Remove(lResultItem);
                lResult = true;
            }
            Save();
            return lResult;
        }
        /// <summary>
        /// Count of entries in mapper
        /// </summary>
        /// <returns></returns>
        public int Count()
        {
            return fDictionary.Count;
        }
        /// <summary>
        /// The mapper is its own enumerator and holds one shared position, so two loops over it at
        /// the same time interfere with each other.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            Reset();
            return this;
        }

        #region IEnumerator implementation

        public Object Current
        {
            get
            {
                return fDictionary.Values[fCurrentPosition];
            }
        }

        public bool MoveNext()
        {
            fCurrentPosition++;
            return fCurrentPosition < fDictionary.Count;
        }

        public void Reset()
        {
            fCurrentPosition = -1;
        }

        #endregion
    }
}
