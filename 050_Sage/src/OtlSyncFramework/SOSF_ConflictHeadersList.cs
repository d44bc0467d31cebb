using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Runtime.Serialization.Formatters.Soap;
using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
    /// <summary>Told when the number of logged conflicts changes (e.g. to enable "view conflicts").</summary>
    public interface SOSF_ConflictHeadersListListener
    {
        void onListCountChanged(SOSF_ConflictHeadersList aInstance);
    }

    /// <summary>
    /// The local conflict log: the logged conflicts, newest first, kept in a file (sosf.cts) in SOAP form.
    /// Every change is told to the listeners.
    /// </summary>
    public class SOSF_ConflictHeadersList : Collection<SOSF_ConflictHeader>
    {
        private static readonly SOSF_ConflictHeadersList fInstance = new SOSF_ConflictHeadersList();
        private readonly List<SOSF_ConflictHeadersListListener> fListeners = new List<SOSF_ConflictHeadersListListener>();
        private string fFile;

        public bool Initialised;
        public SageLogger Logger;

        private SOSF_ConflictHeadersList()
        {
        }

        public static SOSF_ConflictHeadersList Instance()
        {
            return fInstance;
        }

        public void addListener(SOSF_ConflictHeadersListListener aListener)
        {
            lock (fListeners) fListeners.Add(aListener);
        }

        /// <summary>Reads the log from the file; a missing file gives an empty log.</summary>
        public void Load(string aFile)
        {
            fFile = aFile;
            ClearItems();
            if (!File.Exists(aFile)) return;
            using (FileStream lStream = File.OpenRead(aFile))
                foreach (SOSF_ConflictHeader lHeader in (SOSF_ConflictHeader[])new SoapFormatter().Deserialize(lStream))
                    base.InsertItem(Count, lHeader);
            NotifyListeners();
        }

        public void Save()
        {
            if (fFile == null) return;
            SOSF_ConflictHeader[] lHeaders = new SOSF_ConflictHeader[Count];
            CopyTo(lHeaders, 0);
            using (FileStream lStream = File.Create(fFile))
                new SoapFormatter().Serialize(lStream, lHeaders);
        }

        protected override void InsertItem(int aIndex, SOSF_ConflictHeader aItem)
        {
            base.InsertItem(aIndex, aItem);
            NotifyListeners();
        }

        protected override void RemoveItem(int aIndex)
        {
            base.RemoveItem(aIndex);
            NotifyListeners();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            NotifyListeners();
        }

        private void NotifyListeners()
        {
            SOSF_ConflictHeadersListListener[] lListeners;
            lock (fListeners) lListeners = fListeners.ToArray();
            foreach (SOSF_ConflictHeadersListListener lListener in lListeners)
                lListener.onListCountChanged(this);
        }
    }
}
