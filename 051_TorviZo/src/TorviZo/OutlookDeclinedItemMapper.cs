/*
 * Keeps a persisted, sorted set of meeting IDs in one process-wide mapper object, each ID stored
 * with the time it was recorded. Load reads the set from an XML file, or starts empty when the
 * file is missing, and remembers the path. Add, Remove and ResetData each rewrite the whole file
 * through Save. Callers must set Logger, call Load and then set Initialised, because Find, Add,
 * Remove and Save throw MJ786 while Initialised is false. The mapper enumerates its items in key
 * order and serves as its own enumerator.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;
using Sage.StandaloneUtilities;
using Sage.ExceptionHandling;

namespace TorviZo
{
    #region OutlookDeclinedItem
    /// <summary>
    /// Ordered by MeetingID alone; DeclinedAt takes no part in the comparison.
    /// </summary>
    public class OutlookDeclinedItem : IComparable
    {
        public String MeetingID;
        public DateTime DeclinedAt;

        public OutlookDeclinedItem(String aMeetingId)
        {
            this.MeetingID = aMeetingId;
            this.DeclinedAt = DateTime.Now;
        }

        /// <summary>
        /// XmlSerializer uses this constructor when loading; DeclinedAt first gets the current
        /// time, and the stored value replaces it when the XML has one.
        /// </summary>
        public OutlookDeclinedItem()
        {
            this.DeclinedAt = DateTime.Now;
        }


        #region IComparable Members

        /// <summary>
        /// Compares MeetingID with String.CompareTo, which is culture-sensitive; an argument of any
        /// other type throws MJ852.
        /// </summary>
        public int CompareTo(object obj)
        {
          if ( obj is OutlookDeclinedItem)
          {
              return this.MeetingID.CompareTo(((OutlookDeclinedItem)obj).MeetingID);
          }
          else
          {
            throw new SageAdvException("Object is not OutlookDeclinedItem but" + obj.GetType().ToString(), "MJ852",
                        SageExceptionImportanceLevel.ilMajorError,
                        false);
          }
        }
        #endregion

    }
    #endregion

    #region OutlookDeclinedItemMapper
    //this guy is used to keep track of items declined in Outlook and deleted in CRM
    public class OutlookDeclinedItemMapper : System.Collections.IEnumerator, System.Collections.IEnumerable
    {
        /// <summary>
        /// Guards only the creation of the singleton; the instance's data is not locked by it.
        /// </summary>
        private static object fMutex = new object();

        /// <summary>
        /// Double-checked creation: the field is volatile, so a thread that skips the lock sees a
        /// fully built object. The new instance has no list and Initialised false until Load runs
        /// and the caller sets the flag.
        /// </summary>
        public static OutlookDeclinedItemMapper Instance()
        {
            if (fOutlookDeclinedItemMapper == null)
            {
                lock (fMutex)
                {
                    if (fOutlookDeclinedItemMapper == null)
                    {
                        fOutlookDeclinedItemMapper = new OutlookDeclinedItemMapper();
                    }
                }
            }
            return fOutlookDeclinedItemMapper;
        }

        /// <summary>
        /// Replaces all entries with an empty list and writes it out at once, leaving the file with
        /// no items.
        /// </summary>
        public void ResetData()
        {
            Logger.LogF("MJ884", "Resetting OutlookDeclinedItemMapper");
            fDictionary = new SortedList<string, OutlookDeclinedItem>();
            Save();
        }

        #region Fields
        private static volatile OutlookDeclinedItemMapper fOutlookDeclinedItemMapper;
        
        private SortedList<String, OutlookDeclinedItem> fDictionary;
        private String fFile;
        #endregion

        public Boolean Initialised;
        public SageLogger Logger;

        #region Private Methods
        private OutlookDeclinedItemMapper()
        {
            Initialised = false;
            Logger = null;
            fFile = null;
            fCurrentPosition = -1; ;
        }
        private void CheckInit()
        {
            if (!Initialised)
            {
                throw new SageAdvException("Object not initialized", "MJ786", 
                    SageExceptionImportanceLevel.ilMajorError,
                    false);
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Used for loading the mapper from a file
        /// </summary>
        /// <param name="aFileName"></param>
        public void Load(String aFileName)
        {
            // Does not check Initialised, since the caller sets it only after Load; the path is
            // kept for every later Save.
            fFile = aFileName;
            if (File.Exists(fFile))
            {//load it
                Logger.Log("MJ779", "Loading declined meetings mapper from file:" + fFile);
                FileStream fs = new FileStream(fFile, FileMode.Open);
                try
                {
                    
                    XmlSerializer s = new XmlSerializer(typeof(OutlookDeclinedItem[]));
                    OutlookDeclinedItem[] lArray = (OutlookDeclinedItem[])s.Deserialize(fs);
                    this.fDictionary = new SortedList<String, OutlookDeclinedItem>();
                    // Keys are the stored MeetingIDs; a duplicate ID in the file makes
                    // SortedList.Add throw, and the finally block still closes the stream.
                    foreach (OutlookDeclinedItem lItem in lArray)
                    {
                        this.fDictionary.Add(lItem.MeetingID, lItem);
                    }
            }
                finally
                {
                    fs.Close();
                }
            }
            else
            {//create new dictionary
                Logger.Log("MJ780", "File :'" + fFile + "' does not exist. Creating new empty mapper");
                this.fDictionary = new SortedList<string, OutlookDeclinedItem>();
            }
        }

        /// <summary>
        /// Finds OutlookDeclinedItem based on an EntryID
        /// </summary>
        /// <param name="aMeetingId"></param>
        /// <returns></returns>
        public OutlookDeclinedItem Find (String aMeetingId)
        {
            CheckInit();

            // IndexOfKey binary-searches the sorted keys; an absent ID gives -1, so the method
            // returns null.
            int lResult = fDictionary.IndexOfKey(aMeetingId);
            
            if (lResult >= 0)
                return fDictionary.Values[lResult];
            else
                return null;
        }

        /// <summary>
        /// Persistsall the changes on a disk 
        /// </summary>
        public void Save()
        {
            Logger.Log("MJ781", "Saving declined meetings mapper into:" + fFile);
            CheckInit();
            // StreamWriter overwrites the file, so the saved array holds exactly the current
            // entries, in key order.
            TextWriter tw = new StreamWriter(fFile);
            try
            {
                OutlookDeclinedItem[] lArray = new OutlookDeclinedItem[this.fDictionary.Values.Count];
                this.fDictionary.Values.CopyTo(lArray, 0);
                XmlSerializer s = new XmlSerializer(typeof(OutlookDeclinedItem[]));
                s.Serialize(tw, lArray);
            }
            finally
            {
                tw.Close();
            }

        }

        /// <summary>
        /// Used to indicate current posistion when 
        /// enumerating items in OutlookDeclinedItem
        /// </summary>
        private int fCurrentPosition;

        /// <summary>
        /// Adds an OutlookDeclinedItem to the dictionary
        /// </summary>
        /// <param name="aDeclinedMeetingId"></param>
        public void Add (OutlookDeclinedItem aDeclinedMeetingId)
        {
            CheckInit();
            // An ID that is empty or only whitespace throws MJ782. An ID already present makes
            // SortedList.Add throw before Save, so the file is not rewritten.
            if(aDeclinedMeetingId.MeetingID.Trim().Equals(""))
            {
                throw new SageAdvException("Mapper cannot have empty Outlook Meeting ID", "MJ782",
                        SageExceptionImportanceLevel.ilMajorError,
                        true);
            }

            this.fDictionary.Add(aDeclinedMeetingId.MeetingID, aDeclinedMeetingId);
            Save();
        }

        /// <summary>
        /// Deletes an OutlookDeclined Item based on EntryID
        /// </summary>
        /// <param name="aMeetingID"></param>
        public void Remove (String aMeetingID)
        {
            CheckInit();
            // Removing an absent ID changes nothing, but the file is still rewritten.
            fDictionary.Remove(aMeetingID);
            Save();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Returns the number of OutlookDeclinedItem elements inside the mapper
        /// </summary>
        public int Count
        {
            get
            {
                return fDictionary.Count;
            }
        }
        #endregion

        #region IEnumerator Members

        /// <summary>
        /// Returns the mapper itself after resetting its single position field, so every foreach
        /// restarts at the first item and all enumerations share one cursor.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            this.Reset();
            return this;
        }

        public object Current
        {
            get { return fDictionary.Values[fCurrentPosition]; }
        }

        /// <summary>
        /// Advances before testing, so the first call moves from -1 to 0; with 3 entries the calls
        /// return true, true, true, then false at position 3.
        /// </summary>
        public bool MoveNext()
        {
            fCurrentPosition++;
            return fCurrentPosition < this.fDictionary.Count;
        }

        public void Reset()
        {
            fCurrentPosition = -1;
        }

        #endregion
    }
    #endregion

}
