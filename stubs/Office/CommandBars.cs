// Stand-in for the Office shared library (Microsoft.Office.Core): command bars, buttons, popups and
// the language settings, kept in memory. Only the members the Outlook add-in calls, and those the Excel
// add-ins (022, 006) call: toolbars and their layout, combo boxes, button faces and states; the ribbon and
// task-pane contracts are in Ribbon.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
    public enum MsoControlType { msoControlButton = 1, msoControlEdit = 2, msoControlDropdown = 3, msoControlPopup = 10 }
    public enum MsoButtonState { msoButtonUp = 0, msoButtonDown = -1 }
    public enum MsoBarPosition { msoBarLeft = 0, msoBarTop = 1, msoBarRight = 2, msoBarBottom = 3, msoBarFloating = 4, msoBarPopup = 5, msoBarMenuBar = 6 }
    public enum MsoButtonStyle { msoButtonAutomatic = 0, msoButtonIcon = 1, msoButtonCaption = 2, msoButtonIconAndCaption = 3 }
    public enum MsoAppLanguageID { msoLanguageIDInstall = 1, msoLanguageIDUI = 2 }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);
    public delegate void _CommandBarComboBoxEvents_ChangeEventHandler(CommandBarComboBox Ctrl);

    public class CommandBarControl
    {
        internal CommandBarControls fOwner;
        public string Caption { get; set; } = "";
        public string Tag { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool BeginGroup { get; set; }
        public int Width { get; set; }
        /// <summary>The macro the host runs when the control is used (for a popup: when it drops down).</summary>
        public string OnAction { get; set; } = "";
        public object Control { get { return this; } }
        public void Delete([Optional] object Temporary) { if (fOwner != null) fOwner.fList.Remove(this); fOwner = null; }
    }

    public class CommandBarButton : CommandBarControl
    {
        public MsoButtonStyle Style { get; set; }
        public MsoButtonState State { get; set; }
        public int FaceId { get; set; }
        public stdole.IPictureDisp Picture { get; set; }
        public stdole.IPictureDisp Mask { get; set; }
        public event _CommandBarButtonEvents_ClickEventHandler Click;
        /// <summary>What a user's press does: runs the Click handlers of an enabled button.</summary>
        public void Execute()
        {
            bool lCancel = false;
            if (Enabled && Click != null) Click(this, ref lCancel);
        }
    }

    public class CommandBarPopup : CommandBarControl
    {
        public CommandBarControls Controls { get; } = new CommandBarControls();
    }

    /// <summary>An edit box or drop-down list on a toolbar; ListIndex counts from 1, 0 is no choice.</summary>
    public class CommandBarComboBox : CommandBarControl
    {
        private readonly List<string> fItems = new List<string>();
        public string Text { get; set; } = "";
        public event _CommandBarComboBoxEvents_ChangeEventHandler Change;
        public void AddItem(string Text, [Optional] object Index) { fItems.Add(Text); }
        public int ListIndex
        {
            get { return fItems.IndexOf(Text) + 1; }
            set { Text = value >= 1 && value <= fItems.Count ? fItems[value - 1] : ""; }
        }
        /// <summary>What a user's entry or choice does: takes the text and runs the Change handlers.</summary>
        public void Execute(string aText)
        {
            if (!Enabled) return;
            Text = aText;
            if (Change != null) Change(this);
        }
    }

    public class CommandBarControls : IEnumerable
    {
        internal readonly List<CommandBarControl> fList = new List<CommandBarControl>();
        public int Count { get { return fList.Count; } }
        /// <summary>1-based position, or a caption.</summary>
        public CommandBarControl this[object Index]
        {
            get
            {
                if (Index is int) return fList[(int)Index - 1];
                return fList.Find(c => c.Caption == Index as string);
            }
        }
        public CommandBarControl Add([Optional] object Type, [Optional] object Id, [Optional] object Parameter, [Optional] object Before, [Optional] object Temporary)
        {
            MsoControlType lType = Type is MsoControlType ? (MsoControlType)Type : MsoControlType.msoControlButton;
            CommandBarControl lControl = lType == MsoControlType.msoControlPopup ? new CommandBarPopup()
                : lType == MsoControlType.msoControlEdit || lType == MsoControlType.msoControlDropdown ? new CommandBarComboBox()
                : (CommandBarControl)new CommandBarButton();
            lControl.fOwner = this;
            int lBefore = Before is int ? (int)Before : 0;
            if (lBefore >= 1 && lBefore <= fList.Count) fList.Insert(lBefore - 1, lControl); else fList.Add(lControl);
            return lControl;
        }
        public IEnumerator GetEnumerator() { return new List<CommandBarControl>(fList).GetEnumerator(); }
    }

    public class CommandBar
    {
        internal CommandBars fOwner;
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public MsoBarPosition Position { get; set; } = MsoBarPosition.msoBarTop;
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public int RowIndex { get; set; }
        public CommandBarControls Controls { get; } = new CommandBarControls();
        public void Delete() { if (fOwner != null) fOwner.fList.Remove(this); fOwner = null; }
        /// <summary>Takes off what add-ins put on the bar; a stand-in bar has no built-in controls.</summary>
        public void Reset() { foreach (CommandBarControl lControl in Controls) lControl.Delete(); }
    }

    public class CommandBars : IEnumerable
    {
        internal readonly List<CommandBar> fList = new List<CommandBar>();
        public int Count { get { return fList.Count; } }
        public CommandBar this[object Index]
        {
            get { return Index is int ? fList[(int)Index - 1] : fList.Find(b => b.Name == Index as string); }
        }
        public CommandBar Add([Optional] object Name, [Optional] object Position, [Optional] object MenuBar, [Optional] object Temporary)
        {
            if (Name is string && this[Name] != null) throw new ArgumentException("A command bar named " + Name + " already exists.");
            CommandBar lBar = new CommandBar { Name = Name as string ?? "", fOwner = this };
            fList.Add(lBar);
            return lBar;
        }
        public IEnumerator GetEnumerator() { return new List<CommandBar>(fList).GetEnumerator(); }
    }

    public class LanguageSettings
    {
        private readonly int fLanguageID;
        public LanguageSettings(int aLanguageID) { fLanguageID = aLanguageID; }
        public int get_LanguageID(MsoAppLanguageID Id) { return fLanguageID; }
    }
}
