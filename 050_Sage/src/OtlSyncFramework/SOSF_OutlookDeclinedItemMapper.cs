/*
 * Keeps one process-wide list of declined meetings, keyed by meeting id in a sorted list and
 * stored on disk as an XML-serialised array. Callers must set Logger, call Load with the file
 * path, and set Initialised to true. Find, Add, Remove and Save throw until Initialised is true,
 * and Load neither checks nor sets it. Add and Remove rewrite the whole file at once, and
 * ResetData backs up the file before writing an empty list. The object is also its own enumerator
 * over the stored items, in key order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

using Sage.Utilities;
using Sage.ExceptionHandling;

namespace Sage.OtlSyncFramework
{
    public class SOSF_OutlookDeclinedItemMapper : IEnumerator, IEnumerable
    {
        /// <summary>
        /// Volatile so the double-checked lock in Instance sees a fully built instance.
        /// </summary>
        private static volatile SOSF_OutlookDeclinedItemMapper fOutlookDeclinedItemMapper = null;
        static private object fMutex = new object();

        public bool Initialised;
        public SageLogger Logger;

        /// <summary>
        /// Null until Load or ResetData assigns it.
        /// </summary>
        private SortedList<string, SOSF_OutlookDeclinedItem> fDictionary = null;
        private string fFile;
        /// <summary>
        /// -1 means the position is before the first item; MoveNext advances it.
        /// </summary>
        private int fCurrentPosition = -1;

        #region construction & instance
        private SOSF_OutlookDeclinedItemMapper()
        {
            Initialised = false;
            Logger = null;
            fFile = null;
            fCurrentPosition = -1;
        }

        /// <summary>
        /// Double-checked locking: only the first caller pays for the lock, and concurrent first
        /// calls still create a single instance.
        /// </summary>
        public static SOSF_OutlookDeclinedItemMapper Instance()
        {
            if (fOutlookDeclinedItemMapper == null)
            {
                lock(fMutex)
                {
                    if (fOutlookDeclinedItemMapper == null)
                    {
                        fOutlookDeclinedItemMapper = new SOSF_OutlookDeclinedItemMapper();
                    }
                }
            }
            return fOutlookDeclinedItemMapper; 
        }
        #endregion

        /// <summary>
        /// The file is backed up before Save overwrites it with an empty array. Save still requires
        /// Initialised to be true.
        /// </summary>
        public void ResetData()
        {
            Logger.LogF("MJ884","Resetting OutlookDeclinedItemMapper");
            SageUtilities.BackupFile(fFile);
            fDictionary = new SortedList<string, SOSF_OutlookDeclinedItem>();
            Save();
        }

        private void CheckInit()
        {
            if (! Initialised)
            {
                throw new SageAdvException("Object not initialized","MJ786",SageExceptionImportanceLevel.ilMajorError, false);
            }
        }

        /// <summary>
        /// Replaces the in-memory list with the file's contents, or with an empty list when the
        /// file is absent. Logger must already be set.
        /// </summary>
        public void Load(string aFileName)
        {
            fFile = aFileName;
           
            if (File.Exists(fFile))
            {
                Logger.Log("MJ779", "Loading declined meetings mapper from file:" + fFile);
                FileStream lFileStream;
                
                lFileStream = new FileStream(fFile, FileMode.Open);
                try
                {
                    SOSF_OutlookDeclinedItem[] lArray;
                    System.Xml.Serialization.XmlSerializer lSerializer;

                    lSerializer = new System.Xml.Serialization.XmlSerializer(typeof(SOSF_OutlookDeclinedItem[]));
                    lArray = (SOSF_OutlookDeclinedItem[])lSerializer.Deserialize(lFileStream);

                    fDictionary = new SortedList<string, SOSF_OutlookDeclinedItem>();
                    foreach (SOSF_OutlookDeclinedItem lMappedItem in lArray)
                    {
                        // SortedList.Add throws ArgumentException on a repeated MeetingID, which
                        // stops loading partway.
                        fDictionary.Add(lMappedItem.MeetingID, lMappedItem);
                    }
                }
                finally
                {
                    lFileStream.Close();
                }
            }
            else
            {
                Logger.Log("MJ780", "File :'" + fFile + "' does not exist. Creating new empty mapper");
                fDictionary = new SortedList<string, SOSF_OutlookDeclinedItem>();
            }
        }

        public SOSF_OutlookDeclinedItem Find(string aMeetingId)
        {
            CheckInit();

            int lIndex;
            
            // IndexOfKey does a binary search and returns -1 for an absent id, so a missing
            // meeting gives null.
            lIndex = fDictionary.IndexOfKey(aMeetingId);
            if (lIndex >= 0)
                return fDictionary.Values[lIndex];
            else
                return null;
        }

        public void Save()
        {
            Logger.Log("MJ781", "Saving declined meetings mapper into:" + fFile);
            CheckInit();

            TextWriter lWriter;
            SOSF_OutlookDeclinedItem[] lArray;

            // StreamWriter truncates the existing file, so every Save writes the full list.
            lWriter = new StreamWriter(fFile);
            try
            {
                // Values are copied in key order, which Load reads back unchanged.
                lArray = new SOSF_OutlookDeclinedItem[fDictionary.Values.Count];
                fDictionary.Values.CopyTo(lArray,0);
                System.Xml.Serialization.XmlSerializer lSerializer = new System.Xml.Serialization.XmlSerializer(typeof(SOSF_OutlookDeclinedItem[]));
                lSerializer.Serialize(lWriter, lArray);
            }
            finally
            {
                lWriter.Close();
            }
        }

        public void Add(SOSF_OutlookDeclinedItem aDeclinedMeetingId)
        {
            CheckInit();

            // A blank or whitespace-only meeting id is rejected before anything is stored. A
            // duplicate id throws from SortedList.Add before Save runs.
            if (aDeclinedMeetingId.MeetingID.Trim().Equals(""))
            {
                throw new SageAdvException("Mapper cannot have empty Outlook Meeting ID", "MJ782", SageExceptionImportanceLevel.ilMajorError, true);
            }
            fDictionary.Add(aDeclinedMeetingId.MeetingID, aDeclinedMeetingId);
            Save();
        }

        public void Remove(string aMeetingID)
        {
            CheckInit();

            // Removing an absent id changes nothing, but the file is still rewritten.
            fDictionary.Remove(aMeetingID);
            Save();
        }

        #region IEnumerable members

        public int Count
        {
            get { return fDictionary.Count; }
        }


        /// <summary>
        /// Returns the mapper itself after resetting the shared position, so every enumeration
        /// starts again from the first item.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            this.Reset();
            return (System.Collections.IEnumerator)this;
        }
        #endregion

        #region IEnumerator members

        public object Current
        {
            // Valid only after MoveNext has returned true. Position 0 is the item with the
            // smallest meeting id.
            get { return this.fDictionary.Values[this.fCurrentPosition]; }
        }

        /// <summary>
        /// With 3 items, the position goes 0, 1, 2 returning true, then 3 returning false.
        /// </summary>
        public bool MoveNext()
        {
            fCurrentPosition++;
            return fCurrentPosition < this.fDictionary.Count;
        }

        public void Reset()
        {
            this.fCurrentPosition = -1;
        }

        #endregion
    }
}
