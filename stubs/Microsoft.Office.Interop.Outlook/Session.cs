// Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): folders, the MAPI
// session, explorers and the application, kept in memory by the Outlook host stand-in.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Outlook
{
    public class Items : IEnumerable
    {
        private readonly List<object> fList;
        private readonly MAPIFolder fFolder;
        private int fCursor = -1;
        public event ItemsEvents_ItemAddEventHandler ItemAdd;

        internal Items(MAPIFolder aFolder, List<object> aList) { fFolder = aFolder; fList = aList; }
        public int Count { get { return fList.Count; } }
        public object this[object Index] { get { return fList[Convert.ToInt32(Index) - 1]; } }

        /// <summary>A new item of the folder's kind, stored when it is saved.</summary>
        public object Add(object Type)
        {
            OlItemType lType = Type == null ? fFolder.DefaultItemType : (OlItemType)Type;
            OutlookItem lItem;
            switch (lType)
            {
                case OlItemType.olAppointmentItem: lItem = new AppointmentItem { Organizer = fFolder.Session.CurrentUser.Name }; break;
                case OlItemType.olTaskItem: lItem = new TaskItem(); break;
                case OlItemType.olContactItem: lItem = new ContactItem(); break;
                default: lItem = new MailItem(); break;
            }
            lItem.fFolder = fFolder;
            return lItem;
        }

        internal void Store(OutlookItem aItem)
        {
            aItem.fFolder = fFolder;
            fList.Add(aItem);
            if (ItemAdd != null) ItemAdd(aItem);
        }
        internal void Remove(OutlookItem aItem) { fList.Remove(aItem); }

        public object GetFirst() { fCursor = 0; return fCursor < fList.Count ? fList[fCursor] : null; }
        public object GetNext() { fCursor++; return fCursor < fList.Count ? fList[fCursor] : null; }

        /// <summary>
        /// The items that satisfy a filter of the form [Property] op value, joined by "and"; op is one of
        /// = &lt;&gt; &lt; &lt;= &gt; &gt;=, a value in quotes is read as a date, number or text as the property's type asks.
        /// </summary>
        public Items Restrict(string Filter)
        {
            const string cTerm = @"\[(\w+)\]\s*(<=|>=|<>|=|<|>)\s*(""[^""]*""|'[^']*'|[^\s""']+)";
            MatchCollection lTerms = Regex.Matches(Filter, cTerm);
            if (!Regex.IsMatch(Regex.Replace(Filter, cTerm, "#").Trim(), @"^#(\s+and\s+#)*$", RegexOptions.IgnoreCase))
                throw new COMException("Cannot parse condition. Error at \"" + Filter + "\".", unchecked((int)0x80020009));
            List<object> lResult = new List<object>();
            foreach (object lItem in fList)
            {
                bool lTaken = true;
                foreach (Match lTerm in lTerms)
                    lTaken = lTaken && Satisfies(lItem, lTerm.Groups[1].Value, lTerm.Groups[2].Value, lTerm.Groups[3].Value.Trim('"', '\''));
                if (lTaken) lResult.Add(lItem);
            }
            return new Items(fFolder, lResult);
        }

        private static bool Satisfies(object aItem, string aProperty, string aOperator, string aValue)
        {
            // A name that is no item property is a user property of the item.
            System.Reflection.PropertyInfo lInfo = aItem.GetType().GetProperty(aProperty);
            UserProperty lUserProperty = lInfo != null || !(aItem is OutlookItem) ? null : ((OutlookItem)aItem).UserProperties.Find(aProperty);
            if (lInfo == null && lUserProperty == null) return false;
            object lValue = lInfo != null ? lInfo.GetValue(aItem, null) : Convert.ToString(lUserProperty.Value);
            int lCompare;
            if (lValue is DateTime)
            {
                DateTime lDate = DateTime.Parse(aValue, CultureInfo.CurrentCulture);
                // Outlook compares to the minute.
                DateTime lItemDate = (DateTime)lValue;
                lCompare = new DateTime(lItemDate.Year, lItemDate.Month, lItemDate.Day, lItemDate.Hour, lItemDate.Minute, 0).CompareTo(lDate);
            }
            else if (lValue is Enum || lValue is int || lValue is bool)
                lCompare = Convert.ToInt32(lValue).CompareTo(int.Parse(aValue));
            else
                lCompare = string.Compare(Convert.ToString(lValue), aValue, StringComparison.OrdinalIgnoreCase);
            switch (aOperator)
            {
                case "=": return lCompare == 0;
                case "<>": return lCompare != 0;
                case "<": return lCompare < 0;
                case "<=": return lCompare <= 0;
                case ">": return lCompare > 0;
                default: return lCompare >= 0;
            }
        }

        public IEnumerator GetEnumerator() { return new List<object>(fList).GetEnumerator(); }
    }

    public class MAPIFolder
    {
        public MAPIFolder(NameSpace aSession, string aName, OlItemType aDefaultItemType)
        {
            Session = aSession;
            Name = aName;
            DefaultItemType = aDefaultItemType;
            EntryID = "0000000038A1BB1005E5101AA1BB08002B2A56C2" + Guid.NewGuid().ToString("N").ToUpperInvariant();
            Items = new Items(this, new List<object>());
        }
        public NameSpace Session { get; }
        public string Name { get; }
        public OlItemType DefaultItemType { get; }
        public string EntryID { get; }
        public string StoreID { get { return Session.StoreID; } }
        public Items Items { get; }
    }

    public class NameSpace
    {
        private readonly Dictionary<OlDefaultFolders, MAPIFolder> fFolders = new Dictionary<OlDefaultFolders, MAPIFolder>();
        public NameSpace(string aUserName, string aUserAddress)
        {
            CurrentUser = new Recipient { Name = aUserName, Address = aUserAddress };
            CurrentUser.Resolve();
            fFolders[OlDefaultFolders.olFolderInbox] = new MAPIFolder(this, "Inbox", OlItemType.olMailItem);
            fFolders[OlDefaultFolders.olFolderSentMail] = new MAPIFolder(this, "Sent Items", OlItemType.olMailItem);
            fFolders[OlDefaultFolders.olFolderDeletedItems] = new MAPIFolder(this, "Deleted Items", OlItemType.olMailItem);
            fFolders[OlDefaultFolders.olFolderCalendar] = new MAPIFolder(this, "Calendar", OlItemType.olAppointmentItem);
            fFolders[OlDefaultFolders.olFolderTasks] = new MAPIFolder(this, "Tasks", OlItemType.olTaskItem);
            fFolders[OlDefaultFolders.olFolderContacts] = new MAPIFolder(this, "Contacts", OlItemType.olContactItem);
        }
        public string StoreID { get; } = "0000000038A1BB1005E5101AA1BB08002B2A56C20000" + Guid.NewGuid().ToString("N").ToUpperInvariant();
        public Recipient CurrentUser { get; }
        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType) { return fFolders[FolderType]; }

        /// <summary>The item with this entry id in the store; MAPI_E_NOT_FOUND when there is none (deleted items count as gone).</summary>
        public object GetItemFromID(string EntryIDItem, object EntryIDStore)
        {
            foreach (KeyValuePair<OlDefaultFolders, MAPIFolder> lFolder in fFolders)
            {
                if (lFolder.Key == OlDefaultFolders.olFolderDeletedItems) continue;
                foreach (OutlookItem lItem in lFolder.Value.Items)
                    if (lItem.EntryID == EntryIDItem) return lItem;
            }
            throw new COMException("The operation failed. An object could not be found.", unchecked((int)0x8004010F));
        }
    }

    public class Selection : IEnumerable
    {
        private readonly List<object> fList;
        public Selection(IEnumerable<object> aItems) { fList = new List<object>(aItems); }
        public int Count { get { return fList.Count; } }
        public object this[object Index] { get { return fList[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return fList.GetEnumerator(); }
    }

    public class _Explorer
    {
        private Selection fSelection = new Selection(new object[0]);

        /// <summary>Outlook's own menu bar comes with every explorer.</summary>
        public _Explorer()
        {
            CommandBar lMenuBar = CommandBars.Add("Menu Bar", null, true, false);
            foreach (string lMenu in new[] { "&File", "&Edit", "&View", "&Go", "&Tools", "&Actions", "&Help" })
                lMenuBar.Controls.Add(MsoControlType.msoControlPopup, null, null, null, false).Caption = lMenu;
        }
        public event ExplorerEvents_10_SelectionChangeEventHandler SelectionChange;
        public CommandBars CommandBars { get; } = new CommandBars();
        public MAPIFolder CurrentFolder { get; set; }
        public Selection Selection { get { return fSelection; } }
        public string Caption { get; set; } = "Outlook";

        /// <summary>What a user's click in the item list does: selects the items and fires SelectionChange.</summary>
        public void Select(params object[] aItems)
        {
            fSelection = new Selection(aItems);
            if (SelectionChange != null) SelectionChange();
        }
    }

    public class Explorer : _Explorer { }

    public class Explorers : IEnumerable
    {
        private readonly List<Explorer> fList = new List<Explorer>();
        public event ExplorersEvents_NewExplorerEventHandler NewExplorer;
        public int Count { get { return fList.Count; } }
        public Explorer this[object Index] { get { return fList[Convert.ToInt32(Index) - 1]; } }
        public Explorer Add(object Folder, object DisplayMode)
        {
            Explorer lExplorer = new Explorer { CurrentFolder = Folder as MAPIFolder };
            fList.Add(lExplorer);
            if (NewExplorer != null) NewExplorer(lExplorer);
            return lExplorer;
        }
        public IEnumerator GetEnumerator() { return fList.GetEnumerator(); }
    }

    public class _Application
    {
        private readonly NameSpace fSession;
        public event ApplicationEvents_11_ItemSendEventHandler ItemSend;
        public _Application(NameSpace aSession, int aLanguageID)
        {
            fSession = aSession;
            LanguageSettings = new LanguageSettings(aLanguageID);
        }
        public NameSpace Session { get { return fSession; } }
        public NameSpace GetNamespace(string Type) { return fSession; }
        public Explorers Explorers { get; } = new Explorers();
        public LanguageSettings LanguageSettings { get; }
        public string Version { get { return "11.0"; } }
        public Explorer ActiveExplorer() { return Explorers.Count == 0 ? null : Explorers[Explorers.Count]; }

        /// <summary>What sending an item does: fires ItemSend and, unless cancelled, files it in Sent Items.</summary>
        public bool Send(OutlookItem aItem)
        {
            bool lCancel = false;
            if (ItemSend != null) ItemSend(aItem, ref lCancel);
            if (lCancel) return false;
            if (aItem is MailItem) { ((MailItem)aItem).Sent = true; aItem.fFolder = fSession.GetDefaultFolder(OlDefaultFolders.olFolderSentMail); aItem.Save(); }
            return true;
        }
    }

    public class Application : _Application
    {
        public Application(NameSpace aSession, int aLanguageID) : base(aSession, aLanguageID) { }
    }
}
