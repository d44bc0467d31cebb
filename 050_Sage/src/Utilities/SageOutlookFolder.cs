using Microsoft.Office.Interop.Outlook;

namespace Sage.Utilities
{
    /// <summary>
    /// This class is made so that it is possible to make array of folders
    /// It adds EntryID and StoreID properties to MAPIFolder...
    /// </summary>
    public class SageOutlookFolder
    {
        /// <summary>
        /// Entry and store IDs are read once at construction, so they stay the same even if the
        /// wrapped folder's values change later.
        /// </summary>
        private string fEntryID;
        private string fStoreID;
        private MAPIFolder fFolder;

        public string EntryID { get { return fEntryID; } }
        public string StoreID { get { return fStoreID; } }
        public MAPIFolder Folder { get { return fFolder; } }

        public SageOutlookFolder(MAPIFolder aFolder)
        {
            fFolder = aFolder;
            fEntryID = this.fFolder.EntryID;
            fStoreID = this.fFolder.StoreID;
        }
    }
}
