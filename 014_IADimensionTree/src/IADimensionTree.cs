/*
 * Presents the members of one dimension selection on a query axis as a lazily loaded tree, and
 * turns tree selections, find results and menu actions into member sets and rules on that
 * selection. connect binds an axis and dimension name, then drawMembers builds the root nodes, or
 * the measure, calculation and KPI layout for the measures hierarchy. trvMembers_AfterExpand and
 * double clicks on "more" nodes fetch further children and pages of maxDisplay. Member nodes are
 * recorded in p_memberNodeList as they are drawn, so getMembersNode can map an engine member back
 * to its node when showing or locating selections. When no rule in the selections list is checked,
 * each selection change rebuilds an explicit member set; menu and find actions instead add rules
 * through addMemberSet and raise the change events.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using ValmeVex.Utility;

namespace IADimensionTree
{
	public partial class IADimensionTree : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Raised with no arguments when the selection's member set or rules change: from tree
		/// mouse and key handling, locate, rule check toggles and raiseSelectionRulesChanged.
		/// </summary>
		public event selectionChangedHandler OnSelectionChanged;
		/// <summary>
		/// Raised by raiseSelectionRulesChanged with the bound dimension selection after rules are
		/// added or deleted.
		/// </summary>
		public event selectionRulesChangedHandler OnSelectionRulesChanged;
		/// <summary>
		/// Name of the member, named set, calculated member or KPI last passed to the node-based
		/// trvMembers_AfterSelect; reset to empty before each lookup.
		/// </summary>
		public string p_selectedItemName;
		/// <summary>
		/// Members whose children have already been fetched; trvMembers_AfterExpand skips any
		/// parent found here, so expanding a node a second time does not fetch its children again.
		/// </summary>
		private ArrayList p_expandList;
		/// <summary>
		/// IAMemberNode pairs linking an engine member to its tree node, added as nodes are drawn
		/// and scanned linearly by getMembersNode and deleteMemberNode. setHierarchy clears it and
		/// connect replaces it.
		/// </summary>
		private ArrayList p_memberNodeList;
		private IAEngine.IAUserCommand.IAAxis p_theAxis;
		private bool p_allowMultiSelect;
		/// <summary>
		/// Rule objects captured when a drag starts in the selections list; lstSelections_DragDrop
		/// reads them to reorder both the list items and the dimension's rules.
		/// </summary>
		private ArrayList dragItems;
		string p_theDimName;
		private IAEngine.IAUserCommand.IADimSelection p_theDimSel;
		/// <summary>
		/// Set by a left press in the tree and cleared on mouse up or leave, so
		/// trvMembers_MouseLeave can tell a leave with the button held from a plain leave.
		/// </summary>
		bool mouseDown;
		bool p_suppHier;
		/// <summary>
		/// Page size for top-level members, children and find results. Fetches ask for maxDisplay +
		/// 1 items so the extra item shows that a "more" node is needed.
		/// </summary>
		public int maxDisplay = 100;
		/// <summary>
		/// Translated caption for the "more" tree node and find list item, built once in the
		/// constructor from maxDisplay.
		/// </summary>
		private string more;
		private bool propertiesVisible;
		private bool hierarchiesVisible;
		public bool hideMenu;
		/// <summary>
		/// When set, connect clears it and redraws the rule list before drawing members.
		/// </summary>
		public bool redrawSelectionRules;
		/// <summary>
		/// Set by butFind_Click to the filter query text for a pattern search; left empty when the
		/// search ran over captions.
		/// </summary>
		private string lastFindMDX;
		/// <summary>
		/// Guard held while the rule list is filled or changed from code, so
		/// lstSelections_ItemCheck ignores the check events that those changes raise.
		/// </summary>
		private bool loadingList;
		/// <summary>
		/// Root "Calculations" node, created on demand when calculated members are drawn or a new
		/// calculation is added; reset to null whenever the tree is cleared.
		/// </summary>
		private System.Windows.Forms.TreeNode calcMemNod;
		private System.Windows.Forms.TreeNode kpiMemNod;
		private System.Windows.Forms.ContextMenu pumMain;
		private System.Windows.Forms.MenuItem pumMainStandard;
		private System.Windows.Forms.MenuItem pumMainMDX;
		private System.Windows.Forms.MenuItem pumMainCustom;
		private System.Windows.Forms.MenuItem pumMainBlank1;
		private System.Windows.Forms.MenuItem pumMainNewCalcMem;
		private System.Windows.Forms.MenuItem pumMainNewNamedSet;
		private System.Windows.Forms.MenuItem pumMainLevel;
		private System.Windows.Forms.MenuItem pumMainFind;
		private System.Windows.Forms.Panel pnlSelections;
		private System.Windows.Forms.Button butCloseSelection;
		private System.Windows.Forms.Label lblSelectionCaption;
		private System.Windows.Forms.Button butShow;
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.ListView lstSelections;
		private System.Windows.Forms.Panel pnlFind;
		private System.Windows.Forms.Button butCloseFind;
		private System.Windows.Forms.Label lblFindCaption;
		private System.Windows.Forms.Button butAddRule;
		private System.Windows.Forms.Button butFind;
		private System.Windows.Forms.TextBox edtFind;
		private System.Windows.Forms.Label lblFind;
		private IATreeView.IATreeView trvMembers;
		private System.Windows.Forms.Splitter splSelections;
		private System.Windows.Forms.Splitter splFind;
		private System.Windows.Forms.ColumnHeader colRule;
		private System.Windows.Forms.ImageList imgIcons;
		private System.Windows.Forms.MenuItem pumMainShowSelections;
		private System.Windows.Forms.ListView lstFind;
		private System.Windows.Forms.ColumnHeader colFindMember;
		private System.Windows.Forms.MenuItem pumMainEdit;
		private System.Windows.Forms.MenuItem pumMainBlank2;
		private System.Windows.Forms.MenuItem pumMainDelete;
		private System.Windows.Forms.Panel pnlTop;
		private System.Windows.Forms.ComboBox cmbProperties;
		private System.Windows.Forms.CheckBox chkCase;
		private System.Windows.Forms.CheckBox chkHier;
		private System.Windows.Forms.Label lblAsymetric;
		private System.Windows.Forms.Label lblCustSel;
		private System.Windows.Forms.Timer tmrWarn;
		private System.Windows.Forms.Button butAddNamedSet;
		private System.Windows.Forms.Button butLocate;
		private System.Windows.Forms.MenuItem pumMainBlank3;
		private TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.MenuItem pumMainChangeCaption;
		/// <summary>
		/// Keyboard selection mode for trvMembers_KeyDown: 0 plain, 1 Shift moving up, 2 Shift
		/// moving down, 3 Control stepping, 4 after Control+Space.
		/// </summary>
		private int iShiftkey;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public IADimensionTree()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Translation runs right after InitializeComponent, so each control's designer text is
			// the key passed to TerminologyManager.
			TranslateTexts();
			p_expandList  = new ArrayList();
			p_memberNodeList = new ArrayList();
			p_suppHier = false;

			try
			{
				RegistryKey theKey;
				theKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\BridaTix\\Excel Edition\\4.0");
				if (theKey != null)
				{
					// treePagingSize is the page size for the tree and the find list. It defaults
					// to 100 when the value or key is missing and when the read fails. A registry
					// 0 becomes Int32.MaxValue - 1 below, which means no paging and leaves room for
					// the one extra member each fetch asks for.
					this.maxDisplay = (int)theKey.GetValue("treePagingSize",100);
					theKey.Close();
				}
			}
			catch
			{
				this.maxDisplay = 100;
			}

			if (this.maxDisplay == 0)
			{
				this.maxDisplay = Int32.MaxValue - 1;
			}

			// With the default of 100 the placeholder text carries 100; a registry value of 0 puts
			// the large no-paging value into the text instead.
			more = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "<<Double click for next {0}>>"),this.maxDisplay.ToString());
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
	
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			// Runs whether or not disposing is true, disposing nested controls depth-first before
			// the base class disposes the control itself.
			RecursiveDispose(this);

			// Can't dispose PopUPMenu in RecursiveDispose, so do it here
			pumMain.Dispose();


			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(IADimensionTree));
			this.pumMain = new System.Windows.Forms.ContextMenu();
			this.pumMainStandard = new System.Windows.Forms.MenuItem();
			this.pumMainLevel = new System.Windows.Forms.MenuItem();
			this.pumMainMDX = new System.Windows.Forms.MenuItem();
			this.pumMainCustom = new System.Windows.Forms.MenuItem();
			this.pumMainShowSelections = new System.Windows.Forms.MenuItem();
			this.pumMainBlank1 = new System.Windows.Forms.MenuItem();
			this.pumMainFind = new System.Windows.Forms.MenuItem();
			this.pumMainBlank2 = new System.Windows.Forms.MenuItem();
			this.pumMainNewCalcMem = new System.Windows.Forms.MenuItem();
			this.pumMainNewNamedSet = new System.Windows.Forms.MenuItem();
			this.pumMainEdit = new System.Windows.Forms.MenuItem();
			this.pumMainDelete = new System.Windows.Forms.MenuItem();
			this.pumMainBlank3 = new System.Windows.Forms.MenuItem();
			this.pumMainChangeCaption = new System.Windows.Forms.MenuItem();
			this.pnlSelections = new System.Windows.Forms.Panel();
			this.lblCustSel = new System.Windows.Forms.Label();
			this.butCloseSelection = new System.Windows.Forms.Button();
			this.lblSelectionCaption = new System.Windows.Forms.Label();
			this.butShow = new System.Windows.Forms.Button();
			this.butDelete = new System.Windows.Forms.Button();
			this.lstSelections = new System.Windows.Forms.ListView();
			this.colRule = new System.Windows.Forms.ColumnHeader();
			this.splSelections = new System.Windows.Forms.Splitter();
			this.pnlFind = new System.Windows.Forms.Panel();
			this.butLocate = new System.Windows.Forms.Button();
			this.butAddNamedSet = new System.Windows.Forms.Button();
			this.chkCase = new System.Windows.Forms.CheckBox();
			this.lstFind = new System.Windows.Forms.ListView();
			this.colFindMember = new System.Windows.Forms.ColumnHeader();
			this.imgIcons = new System.Windows.Forms.ImageList(this.components);
			this.butCloseFind = new System.Windows.Forms.Button();
			this.lblFindCaption = new System.Windows.Forms.Label();
			this.butAddRule = new System.Windows.Forms.Button();
			this.butFind = new System.Windows.Forms.Button();
			this.edtFind = new System.Windows.Forms.TextBox();
			this.lblFind = new System.Windows.Forms.Label();
			this.splFind = new System.Windows.Forms.Splitter();
			this.trvMembers = new IATreeView.IATreeView();
			this.pnlTop = new System.Windows.Forms.Panel();
			this.lblAsymetric = new System.Windows.Forms.Label();
			this.chkHier = new System.Windows.Forms.CheckBox();
			this.cmbProperties = new System.Windows.Forms.ComboBox();
			this.tmrWarn = new System.Windows.Forms.Timer(this.components);
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.pnlSelections.SuspendLayout();
			this.pnlFind.SuspendLayout();
			this.pnlTop.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// pumMain
			// 
			this.pumMain.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.pumMainStandard,
            this.pumMainLevel,
            this.pumMainMDX,
            this.pumMainCustom,
            this.pumMainShowSelections,
            this.pumMainBlank1,
            this.pumMainFind,
            this.pumMainBlank2,
            this.pumMainNewCalcMem,
            this.pumMainNewNamedSet,
            this.pumMainEdit,
            this.pumMainDelete,
            this.pumMainBlank3,
            this.pumMainChangeCaption});
            this.pumMain.Popup += new System.EventHandler(this.pumMain_Popup);
            // 
            // pumMainStandard
            // 
            this.pumMainStandard.Index = 0;
            this.pumMainStandard.Text = "Standard Selection";
            // 
            // pumMainLevel
            // 
            this.pumMainLevel.Index = 1;
            this.pumMainLevel.Text = "Level Selection";
            // 
            // pumMainMDX
            // 
            this.pumMainMDX.Index = 2;
            this.pumMainMDX.Text = "MDX Selection";
            this.pumMainMDX.Visible = false;
            this.pumMainMDX.Click += new System.EventHandler(this.pumMainMDX_Click);
            // 
            // pumMainCustom
            // 
            this.pumMainCustom.Index = 3;
            this.pumMainCustom.Text = "Custom Selection";
            // 
            // pumMainShowSelections
            // 
            this.pumMainShowSelections.Index = 4;
            this.pumMainShowSelections.Text = "Show Current Selections";
            this.pumMainShowSelections.Click += new System.EventHandler(this.pumMainShowSelections_Click);
            // 
            // pumMainBlank1
            // 
            this.pumMainBlank1.Index = 5;
            this.pumMainBlank1.Text = "-";
            // 
            // pumMainFind
            // 
            this.pumMainFind.Index = 6;
            this.pumMainFind.Text = "Find";
            this.pumMainFind.Click += new System.EventHandler(this.pumMainFind_Click);
            // 
            // pumMainBlank2
            // 
            this.pumMainBlank2.Index = 7;
            this.pumMainBlank2.Text = "-";
            // 
            // pumMainNewCalcMem
            // 
            this.pumMainNewCalcMem.Index = 8;
            this.pumMainNewCalcMem.Text = "New Calculation";
            this.pumMainNewCalcMem.Click += new System.EventHandler(this.pumMainNewCalcMem_Click);
            // 
            // pumMainNewNamedSet
            // 
            this.pumMainNewNamedSet.Index = 9;
            this.pumMainNewNamedSet.Text = "New Named Set";
            this.pumMainNewNamedSet.Click += new System.EventHandler(this.pumMainNewNamedSet_Click);
            // 
            // pumMainEdit
            // 
            this.pumMainEdit.Index = 10;
            this.pumMainEdit.Text = "Edit";
            this.pumMainEdit.Click += new System.EventHandler(this.pumMainEdit_Click);
            // 
            // pumMainDelete
            // 
            this.pumMainDelete.Index = 11;
            this.pumMainDelete.Text = "Delete";
            this.pumMainDelete.Click += new System.EventHandler(this.pumMainDelete_Click);
            // 
            // pumMainBlank3
            // 
            this.pumMainBlank3.Index = 12;
            this.pumMainBlank3.Text = "-";
            // 
            // pumMainChangeCaption
            // 
            this.pumMainChangeCaption.Index = 13;
            this.pumMainChangeCaption.Text = "Change Member Caption";
            this.pumMainChangeCaption.Click += new System.EventHandler(this.pumMainChangeCaption_Click);
            // 
            // pnlSelections
            // 
            this.pnlSelections.Controls.Add(this.lblCustSel);
            this.pnlSelections.Controls.Add(this.butCloseSelection);
            this.pnlSelections.Controls.Add(this.lblSelectionCaption);
            this.pnlSelections.Controls.Add(this.butShow);
            this.pnlSelections.Controls.Add(this.butDelete);
            this.pnlSelections.Controls.Add(this.lstSelections);
            this.pnlSelections.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlSelections.Location = new System.Drawing.Point(0, 371);
            this.pnlSelections.Name = "pnlSelections";
            this.pnlSelections.Size = new System.Drawing.Size(360, 129);
            this.pnlSelections.TabIndex = 5;
            this.pnlSelections.Resize += new System.EventHandler(this.pnlSelections_Resize);
            // 
            // lblCustSel
            // 
            this.lblCustSel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCustSel.Location = new System.Drawing.Point(0, 97);
            this.lblCustSel.Name = "lblCustSel";
            this.lblCustSel.Size = new System.Drawing.Size(248, 32);
            this.lblCustSel.TabIndex = 8;
            // 
            // butCloseSelection
            // 
            this.butCloseSelection.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.butCloseSelection.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.butCloseSelection.Image = ((System.Drawing.Image)(resources.GetObject("butCloseSelection.Image")));
            this.butCloseSelection.Location = new System.Drawing.Point(344, 0);
            this.butCloseSelection.Name = "butCloseSelection";
            this.butCloseSelection.Size = new System.Drawing.Size(16, 16);
            this.butCloseSelection.TabIndex = 7;
            this.butCloseSelection.Click += new System.EventHandler(this.butCloseSelection_Click);
            // 
            // lblSelectionCaption
            // 
            this.lblSelectionCaption.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblSelectionCaption.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblSelectionCaption.Location = new System.Drawing.Point(0, 0);
            this.lblSelectionCaption.Name = "lblSelectionCaption";
            this.lblSelectionCaption.Size = new System.Drawing.Size(344, 16);
            this.lblSelectionCaption.TabIndex = 6;
            this.lblSelectionCaption.Text = "Current Selections";
            // 
            // butShow
            // 
            this.butShow.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.butShow.Enabled = false;
            this.butShow.Location = new System.Drawing.Point(258, 105);
            this.butShow.Name = "butShow";
            this.butShow.Size = new System.Drawing.Size(50, 23);
            this.butShow.TabIndex = 5;
            this.butShow.Text = "Show";
            this.butShow.Click += new System.EventHandler(this.butShow_Click);
            // 
            // butDelete
            // 
            this.butDelete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.butDelete.Enabled = false;
            this.butDelete.Location = new System.Drawing.Point(308, 105);
            this.butDelete.Name = "butDelete";
            this.butDelete.Size = new System.Drawing.Size(50, 23);
            this.butDelete.TabIndex = 4;
            this.butDelete.Text = "&Delete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // lstSelections
            // 
            this.lstSelections.AllowDrop = true;
            this.lstSelections.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstSelections.CheckBoxes = true;
            this.lstSelections.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colRule});
            this.lstSelections.FullRowSelect = true;
            this.lstSelections.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstSelections.HideSelection = false;
            this.lstSelections.Location = new System.Drawing.Point(0, 16);
            this.lstSelections.Name = "lstSelections";
            this.lstSelections.Size = new System.Drawing.Size(360, 81);
            this.lstSelections.TabIndex = 3;
            this.lstSelections.UseCompatibleStateImageBehavior = false;
            this.lstSelections.View = System.Windows.Forms.View.Details;
            this.lstSelections.SelectedIndexChanged += new System.EventHandler(this.lstSelections_SelectedIndexChanged);
            this.lstSelections.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstSelections_ItemCheck);
            this.lstSelections.DragDrop += new System.Windows.Forms.DragEventHandler(this.lstSelections_DragDrop);
            this.lstSelections.DragEnter += new System.Windows.Forms.DragEventHandler(this.lstSelections_DragEnter);
            this.lstSelections.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lstSelections_ItemDrag);
            // 
            // colRule
            // 
            this.colRule.Text = "Rule";
            this.colRule.Width = 200;
            // 
            // splSelections
            // 
            this.splSelections.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splSelections.Location = new System.Drawing.Point(0, 366);
            this.splSelections.Name = "splSelections";
            this.splSelections.Size = new System.Drawing.Size(360, 5);
            this.splSelections.TabIndex = 6;
            this.splSelections.TabStop = false;
            // 
            // pnlFind
            // 
            this.pnlFind.Controls.Add(this.butLocate);
            this.pnlFind.Controls.Add(this.butAddNamedSet);
            this.pnlFind.Controls.Add(this.chkCase);
            this.pnlFind.Controls.Add(this.lstFind);
            this.pnlFind.Controls.Add(this.butCloseFind);
            this.pnlFind.Controls.Add(this.lblFindCaption);
            this.pnlFind.Controls.Add(this.butAddRule);
            this.pnlFind.Controls.Add(this.butFind);
            this.pnlFind.Controls.Add(this.edtFind);
            this.pnlFind.Controls.Add(this.lblFind);
            this.pnlFind.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlFind.Location = new System.Drawing.Point(0, 174);
            this.pnlFind.Name = "pnlFind";
            this.pnlFind.Size = new System.Drawing.Size(360, 192);
            this.pnlFind.TabIndex = 8;
            this.pnlFind.Resize += new System.EventHandler(this.pnlFind_Resize);
            // 
            // butLocate
            // 
            this.butLocate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.butLocate.Enabled = false;
            this.butLocate.Location = new System.Drawing.Point(123, 146);
            this.butLocate.Name = "butLocate";
            this.butLocate.Size = new System.Drawing.Size(115, 43);
            this.butLocate.TabIndex = 13;
            this.butLocate.Text = "Locate";
            this.butLocate.Click += new System.EventHandler(this.butLocate_Click);
            // 
            // butAddNamedSet
            // 
            this.butAddNamedSet.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.butAddNamedSet.Enabled = false;
            this.butAddNamedSet.Location = new System.Drawing.Point(0, 146);
            this.butAddNamedSet.Name = "butAddNamedSet";
            this.butAddNamedSet.Size = new System.Drawing.Size(115, 43);
            this.butAddNamedSet.TabIndex = 12;
            this.butAddNamedSet.Text = "Add Set";
            this.butAddNamedSet.Click += new System.EventHandler(this.butAddNamedSet_Click);
            // 
            // chkCase
            // 
            this.chkCase.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.chkCase.Location = new System.Drawing.Point(269, 30);
            this.chkCase.Name = "chkCase";
            this.chkCase.Size = new System.Drawing.Size(88, 16);
            this.chkCase.TabIndex = 11;
            this.chkCase.Text = "Ignore Case";
            // 
            // lstFind
            // 
            this.lstFind.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstFind.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colFindMember});
            this.lstFind.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstFind.HideSelection = false;
            this.lstFind.Location = new System.Drawing.Point(0, 52);
            this.lstFind.Name = "lstFind";
            this.lstFind.Size = new System.Drawing.Size(360, 90);
            this.lstFind.SmallImageList = this.imgIcons;
            this.lstFind.TabIndex = 10;
            this.lstFind.UseCompatibleStateImageBehavior = false;
            this.lstFind.View = System.Windows.Forms.View.Details;
            this.lstFind.DoubleClick += new System.EventHandler(this.lstFind_DoubleClick);
            this.lstFind.MouseHover += new System.EventHandler(this.lstFind_MouseHover);
            // 
            // colFindMember
            // 
            this.colFindMember.Text = "Members";
            this.colFindMember.Width = 200;
            // 
            // imgIcons
            // 
            this.imgIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgIcons.ImageStream")));
            this.imgIcons.TransparentColor = System.Drawing.Color.Transparent;
            this.imgIcons.Images.SetKeyName(0, "");
            this.imgIcons.Images.SetKeyName(1, "");
            this.imgIcons.Images.SetKeyName(2, "");
            this.imgIcons.Images.SetKeyName(3, "");
            this.imgIcons.Images.SetKeyName(4, "");
            this.imgIcons.Images.SetKeyName(5, "");
            this.imgIcons.Images.SetKeyName(6, "");
            this.imgIcons.Images.SetKeyName(7, "");
            this.imgIcons.Images.SetKeyName(8, "");
            this.imgIcons.Images.SetKeyName(9, "");
            this.imgIcons.Images.SetKeyName(10, "");
            this.imgIcons.Images.SetKeyName(11, "");
            this.imgIcons.Images.SetKeyName(12, "");
            this.imgIcons.Images.SetKeyName(13, "");
            this.imgIcons.Images.SetKeyName(14, "");
            this.imgIcons.Images.SetKeyName(15, "");
            this.imgIcons.Images.SetKeyName(16, "");
            this.imgIcons.Images.SetKeyName(17, "");
            this.imgIcons.Images.SetKeyName(18, "kpi.bmp");
            this.imgIcons.Images.SetKeyName(19, "measureGroups.bmp");
            this.imgIcons.Images.SetKeyName(20, "");
            this.imgIcons.Images.SetKeyName(21, "");
            this.imgIcons.Images.SetKeyName(22, "CLSDFOLD.ICO");
            this.imgIcons.Images.SetKeyName(23, "OPENFOLD.ICO");
            // 
            // butCloseFind
            // 
            this.butCloseFind.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.butCloseFind.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.butCloseFind.Image = ((System.Drawing.Image)(resources.GetObject("butCloseFind.Image")));
            this.butCloseFind.Location = new System.Drawing.Point(344, 4);
            this.butCloseFind.Name = "butCloseFind";
            this.butCloseFind.Size = new System.Drawing.Size(16, 16);
            this.butCloseFind.TabIndex = 9;
            this.butCloseFind.Click += new System.EventHandler(this.butCloseFind_Click);
            // 
            // lblFindCaption
            // 
            this.lblFindCaption.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFindCaption.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblFindCaption.Location = new System.Drawing.Point(0, 0);
            this.lblFindCaption.Name = "lblFindCaption";
            this.lblFindCaption.Size = new System.Drawing.Size(344, 20);
            this.lblFindCaption.TabIndex = 8;
            this.lblFindCaption.Text = "Find Members (Use * for wildcard)";
            // 
            // butAddRule
            // 
            this.butAddRule.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.butAddRule.Location = new System.Drawing.Point(245, 146);
            this.butAddRule.Name = "butAddRule";
            this.butAddRule.Size = new System.Drawing.Size(115, 43);
            this.butAddRule.TabIndex = 4;
            this.butAddRule.Text = "Add Selection";
            this.butAddRule.Click += new System.EventHandler(this.butAddRule_Click);
            // 
            // butFind
            // 
            this.butFind.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.butFind.Location = new System.Drawing.Point(234, 28);
            this.butFind.Name = "butFind";
            this.butFind.Size = new System.Drawing.Size(32, 20);
            this.butFind.TabIndex = 3;
            this.butFind.Text = "GO";
            this.butFind.Click += new System.EventHandler(this.butFind_Click);
            // 
            // edtFind
            // 
            this.edtFind.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.edtFind.Location = new System.Drawing.Point(40, 28);
            this.edtFind.Name = "edtFind";
            this.edtFind.Size = new System.Drawing.Size(194, 18);
            this.edtFind.TabIndex = 2;
            this.edtFind.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.edtFind_KeyPress);
            // 
            // lblFind
            // 
            this.lblFind.Location = new System.Drawing.Point(8, 28);
            this.lblFind.Name = "lblFind";
            this.lblFind.Size = new System.Drawing.Size(32, 16);
            this.lblFind.TabIndex = 1;
            this.lblFind.Text = "Find:";
            // 
            // splFind
            // 
            this.splFind.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splFind.Location = new System.Drawing.Point(0, 169);
            this.splFind.Name = "splFind";
            this.splFind.Size = new System.Drawing.Size(360, 5);
            this.splFind.TabIndex = 9;
            this.splFind.TabStop = false;
            // 
            // trvMembers
            // 
            this.trvMembers.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.trvMembers.BackColor = System.Drawing.SystemColors.Window;
            this.trvMembers.ContextMenu = this.pumMain;
            this.trvMembers.ImageIndex = 0;
            this.trvMembers.ImageList = this.imgIcons;
            this.trvMembers.Location = new System.Drawing.Point(0, 24);
            this.trvMembers.multiSelect = false;
            this.trvMembers.Name = "trvMembers";
            this.trvMembers.orderEnabled = true;
            this.trvMembers.SelectedImageIndex = 0;
            this.trvMembers.SelectedNodes = ((System.Collections.ArrayList)(resources.GetObject("trvMembers.SelectedNodes")));
            this.trvMembers.Size = new System.Drawing.Size(360, 121);
            this.trvMembers.TabIndex = 10;
            this.trvMembers.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.trvMembers_AfterCollapse);
            this.trvMembers.DoubleClick += new System.EventHandler(this.trvMembers_DoubleClick);
            this.trvMembers.MouseUp += new System.Windows.Forms.MouseEventHandler(this.trvMembers_MouseUp);
            this.trvMembers.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.trvMembers_AfterSelect);
            this.trvMembers.MouseDown += new System.Windows.Forms.MouseEventHandler(this.trvMembers_MouseDown);
            this.trvMembers.KeyDown += new System.Windows.Forms.KeyEventHandler(this.trvMembers_KeyDown);
            this.trvMembers.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.trvMembers_AfterExpand);
            this.trvMembers.MouseLeave += new System.EventHandler(this.trvMembers_MouseLeave);
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.tableLayoutPanel1);
            this.pnlTop.Controls.Add(this.lblAsymetric);
            this.pnlTop.Controls.Add(this.chkHier);
            this.pnlTop.Controls.Add(this.trvMembers);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(360, 169);
            this.pnlTop.TabIndex = 11;
            // 
            // lblAsymetric
            // 
            this.lblAsymetric.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblAsymetric.Location = new System.Drawing.Point(0, 147);
            this.lblAsymetric.Name = "lblAsymetric";
            this.lblAsymetric.Size = new System.Drawing.Size(238, 24);
            this.lblAsymetric.TabIndex = 14;
            // 
            // chkHier
            // 
            this.chkHier.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.chkHier.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.chkHier.Location = new System.Drawing.Point(234, 145);
            this.chkHier.Name = "chkHier";
            this.chkHier.Size = new System.Drawing.Size(126, 26);
            this.chkHier.TabIndex = 13;
            this.chkHier.Text = "Maintain Hierarchy";
            this.chkHier.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.chkHier.CheckedChanged += new System.EventHandler(this.chkHier_CheckedChanged);
            // 
            // cmbProperties
            // 
            this.cmbProperties.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbProperties.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbProperties.Location = new System.Drawing.Point(163, 3);
            this.cmbProperties.Name = "cmbProperties";
            this.cmbProperties.Size = new System.Drawing.Size(194, 20);
            this.cmbProperties.TabIndex = 12;
            this.cmbProperties.SelectedIndexChanged += new System.EventHandler(this.cmbProperties_SelectedIndexChanged);
            // 
            // tmrWarn
            // 
            this.tmrWarn.Interval = 500;
            this.tmrWarn.Tick += new System.EventHandler(this.tmrWarn_Tick);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.72222F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.27778F));
            this.tableLayoutPanel1.Controls.Add(this.cmbProperties, 1, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(360, 27);
            this.tableLayoutPanel1.TabIndex = 15;
            // 
            // IADimensionTree
            // 
            this.Controls.Add(this.pnlTop);
            this.Controls.Add(this.splFind);
            this.Controls.Add(this.pnlFind);
            this.Controls.Add(this.splSelections);
            this.Controls.Add(this.pnlSelections);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "IADimensionTree";
            this.Size = new System.Drawing.Size(360, 500);
            this.Load += new System.EventHandler(this.IADimensionTree_Load);
            this.pnlSelections.ResumeLayout(false);
            this.pnlFind.ResumeLayout(false);
            this.pnlFind.PerformLayout();
            this.pnlTop.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion



		private void lstFind_MouseHover(object sender, System.EventArgs e)
		{
		
		}

		/// <summary>
		/// Passes each control's current text through TerminologyManager and writes the result
		/// back; buttons use the ADDMEMBER text type, while labels, columns, checkboxes and menu
		/// items use LABEL.
		/// </summary>
		private void TranslateTexts()
		{
			this.butFind.Text = TerminologyManager._MSG_(TerminologyManager.TextType.ADDMEMBER,this.butFind.Text);
			this.butAddRule.Text = TerminologyManager._MSG_(TerminologyManager.TextType.ADDMEMBER,this.butAddRule.Text);
			this.butAddNamedSet.Text = TerminologyManager._MSG_(TerminologyManager.TextType.ADDMEMBER,this.butAddNamedSet.Text);
			this.butLocate.Text = TerminologyManager._MSG_(TerminologyManager.TextType.ADDMEMBER,this.butLocate.Text);
			this.butDelete.Text = TerminologyManager._MSG_(TerminologyManager.TextType.ADDMEMBER,this.butDelete.Text);
			this.butShow.Text = TerminologyManager._MSG_(TerminologyManager.TextType.ADDMEMBER,this.butShow.Text);
			
			this.chkHier.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.chkHier.Text);
			this.lblFind.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.lblFind.Text);
			this.lblFindCaption.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.lblFindCaption.Text);
			this.lblSelectionCaption.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.lblSelectionCaption.Text);

			this.colFindMember.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.colFindMember.Text);
			this.colRule.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.colRule.Text);
			this.chkCase.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.chkCase.Text);

			this.pumMainChangeCaption.Text =  TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainChangeCaption.Text);
			this.pumMainDelete.Text =  TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainDelete.Text);
			this.pumMainEdit.Text =  TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainEdit.Text);
			this.pumMainNewNamedSet.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainNewNamedSet.Text);
			this.pumMainNewCalcMem.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainNewCalcMem.Text);
			this.pumMainFind.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainFind.Text);
			this.pumMainBlank1.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainBlank1.Text);
			this.pumMainBlank2.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainBlank2.Text);
			this.pumMainShowSelections.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainShowSelections.Text);
			this.pumMainCustom.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainCustom.Text);
			this.pumMainMDX.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainMDX.Text);
			this.pumMainLevel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainLevel.Text);
			this.pumMainStandard.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,this.pumMainStandard.Text);
		}

		/// <summary>
		/// Recurses into each child before disposing it, so the deepest controls are disposed
		/// first; a null or already disposed container returns at once.
		/// </summary>
		private void RecursiveDispose(Control container)
		{
			if (container == null || container.IsDisposed == true)
			{
				return;
			}
			if (container.Controls == null)
			{
				return;
			}
			for (int i = 0; i < container.Controls.Count; i++)
			{
				Control ctrl = container.Controls[i];
				RecursiveDispose(ctrl);
				ctrl.Dispose();
			}
		}

		#region Properties - Method Section

		public bool TreeEnabled
		{
			get
			{
				return this.trvMembers.Enabled;
			}
			set
			{
				this.trvMembers.Enabled = value;
			}
		}

		/// <summary>
		/// True only when a selection is bound, it has at least one member set, and its current
		/// MemberSet is flagged as a tuple.
		/// </summary>
		public bool isAsymetricMDXinUse()
		{
			if (this.p_theDimSel != null)
			{
				if (this.p_theDimSel.MemberSets.Count > 0)
				{
					if (this.p_theDimSel.MemberSet.Tuple == true)
					{
						return true;
					}
					else
					{
						return false;
					}
				}
				else
				{
					return false;
				}
			}
			else
			{
				return false;
			}
		}

		public void showAsymetricStatus()
		{
			if (isAsymetricMDXinUse())
			{
				this.lblAsymetric.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"Asymmetric MDX in use");
			}
			else
			{
				this.lblAsymetric.Text = "";
			}
		}

		/// <summary>
		/// Binds the control to one dimension selection of the axis and draws its tree. Returns
		/// true in every path, including the early return below, which leaves the current tree
		/// untouched.
		/// </summary>
		public bool connect(IAEngine.IAUserCommand.IAAxis anAxis, string dimName)
		{
			IAEngine.IAUserSession.IAMember aMember;
			object retObj;
			IAEngine.IAUserSession.IACalcMember aCalcMember;
			IAEngine.IAUserSession.IALevel aLev;
			IAEngine.IAUserSession.IAHierarchy bHier;
			
			// A bound selection whose axis has no asymmetric MDX is kept as is, so disconnect must
			// run first before the control can switch to another dimension.
			if (this.p_theDimSel != null)
			{
				if (p_theDimSel.Axis.isAsymetricMDXinUse() == false)
				{
					IAEngine.IADebug.WriteLine("Dimensiontree already loaded for {0}",p_theDimSel.Name);
					return true;
				}
			}
			this.p_theDimName = dimName;
			this.p_theAxis = anAxis;
			this.p_theDimSel = anAxis.DimSelections[dimName];
			// Fresh lists and an empty tree, so nodes from the previous binding can't be found by
			// getMembersNode or reused by drawMembers.
			p_expandList  = new ArrayList();
			p_memberNodeList = new ArrayList();
			trvMembers.Nodes.Clear();
			calcMemNod = null;
			lstSelections.Items.Clear();

			// The measures dimension on the rows axis is limited to single selection; the
			// allowMultiSelect setter applies the same rule.
			if (this.p_theDimSel.Dimension.Name == p_theAxis.Session.Measures[0].Dimension.Name && this.p_theDimSel.OnAxis == IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS)
			{
				this.allowMultiSelect = false;
			}
			
			if (redrawSelectionRules)
			{
				redrawSelectionRules = false;
				showDimensionSelections();
			}
				
			// The kind of object the member set reports from its side picks the drawing path: a
			// level, member or known calculated member leads to setHierarchy, using the
			// selection's own hierarchy when the object has none; a set leads to a plain redraw
			// under asymmetric MDX.
			if (this.p_theDimSel.MemberSet != null)
			{
				// A selection not in the query whose set has no first member is force-reduced
				// before the side object is read.
				if (this.p_theDimSel.isInQuery == false && this.p_theDimSel.MemberSet[0] == null)
				{
					this.p_theDimSel.ForceReduceToFirstMember();
				}
				retObj = this.p_theDimSel.MemberSet.GetMemberFromSide();
				if (retObj != null)
				{
					if (retObj.GetType() == typeof(IAEngine.IAUserSession.IALevel))
					{
						aLev = (IAEngine.IAUserSession.IALevel)retObj;
							bHier = aLev.Hierarchy;
						if (bHier == null )
						{
							bHier = this.p_theDimSel.Hierarchy;
						}
						setHierarchy(bHier);
					}
					if (retObj.GetType() == typeof(IAEngine.IAUserSession.IAMember) ||
						retObj.GetType() == typeof(IAEngine.IAUserSession.IAIconMember))
					{
						aMember = (IAEngine.IAUserSession.IAMember)retObj;
						if (aMember != null)
						{
							bHier = aMember.Hierarchy;
							if (bHier == null)
							{
								bHier = this.p_theDimSel.Hierarchy;
							}
							setHierarchy(bHier);
						}
						else
						{
							this.p_theDimSel.ReduceToFirstMember();
							drawMembers(true);
						}
					}
					if (retObj.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
					{
						aCalcMember = p_theDimSel.Session.CalcMembers[((IAEngine.IAUserSession.IACalcMember)retObj).UniqueName];
						if (aCalcMember != null)
						{
							bHier = this.p_theDimSel.Hierarchy;
							setHierarchy(bHier);
						}
						else
						{
							// An unknown calculated member resets the set to its first member and
							// draws without resetting the tree.
							this.p_theDimSel.ReduceToFirstMember();
							drawMembers(true);
						}
					}
					if (retObj.GetType() == typeof(IAEngine.IAUserSession.IAMemberSet))
					{
						bHier = this.p_theDimSel.Hierarchy;
						if (this.isAsymetricMDXinUse())
						{
							drawMembers(true);
						}
						else
						{
							setHierarchy(bHier);
						}
					}
				}
				else if (this.p_theDimSel.IsTuple == false)
				{
					// With no side object on a non-tuple selection, an empty set outside the query
					// is force-reduced and drawn without hierarchies; otherwise an empty set is
					// reduced and members are drawn.
					if (this.p_theDimSel.isInQuery == false && this.p_theDimSel.MemberSet[0] == null)
					{
						this.p_theDimSel.ForceReduceToFirstMember();
						drawMembers(false);
					}
					else
					{
						if (this.p_theDimSel.MemberSet.HasContent == false)
						{
							this.p_theDimSel.ReduceToFirstMember();
						}
						drawMembers(true);
					}
				}
				else if (this.isAsymetricMDXinUse())
				{
					drawMembers(true);
				}
			}
			else if (this.p_theDimSel.MemberSets != null && this.p_theDimSel.MemberSets.Count > 0)
			{
				// With no current MemberSet, the first entry of MemberSets decides the hierarchy
				// through its first member, but only when that set has content.
				if (this.p_theDimSel.MemberSets[0] == null)
				{
					this.p_theDimSel.ForceReduceToFirstMember();
				}
				if (this.p_theDimSel.MemberSets[0].HasContent == true)
				{
					bHier = this.p_theDimSel.MemberSets[0][0].Hierarchy;
					setHierarchy(bHier);
				}
			}
			hierarchiesVisible = true;
			// The rule list is shown only when the control is visible and rules exist.
			if (this.Visible == true && this.p_theDimSel.DimSelectionRules.Count > 0)
			{
				showDimensionSelections();
			}
			
			// When the value changes this raises chkHier_CheckedChanged, which writes the same
			// flag back and sets the tree's ordering mode.
			this.chkHier.Checked = this.p_theDimSel.Hierarchize;
			return true;
		}

		public System.Drawing.Color dimensionColour
		{
			set
			{
				this.trvMembers.ForeColor = value;
			}
		}

		/// <summary>
		/// Reads false and ignores any value written.
		/// </summary>
		public bool disableSlicing
		{
			get
			{
				return false;
			}
			set
			{
			}

		}
		/// <summary>
		/// Reads false and ignores any value written.
		/// </summary>
		public bool selectDescendants
		{
			get 
			{
				return false;
			}
			set 
			{
			}

		}


		public void myDispose()
		{
			this.Dispose(true);
		}


		/// <summary>
		/// Clears the tree and drops the bound state, so the next connect call rebuilds instead of
		/// returning early. Event subscribers stay attached.
		/// </summary>
		public void disconnect()
		{
			this.trvMembers.BeginUpdate();
			this.trvMembers.Nodes.Clear();
			this.trvMembers.EndUpdate();
			if (this.p_expandList != null)
			{
				this.p_expandList.Clear();
				this.p_expandList = null;
			}
			if (this.p_memberNodeList != null)
			{
				this.p_memberNodeList.Clear();
				this.p_memberNodeList = null;
			}
			if (this.dragItems != null)
			{
				this.dragItems.Clear();
				this.dragItems = null;
			}
			p_theDimName = "";
			this.p_theDimSel = null;
			this.p_theAxis = null;
			this.calcMemNod = null;
		}


		public IAEngine.IAUserCommand.IAAxis theAxis
		{
			get
			{
				return this.p_theAxis;
			}
			set
			{
				this.p_theAxis = value;
			}
		}

		/// <summary>
		/// Writes through to the tree's multiSelect. With no bound selection the value is taken as
		/// given; for the measures dimension the value is ignored and set from the axis, false on
		/// rows and true elsewhere.
		/// </summary>
		public bool allowMultiSelect
		{
			get
			{
				return this.p_allowMultiSelect;
			}
			set
			{
				if (this.p_theDimSel == null)
				{
					this.trvMembers.multiSelect = value;
					this.p_allowMultiSelect = value;
					return;
				}

				if (this.p_theDimSel.Dimension.Name == this.p_theAxis.Session.Measures[0].Dimension.Name)
				{
					if (this.p_theDimSel.OnAxis == IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS)
					{
						this.trvMembers.multiSelect = false;
						this.p_allowMultiSelect = false;
					}
					else
					{
						this.trvMembers.multiSelect = true;
						this.p_allowMultiSelect = true;
					}
				}
				else
				{
					this.trvMembers.multiSelect = value;
					this.p_allowMultiSelect = value;
				}
			}
		}

		public string theDimensionName
		{
			get
			{
				return this.p_theDimName;
			}
			set
			{
				this.p_theDimName = value;
			}
		}


		#endregion Properties

		#region Functional Methods


		/// <summary>
		/// Brings the tree in line with the selection's current member set: expands ancestor nodes
		/// of each member and selects the nodes found for the members.
		/// </summary>
		public void showCurrentSelections()
		{
			int i;
			IAEngine.IAUserSession.IAMember aMem;
			TreeNode aTreeNode = null;
			this.Cursor = Cursors.WaitCursor;
			this.SuspendLayout();
			
			
			trvMembers.BeginUpdate();
			ArrayList aList;
			ArrayList selectedList = new ArrayList();
			
			if (this.p_theDimSel != null)
			{
				int j;
				IAEngine.IAUserSession.IAMemberSet aSet = this.p_theDimSel.MemberSet;
				for (j = 0; j < aSet.Count; j++)
				{
					aMem = this.p_theDimSel.MemberSet[j];
					// Members with no ascendant list are skipped entirely, so they are neither
					// expanded to nor selected.
					aList = aMem.GetAscendants();
					if (aList != null)
					{
						// Find by key only matches nodes added with a key, such as calculated
						// members and measures keyed by UniqueName; a calculated member not found
						// that way is matched by caption among the nodes already selected.
						TreeNode[] foundNodes = trvMembers.Nodes.Find(aMem.UniqueName,true);
						if (foundNodes.Length > 0)
						{
							aTreeNode = foundNodes[0];
						}
						else if (aMem.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
						{
							for (int  k=0;k<this.trvMembers.SelectedNodes.Count;k++)
							{
								TreeNode aNode = (TreeNode)this.trvMembers.SelectedNodes[k];
								if (aNode.Text == aMem.Caption)
								{
									aTreeNode = aNode;
									break;
								}
							}
						}

						if (aTreeNode != null && aTreeNode.Parent != null)
						{
							aTreeNode.Parent.Expand();
						}
						// Runs from the last ascendant down to index 1, index 0 untouched. Each
						// node not yet expanded is expanded and also passed to
						// trvMembers_AfterExpand, whose p_expandList check keeps children from
						// being fetched twice.
						for (i=aList.Count-1;i>0;i--)
						{
							aMem = (IAEngine.IAUserSession.IAMember)aList[i];
							aTreeNode = getMembersNode(aMem);
							if (aTreeNode != null && aTreeNode.IsExpanded == false)
							{
								aTreeNode.Expand();
								TreeViewEventArgs evt = new TreeViewEventArgs(aTreeNode);
								trvMembers_AfterExpand(null,evt);								
							}
						}
						aTreeNode = getMembersNode(this.p_theDimSel.MemberSet[j]);
						if (aTreeNode != null)
						{
							selectedList.Add(aTreeNode);
						}
					}
				}
			}
			// An empty result leaves the tree's selection as it was instead of clearing it.
			if (selectedList.Count > 0)
				this.trvMembers.SelectedNodes = selectedList;
			this.trvMembers.EndUpdate();
			this.ResumeLayout();
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Refills the rule list from DimSelectionRules with loadingList held, so setting Checked
		/// on each item does not toggle the rule through lstSelections_ItemCheck. The panel and
		/// splitter show only when there is at least one rule.
		/// </summary>
		public void showDimensionSelections()
		{
			this.loadingList = true;
			int i;
			lstSelections.Items.Clear();
			IAEngine.IAUserCommand.IADimRules aRules;
			if (p_theDimSel != null)
				aRules = this.p_theDimSel.DimSelectionRules;
			else
				aRules = null;
			if (aRules != null)
			{
				if (aRules.Count > 0)
				{
					this.pnlSelections.Visible = true;
					this.splSelections.Visible = true;
					for (i=0;i<aRules.Count;i++)
					{
						ListViewItem anItem;
						IAEngine.IAUserCommand.IADimRule aRule = aRules[i];
					
						anItem = lstSelections.Items.Add(aRule.Description);
						anItem.Checked = aRule.Enabled;
						anItem.Tag = aRule;
					}
					this.createMergedMemberSet();
				}
				else
				{
					this.pnlSelections.Visible = false;
					this.splSelections.Visible = false;
				}
			}
			else
			{
				this.pnlSelections.Visible = false;
				this.splSelections.Visible = false;
			}
			this.loadingList = false;
		}

		/// <summary>
		/// The value is written to Enabled as is: true enables the tree with the window colour,
		/// false disables it with the control colour.
		/// </summary>
		public bool makeDisabled
		{
			set
			{
				this.trvMembers.Enabled = value;
				if (value == true)
				{
					this.trvMembers.BackColor = Color.FromKnownColor(KnownColor.Window);
				}
				else
				{
					this.trvMembers.BackColor = Color.FromKnownColor(KnownColor.Control);
				}
				this.trvMembers.Refresh();
			}
		}

		/// <summary>
		/// With no rules the tree selection is synced to the member set; with rules the rule list
		/// is redrawn instead. The custom-selection hint is refreshed either way.
		/// </summary>
		public void showSelections()
		{
			if (this.p_theDimSel.DimSelectionRules.Count == 0)
			{
				showCurrentSelections();
			}
			else
			{
				showDimensionSelections();
			}
			showCustomSelectionStatus();
		}
		public void highlightFirstMember()
		{
			this.trvMembers.Focus();
			if (this.trvMembers.Nodes.Count > 0)
			{
				TreeNode aNode = this.trvMembers.Nodes[0];
				ArrayList aList = new ArrayList();
				aList.Add(aNode);
				this.trvMembers.SelectedNodes = aList;
			}
		}
		/// <summary>
		/// Hiding the hierarchy checkbox and asymmetric label gives their 24-pixel strip to the
		/// tree; showing them takes it back.
		/// </summary>
		public bool suppressHierarchy
		{
			set
			{
				this.p_suppHier = value;
				if (value == true)
				{
					this.trvMembers.Height = pnlTop.Height - this.trvMembers.Top;
					this.chkHier.Visible = false;
					this.lblAsymetric.Visible = false;
				}
				else
				{
					this.trvMembers.Height = pnlTop.Height - this.trvMembers.Top - 24;
					this.chkHier.Visible = true;
					this.lblAsymetric.Visible = true;
				}
			}
			get
			{
				return this.p_suppHier;
			}
		}

		#endregion Functional Methods

		#region Visible Methods

		/// <summary>
		/// Rebuilds the context menu each time it opens, from the registry menu switch, the
		/// multi-select mode and the types of the selected nodes.
		/// </summary>
		private void pumMain_Popup(object sender, System.EventArgs e)
		{
			TreeNode aNode;
			int levNo;
			IAEngine.IAUserSession.IALevel aLev;
			MenuItem aMenuItem;
			IAEngine.IAUserSession.IAMember aMem;
			int i;
			bool sameLevels;
			RegistryKey theKey;
			Assembly aAssembly;
			string fileName;
			System.Type[] types;
			string capt = "";
			IAEngine.IAUserSession.IANamedSet aSet;

			bool DDLOn = true;
			IAEngine.IAUserSession.IACalcMember aCalcMem;

			// A "Menus" value of false switches to a reduced fixed menu; a missing key or value
			// keeps the full logic.
			RegistryKey superKey;
			superKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\BridaTix\\Excel Edition\\4.0");
			if (superKey != null)
			{
				DDLOn = Convert.ToBoolean(superKey.GetValue("Menus",true));
			}
			this.pumMainChangeCaption.Visible = false;
			
			if (DDLOn == true)
			{

				// No selection, or hideMenu, hides the selection and editing entries and returns
				// before any submenu is built, leaving earlier enabled states in place.
				if (this.trvMembers.SelectedNodes.Count == 0 || this.hideMenu == true)
				{
					pumMainStandard.Visible = false;
					pumMainLevel.Visible = false;
					pumMainCustom.Visible = false;
					pumMainShowSelections.Visible = false;
					pumMainBlank1.Visible = false;
					pumMainFind.Visible = false;
					pumMainBlank2.Visible = false;
					pumMainNewCalcMem.Visible = false;
					pumMainNewNamedSet.Visible = false;
					pumMainEdit.Visible = false;
					pumMainDelete.Visible = false;
					return;
				}
				else
				{
					this.Cursor = Cursors.WaitCursor;
					// In multi-select mode all entries show; single-select mode hides the
					// rule-building entries and New Named Set but keeps Find, New Calculation,
					// Edit and Delete.
					if (this.p_allowMultiSelect == true)
					{
						pumMainStandard.Visible = true;
						pumMainLevel.Visible = true;
						pumMainCustom.Visible = true;
						pumMainShowSelections.Visible = true;
						pumMainBlank1.Visible = true;
						pumMainFind.Visible = true;
						pumMainBlank2.Visible = true;
						pumMainNewCalcMem.Visible = true;
						pumMainNewNamedSet.Visible = true;
						pumMainEdit.Visible = true;
						pumMainDelete.Visible = true;
					}
					else
					{
						pumMainStandard.Visible = false;
						pumMainLevel.Visible = false;
						pumMainCustom.Visible = false;
						pumMainShowSelections.Visible = false;
						pumMainBlank1.Visible = false;
						pumMainFind.Visible = true;
						pumMainBlank2.Visible = true;
						pumMainNewCalcMem.Visible = true;
						pumMainNewNamedSet.Visible = false;
						pumMainEdit.Visible = true;
						pumMainDelete.Visible = true;
					}
				}
			}
			else
			{
				pumMainStandard.Visible = true;
				pumMainLevel.Visible = true;
				pumMainCustom.Visible = false;
				pumMainShowSelections.Visible = true;
				pumMainBlank1.Visible = true;
				pumMainFind.Visible = true;
				pumMainBlank2.Visible = false;
				pumMainNewCalcMem.Visible = false;
				pumMainNewNamedSet.Visible = false;
				pumMainEdit.Visible = false;
				pumMainDelete.Visible = false;
			}

			// Submenus are cleared and rebuilt on each popup, so handlers attached to earlier
			// items don't pile up.
			if (this.p_allowMultiSelect == true)
			{
				if (this.pnlSelections.Visible == false)
				{
					pumMainShowSelections.Enabled = true;
				}
				else
				{
					pumMainShowSelections.Enabled = false;
				}
				if (this.pnlFind.Visible == false)
				{
					pumMainFind.Enabled = true;
				}
				else
				{
					pumMainFind.Enabled = false;
				}
					
				this.pumMainStandard.MenuItems.Clear();
				// Several real members get generic Children, Descendants and Leaves items. A
				// single plain member gets captioned items only when a level exists below it: on
				// level 1 of a 3-level hierarchy 1 + 1 < 3 holds, on level 2 it doesn't.
				if (this.trvMembers.SelectedNodes.Count > 1)
				{
					if (onlyRealMembersSelected())
					{
						aMenuItem = new MenuItem();            
						aMenuItem.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Children of Selection");
						aMenuItem.Click +=new System.EventHandler(this.pumMainChildren_Click);
						this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);
						aMenuItem = new MenuItem();            
						aMenuItem.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Descendants of Selection");
						aMenuItem.Click +=new System.EventHandler(this.pumMainDescendants_Click);
						this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);
						aMenuItem = new MenuItem();            
						aMenuItem.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Leaves of Selection");
						aMenuItem.Click +=new System.EventHandler(this.pumMainLeaves_Click);
						this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);
					}
				}
				else if (this.trvMembers.SelectedNodes.Count == 1  && onlyRealMembersSelected())
				{
					aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
					{
						aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
						pumMainChangeCaption.Visible = true;
						pumMainChangeCaption.Enabled = true;
						pumMainStandard.Enabled = true;
						if (aMem.LevelNumber + 1 < aMem.Hierarchy.Levels.Count)
						{
							aMenuItem = new MenuItem();            
							aMenuItem.Text = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Children of {0}"),aNode.Text);
							aMenuItem.Click +=new System.EventHandler(this.pumMainChildren_Click);
							this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);
							aMenuItem = new MenuItem();            
							aMenuItem.Text = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Descendants of {0}"),aNode.Text);
							aMenuItem.Click +=new System.EventHandler(this.pumMainDescendants_Click);
							this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);
							aMenuItem = new MenuItem();            
							aMenuItem.Text = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Leaves of {0}"),aNode.Text);
							aMenuItem.Click +=new System.EventHandler(this.pumMainLeaves_Click);
							this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);
						}
					}
					else
					{
						pumMainStandard.Enabled = false;
					}
					aNode = null;
				}

				aMenuItem = new MenuItem();            
				aMenuItem.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Selected Item(s) Only");
				aMenuItem.Click +=new System.EventHandler(this.pumMainMemberOnly_Click);
				this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);

				aMenuItem = new MenuItem();            
				aMenuItem.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Property Selection");
				aMenuItem.Click +=new System.EventHandler(this.pumMainPropertySelection_Click);
				this.pumMainStandard.MenuItems.Add(this.pumMainStandard.MenuItems.Count,aMenuItem);

				// levNo is reused here to count user properties over all levels of the bound
				// hierarchy; Property Selection is disabled when the count is 0.
				levNo = 0;
				for (i=0;i<p_theDimSel.Hierarchy.Levels.Count;i++)
				{
					levNo +=p_theDimSel.Hierarchy.Levels[i].UserProperties.Count;
				}
				if (levNo == 0)
				{
					aMenuItem.Enabled = false;
				}
				else
				{
					aMenuItem.Enabled = true;
				}

				this.pumMainLevel.MenuItems.Clear();
				if (onlyRealMembersSelected())
				{
					this.pumMainLevel.Enabled = true;
					// For several selected nodes the Level submenu is enabled only when all are
					// plain members on the same level; it then lists each deeper level.
					if (this.trvMembers.SelectedNodes.Count > 1)
					{
						sameLevels = true;
						aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
						if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
						{
							aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
							levNo = aMem.LevelNumber;
							for (i=1;i<this.trvMembers.SelectedNodes.Count;i++)
							{
								aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
								if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
								{
									aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
									if (aMem.LevelNumber != levNo)
									{
										sameLevels = false;
										break;
									}
									levNo = aMem.LevelNumber;
								}
								else
								{
									sameLevels = false;
								}
								aNode = null;
							}
							if (sameLevels)
							{
								this.pumMainLevel.Enabled = true;
								// Members on level 1 of a 4-level hierarchy get entries for levels
								// 2 and 3 at submenu indices 0 and 1; pumMainLevel_Click maps the
								// index back to level LevelNumber + Index + 1.
								for (i = aMem.LevelNumber + 1;i < aMem.Hierarchy.Levels.Count;i++)
								{
									aLev = aMem.Hierarchy.Levels[i];
									aMenuItem = new MenuItem();            
									aMenuItem.Text = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Descendants of Selection at {0} Level"),aLev.Caption);
									aMenuItem.Click +=new System.EventHandler(this.pumMainLevel_Click);
									this.pumMainLevel.MenuItems.Add(aMenuItem);
									if (i >= aMem.LevelNumber + 1)
									{
										aMenuItem.Enabled = true;
									}
									else
									{
										aMenuItem.Enabled = false;
									}
								}
							}
							else
							{
								this.pumMainLevel.Enabled = false;
							}
						}
						else
						{
							this.pumMainLevel.Enabled = false;
						}
						aNode = null;
					}
					else
					{
						aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
						if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
						{
							this.pumMainLevel.Enabled = true;
							aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
							for (i = aMem.LevelNumber + 1;i < aMem.Hierarchy.Levels.Count;i++)
							{
								aLev = aMem.Hierarchy.Levels[i];
								aMenuItem = new MenuItem();            
								aMenuItem.Text = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Descendants of {0} at {1} Level"),aMem.Caption,aLev.Caption);
								aMenuItem.Click +=new System.EventHandler(this.pumMainLevel_Click);
								this.pumMainLevel.MenuItems.Add(aMenuItem);
								if (i >= aMem.LevelNumber + 1)
								{
									aMenuItem.Enabled = true;
								}
								else
								{
									aMenuItem.Enabled = false;
								}
							}
							// A member on the deepest level has no level below it, so the submenu
							// is disabled.
							if (aMem.LevelNumber + 1 == aMem.Hierarchy.Levels.Count)
							{
								this.pumMainLevel.Enabled = false;
							}
						}
						else
						{
							this.pumMainLevel.Enabled = false;
						}
						aNode = null;
					}
				}
				else
				{
					this.pumMainLevel.Enabled = false;
				}

				// Custom entries come from IASel*.dll assemblies in the Addins folder under the
				// ApplicationDir registry value. Each exported type is created through its
				// constructor and must expose a "caption" field, which becomes the item text. Any
				// failure while loading an assembly or reading a type is swallowed, so only that
				// entry is lost.
				this.pumMainCustom.MenuItems.Clear();
				this.pumMainCustom.Enabled = false;
				if (this.trvMembers.SelectedNodes.Count > 0)
				{
					theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\BridaTix\\Excel Edition\\4.0");
					if (theKey != null)
					{
						fileName = (string)theKey.GetValue("ApplicationDir");
						if (fileName != null && fileName != "")
						{
							if (fileName.EndsWith("\\") == false)
							{
								fileName = fileName + "\\";
							}
							fileName = fileName + "Addins\\";
							if (Directory.Exists(fileName))
							{
								string [] fileNames = Directory.GetFiles(fileName,"IASel*.dll");
								foreach (string a in fileNames)
								{
									//Load the Assembly from the full dllname path
									try
									{
										aAssembly = Assembly.LoadFile(a);
										types =  aAssembly.GetExportedTypes();
										foreach (System.Type aObj in types)
										{
											const BindingFlags l_flags = BindingFlags.DeclaredOnly|BindingFlags.Instance|BindingFlags.Public | BindingFlags.NonPublic;

											// get the Object
											object l_object = aObj.InvokeMember("", l_flags | BindingFlags.CreateInstance, null, null, null);
											if (l_object != null)
											{
												try
												{
													capt = (string) aObj.InvokeMember("caption", l_flags | BindingFlags.GetField,null, l_object , null);
													aMenuItem = new MenuItem();
													aMenuItem.Text = capt;
													aMenuItem.Click +=new System.EventHandler(this.pumMainCustom_Click);
													// Each item is inserted at position 0, so entries
													// appear in reverse discovery order.
													this.pumMainCustom.MenuItems.Add(0,aMenuItem);
													this.pumMainCustom.Enabled = true;
												}
												catch
												{
												}
											}
										}
									}	
									catch
									{
									}
								}
							}
						}
					}
				}

				this.Cursor = Cursors.Default;
			}
			// Edit and Delete are enabled only for one selected named set or calculated member of
			// non-global scope. Placeholder, measure group and display folder nodes also disable
			// New Calculation and New Named Set.
			if (this.trvMembers.SelectedNodes.Count == 1)
			{
				aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
					pumMainNewCalcMem.Enabled = true;
					pumMainNewNamedSet.Enabled = true;
					if (aSet.Scope != IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL)
					{
						pumMainEdit.Enabled = true;
						pumMainDelete.Enabled = true;
					}
					else
					{
						pumMainEdit.Enabled = false;
						pumMainDelete.Enabled = false;
					}
				}
				else if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
					pumMainNewCalcMem.Enabled = true;
					pumMainNewNamedSet.Enabled = true;
					if (aCalcMem.Scope == IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL)
					{
						pumMainEdit.Enabled = false;
						pumMainDelete.Enabled = false;
					}
					else
					{
						pumMainEdit.Enabled = true;
						pumMainDelete.Enabled = true;
					}
				}
				else
				{
					if (aNode.Tag.GetType() == typeof(TreeNode) || aNode.Tag.GetType() == typeof(IAMeasureGroupNode) || aNode.Tag.GetType() == typeof(IADisplayFolderNode))
					{
						pumMainNewCalcMem.Enabled = false;
						pumMainNewNamedSet.Enabled = false;
					}
					else
					{
						pumMainNewCalcMem.Enabled = true;
						pumMainNewNamedSet.Enabled = true;
					}
					pumMainEdit.Enabled = false;
					pumMainDelete.Enabled = false;
				}
				aNode = null;
			}
			else
			{
				pumMainEdit.Enabled = false;
				pumMainDelete.Enabled = false;
			}
		}

		/// <summary>
		/// Adds one rule per selected plain member, each holding that member's children; other node
		/// types are skipped.
		/// </summary>
		private void pumMainChildren_Click(object sender, System.EventArgs e)
		{
			TreeNode aNode;
			for (int i=0;i<this.trvMembers.SelectedNodes.Count;i++)
			{
				aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					IAEngine.IAUserSession.IAMember aMem;
					IAEngine.IAUserSession.IAMemberSet aMemSet;
     	
					aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
					aMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
					aMemSet.AsOperations.AddChildren(aMem);
					addMemberSet(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Children of {0}"),aMem.Caption),aMemSet);
				}
			}

		}
		/// <summary>
		/// The popup offers this entry only when onlyRealMembersSelected holds; each selected tag
		/// is cast to a member and gets its own descendants rule.
		/// </summary>
		private void pumMainDescendants_Click(object sender, System.EventArgs e)
		{
			TreeNode aNode;
			for (int i=0;i<this.trvMembers.SelectedNodes.Count;i++)
			{
				aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				IAEngine.IAUserSession.IAMember aMem;
				IAEngine.IAUserSession.IAMemberSet aMemSet;

				aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
				aMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
				aMemSet.AsOperations.AddDescendants(aMem);
				addMemberSet(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Descendants of {0}"),aMem.Caption),aMemSet);
			}
		}
		/// <summary>
		/// The target level comes from the clicked item's position: LevelNumber + Index + 1 in the
		/// bound hierarchy. A member on level 1 and the second item (Index 1) give level 3.
		/// </summary>
		private void pumMainLevel_Click(object sender, System.EventArgs e)
		{
			TreeNode aNode;
			for (int i=0;i<this.trvMembers.SelectedNodes.Count;i++)
			{
				aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				IAEngine.IAUserSession.IAMember aMem;
				IAEngine.IAUserSession.IAMemberSet aMemSet;
				IAEngine.IAUserSession.IALevel aLevel;
				
				aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
				aMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
				MenuItem theItem = (MenuItem)sender;
				aLevel = (IAEngine.IAUserSession.IALevel)p_theDimSel.Hierarchy.Levels[aMem.LevelNumber + theItem.Index + 1];
				aMemSet.Operation.AddAtLevel(aMem,aLevel); 
				addMemberSet(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Descendants of {0} at {1} Level"),aMem.Caption,aLevel.Caption),aMemSet);
			}
		}
		/// <summary>
		/// Adds one leaves rule per selected node, with each tag cast to a member.
		/// </summary>
		private void pumMainLeaves_Click(object sender, System.EventArgs e)
		{
			TreeNode aNode;
			for (int i=0;i<this.trvMembers.SelectedNodes.Count;i++)
			{
				aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				IAEngine.IAUserSession.IAMember aMem;
				IAEngine.IAUserSession.IAMemberSet aMemSet;

				aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
				aMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
				aMemSet.Operation.AddLeaves(aMem);
				addMemberSet(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Leaves of {0}"),aMem.Caption),aMemSet);
			}
		}

		/// <summary>
		/// Adds the member set left on the MDX dialog as one rule; addMemberSet adds no rule for a
		/// null set but still raises the change events.
		/// </summary>
		private void pumMainMDX_Click(object sender, System.EventArgs e)
		{
			frmMDX hForm = new frmMDX();
			hForm.talteTo1.connect(this.p_theAxis.Session,this.p_theDimSel.Dimension.Name);
			hForm.ShowDialog();

			addMemberSet(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"MDX Expression"),hForm.aMemSet);
			hForm.Close();
		}

		/// <summary>
		/// Finds the add-in type whose "caption" field equals the clicked item's text, sets its
		/// dimension and selected-items fields, calls executeSelection and adds the returned set as
		/// a rule. The first matching type ends the search; a null result adds nothing.
		/// </summary>
		private void pumMainCustom_Click(object sender, System.EventArgs e)
		{
			string capt;
			RegistryKey theKey;
			theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\BridaTix\\Excel Edition\\4.0");
			if (theKey != null)
			{
				Assembly aAssembly;
				string fileName = (string)theKey.GetValue("ApplicationDir");
				if (fileName != null && fileName != "")
				{
					if (fileName.EndsWith("\\") == false)
					{
						fileName = fileName + "\\";
					}
					fileName = fileName + "Addins\\";
					string [] fileNames = Directory.GetFiles(fileName,"IASel*.dll");

					MenuItem aItem = (MenuItem)sender;
					System.Type[] types;
					string thisDisplayName;
					object[] paramArr;
					IAEngine.IAUserSession.IAMemberSet retObj;
					ArrayList selObjets;
					int i;
					TreeNode aNode;
					IAEngine.IAUserSession.IAMember aMember;
					IAEngine.IAUserSession.IACalcMember aCalcMem;
					IAEngine.IAUserSession.IANamedSet aNamedSet;

					capt = aItem.Text;
					foreach (string a in fileNames)
					{
						//Load the Assembly from the full dllname path
						try
						{
							aAssembly = Assembly.LoadFile(a);
							types =  aAssembly.GetExportedTypes();
							foreach (System.Type aObj in types)
							{
								const BindingFlags l_flags = BindingFlags.DeclaredOnly|BindingFlags.Instance|BindingFlags.Public | BindingFlags.NonPublic;

								// get the Object
								object l_object = aObj.InvokeMember("",
									l_flags | BindingFlags.CreateInstance, null, null, null);
								if (l_object != null)
								{
									try
									{
										thisDisplayName = (string) aObj.InvokeMember("caption",
											l_flags | BindingFlags.GetField,null, l_object, null);
										if (thisDisplayName == capt)
										{
											paramArr = new object[]{this.p_theDimSel.Dimension};
											aObj.InvokeMember("theDimension",
												l_flags | BindingFlags.SetField,null, l_object, paramArr);
											paramArr = new object[1];
											selObjets = new ArrayList();
											// Only members, calculated members and named sets are
											// passed to the add-in; other selected nodes are left
											// out.
											for (i = 0;i<this.trvMembers.SelectedNodes.Count;i++)
											{
												aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
												if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
												{
													aMember = (IAEngine.IAUserSession.IAMember)aNode.Tag;
													selObjets.Add(aMember);
												}
												if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
												{
													aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
													selObjets.Add(aCalcMem);
												}
												if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
												{
													aNamedSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
													selObjets.Add(aNamedSet);
												}
											}
											paramArr[0] = selObjets;
											aObj.InvokeMember("theSelectedMembers",
												l_flags | BindingFlags.SetField,null, l_object, paramArr);
											retObj = (IAEngine.IAUserSession.IAMemberSet)aObj.InvokeMember("executeSelection",
												BindingFlags.InvokeMethod,null, l_object, null);
											if (retObj != null)
											{
												addMemberSet(thisDisplayName ,retObj);
											}
											return;
										}
									}
									catch
									{
									}
								}
							}
						}	
						catch
						{
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds one rule per selected node: plain members, named sets and calculated members each
		/// through their own add call, described by their caption.
		/// </summary>
		private void pumMainMemberOnly_Click(object sender, System.EventArgs e)
		{
			IAEngine.IAUserSession.IAMemberSet theMemSet;
			TreeNode aNode;
			for (int i=0;i<this.trvMembers.SelectedNodes.Count;i++)
			{
				aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					IAEngine.IAUserSession.IAMember aMem;
     	
					aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
					theMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
					theMemSet.AsOperations.AddMember(aMem);
					addMemberSet(aMem.Caption,theMemSet);
				}
				else if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					IAEngine.IAUserSession.IANamedSet aSet;
					aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
					theMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
					theMemSet.AddNamedSet(aSet);
					addMemberSet(aSet.Caption ,theMemSet);
				}
				else if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					IAEngine.IAUserSession.IACalcMember aCalcMem;
					aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
					theMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();
					theMemSet.AddCalcMember(aCalcMem);
					addMemberSet(aCalcMem.Caption ,theMemSet);
				}
			}

		}

		/// <summary>
		/// Runs the property selection dialog with the same page size and more text; a rule is
		/// added only on OK with a non-empty result.
		/// </summary>
		private void pumMainPropertySelection_Click(object sender, System.EventArgs e)
		{
			frmPropSel selectionForm = new frmPropSel();
			selectionForm.maxDisplay = this.maxDisplay;
			selectionForm.more = this.more;
			selectionForm.connect(p_theDimSel.Hierarchy);
			if (selectionForm.ShowDialog() == DialogResult.OK)
			{
				if (selectionForm.memberSet.Count > 0)
				{
					addMemberSet(TerminologyManager._MSG_(TerminologyManager.TextType.MENU,"Property Selection") + " - " + selectionForm.theSelection ,selectionForm.memberSet);
				}
			}
		}
		/// <summary>
		/// Toggles the find panel and its splitter together and puts the cursor in the search box.
		/// </summary>
		private void pumMainFind_Click(object sender, System.EventArgs e)
		{
			this.splFind.Visible = !this.splFind.Visible;
			this.pnlFind.Visible = !this.pnlFind.Visible;
			this.edtFind.Focus();

		}

		private void pumMainShowSelections_Click(object sender, System.EventArgs e)
		{
			this.pnlSelections.Visible = true;
			this.splSelections.Visible = true;
		}

		/// <summary>
		/// Builds a default SUM expression over the selected items, creates a user-scoped
		/// calculated member under the first unused name and opens the editor on it. A null member
		/// back from the editor drops the new member; otherwise a node is added under the
		/// Calculations root and recorded in p_memberNodeList.
		/// </summary>
		private void pumMainNewCalcMem_Click(object sender, System.EventArgs e)
		{
			frmCalcMem aForm;
			IAEngine.IAUserSession.IACalcMember aCalcMem;
			IAEngine.IAUserSession.IACalcMember aCalcMemClone;
			TreeNode aNode;
			string mdxStr = "";
			object tag;
			string newMemberName;
			int seqNo;
			IAMemberNode memberNode;
			IAEngine.IAUserSession.IAMember theParentMember = null;

			aNode = null;
			
			this.Cursor = Cursors.WaitCursor;
			if (this.trvMembers.SelectedNodes.Count > 0)
			{
				
				// Selecting members A and B gives SUM({A,B}); the first selected plain member that
				// has a parent supplies the parent for the new calculation.
				mdxStr = "SUM({";
				for (int  i=0;i<this.trvMembers.SelectedNodes.Count;i++)
				{
					aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
					tag = aNode.Tag;
					if (tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
					{
						mdxStr +=((IAEngine.IAUserSession.IACalcMember)tag).Name;
					}
					if (tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
					{
						mdxStr +=((IAEngine.IAUserSession.IAMember)tag).Name;
						if (theParentMember == null && ((IAEngine.IAUserSession.IAMember)tag).ParentMember != null)
						{
							theParentMember = ((IAEngine.IAUserSession.IAMember)tag).ParentMember;
						}
					}
					if (tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
					{
						mdxStr +=((IAEngine.IAUserSession.IANamedSet)tag).Name;
					}
					if (i+1 < this.trvMembers.SelectedNodes.Count)
					{
						mdxStr +=",";
					}
				}
				mdxStr +="})";
			}
			// Names count up from 1 until the session has no calculated member of that name; with
			// numbers 1 and 2 taken, the new one gets 3.
			seqNo =1;
			newMemberName = "New Calculation " + seqNo.ToString();
			while (this.p_theDimSel.Session.CalcMembers[newMemberName] != null)
			{
				seqNo++;
				newMemberName = "New Calculation " + seqNo.ToString();
			}
			aCalcMem = null;
			// With nothing selected mdxStr stays empty, no member is created and the error message
			// is shown.
			if (mdxStr != "")
			{
				if (theParentMember == null)
				{
					try
					{
						aCalcMem = p_theDimSel.Session.CalcMembers.CreateCalcMemberFromString(p_theDimSel.Hierarchy,null,newMemberName,mdxStr,"",0,IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_USER,true,newMemberName,null);
					}
					catch
					{
						aCalcMem = null;
					}
				}
				else
				{
					try
					{
						aCalcMem = p_theDimSel.Session.CalcMembers.CreateCalcMemberFromString(p_theDimSel.Hierarchy,theParentMember,newMemberName,mdxStr,"",0,IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_USER,true,newMemberName,null);	
					}
					catch
					{
						aCalcMem = null;
					}
				}
			}
			if (aCalcMem != null)
			{
				aCalcMemClone = aCalcMem;
				aForm = new frmCalcMem(aCalcMem,p_theAxis.DimSelections[p_theDimName].Hierarchy,this.p_theAxis.Command,false);
				this.Cursor = Cursors.Default;
				aForm.ShowDialog();
				aCalcMem = aForm.theCalcMember;
				aForm.theCalcMember = null;
				if (aCalcMem == null)
				{
					p_theDimSel.Session.CalcMembers.DropCalcMember(aCalcMemClone,null);
				}
				else
				{
					if (this.calcMemNod == null)
					{
						// The root created here is added without a key, unlike the "Calculations
						// Root" keyed node from drawMembers and drawMeasuresMembers.
						this.calcMemNod = new TreeNode("Calculations");
						this.calcMemNod.ImageIndex = 13;
						this.calcMemNod.SelectedImageIndex = 13;
						this.calcMemNod.Tag = this.calcMemNod;
						this.trvMembers.Nodes.Insert(0,this.calcMemNod);
					}
					aNode = calcMemNod.Nodes.Add(aCalcMem.UniqueName,aCalcMem.Caption);
					aNode.Tag = aCalcMem;
					aNode.ImageIndex = 21;
					aNode.SelectedImageIndex = 21;
					memberNode = new IAMemberNode();
					memberNode.theNode = aNode;
					memberNode.theMember = aCalcMem;
					this.p_memberNodeList.Add(memberNode);
					aCalcMem = null;
				}
				aForm = null;
			}
			else
			{
				MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Unable to create Calculation"),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Error"),MessageBoxButtons.OK,MessageBoxIcon.Exclamation);
			}
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Proposes the first unused "New Named Set n" name, then repeats the input dialog until
		/// the user cancels (a null value) or enters a name that is not empty and not already
		/// taken.
		/// </summary>
		private void pumMainNewNamedSet_Click(object sender, System.EventArgs e)
		{
			frmInput anInput;
			string newMemberName;
			int seqNo = 1;
			IAEngine.IAUserSession.IAMemberSet aMemSet;
			IAEngine.IAUserSession.IAMember aMember;
			TreeNode aNode;
			IAEngine.IAUserSession.IANamedSet aSet;
			IAEngine.IAUserSession.IACalcMember aCalcMem;
			bool gotValidValue;
			
			newMemberName = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"New Named Set ") + seqNo.ToString();
			while (this.p_theDimSel.Session.NamedSets[newMemberName] != null)
			{
				seqNo++;
				newMemberName = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"New Named Set ") + seqNo.ToString();
			}

			anInput = new frmInput(TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"New Named Set"),TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"Please enter a name for this named set"),newMemberName);
			gotValidValue = false;
			while (gotValidValue == false)
			{
				anInput.ShowDialog();
				if (anInput.enteredValue == null)
				{
					gotValidValue = true;
					break;
				}
				
				if (p_theDimSel.Session.NamedSets[anInput.enteredValue] == null)
				{
					gotValidValue = true;
				}
				else
				{
					MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"There is already a named set called {0}"),anInput.enteredValue),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Error"));
					gotValidValue = false;
				}
				if (anInput.enteredValue == "")
				{
					MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Please enter a name"),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Error"));
					gotValidValue = false;
				}
			}
			IAEngine.IAUserSession.IANamedSet aNamedSet;
			// The selected members, calculated members and named sets are gathered into one set,
			// turned into MDX text and created as a user-scoped named set tied to this selection's
			// hierarchy and dimension names, shown as a new root node.
			if (anInput.result == true)
			{
				aMemSet = p_theDimSel.Session.CreateMemberSet();
				for (int  i=0;i<this.trvMembers.SelectedNodes.Count;i++)
				{
					aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
					{
						aMember = (IAEngine.IAUserSession.IAMember)aNode.Tag;
						aMemSet.Add(aMember);
						aMember = null;
						
					}
					else if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
					{
						aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
						aMemSet.AddCalcMember(aCalcMem);
						aCalcMem = null;
					}
					else if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
					{
						aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
						aMemSet.AddNamedSet(aSet);
						aSet = null;
					}
				}
				newMemberName = aMemSet.MDXExpression;
				aNamedSet = p_theDimSel.Session.NamedSets.CreateNamedSetFromString(anInput.enteredValue,newMemberName,IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_USER,anInput.enteredValue,null);
				aNamedSet.HierarchyName = p_theDimSel.Name;
				aNamedSet.DimensionNames = p_theDimSel.Dimension.Name;
				anInput.Close();
				aNode = this.trvMembers.Nodes.Add(aNamedSet.Caption);
				aNode.Tag = aNamedSet;
				aNode.ImageIndex = 14;
				aNode.SelectedImageIndex = 14;
				aNode.Tag = aNamedSet;
				aNamedSet = null;
				newMemberName = null;
				aMemSet = null;
			}
			else
			{
				anInput.Close();
			}
			
		}

		/// <summary>
		/// Named sets go to the named set editor, and a returned set replaces the node's text and
		/// tag. Calculated members go to the calculation editor; unless it is cancelled the old
		/// pair leaves p_memberNodeList, and a returned member is paired with the node again. The
		/// node is then reselected as if clicked.
		/// </summary>
		private void pumMainEdit_Click(object sender, System.EventArgs e)
		{
			if (this.trvMembers.SelectedNodes.Count == 1)
			{
				TreeNode aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					IAEngine.IAUserSession.IANamedSet aSet;
					aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
					frmNamedSet nForm = new frmNamedSet(p_theDimSel.Hierarchy,aSet);
					nForm.ShowDialog();
					if (nForm.theSet != null)
					{

						aNode.Text = nForm.theSet.Caption;
						aNode.Tag = nForm.theSet;
						nForm.theSet = null;
					}
					aSet = null;
					nForm = null;
				}
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					frmCalcMem aForm;
					IAEngine.IAUserSession.IACalcMember aCalcMem;
					aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
					aForm = new frmCalcMem(aCalcMem,p_theAxis.DimSelections[p_theDimName].Hierarchy,this.p_theAxis.Command,true);
					if (aForm.ShowDialog() != DialogResult.Cancel)
					{
						this.deleteMemberNode(aCalcMem);
					}
					if (aForm.theCalcMember != null)
					{
							
						aNode.Text = aForm.theCalcMember.Caption;
						aNode.Tag = aForm.theCalcMember;
						IAMemberNode memberNode = new IAMemberNode();
						memberNode.theMember = aForm.theCalcMember;
						memberNode.theNode = aNode;
						this.p_memberNodeList.Add(memberNode);
						memberNode = null;
						aForm.theCalcMember = null;
					}
					aForm = null;
					aCalcMem = null;
				}
				this.trvMembers.SelectedNode = aNode;
				this.trvMembers_AfterSelect(null,new TreeViewEventArgs(aNode,TreeViewAction.ByMouse));
				aNode = null;
			}
		}

		/// <summary>
		/// After confirmation a named set, or a calculated member not used in a filter or sort, is
		/// dropped from the session, its node removed and its name removed from the selection's
		/// member sets. Selection then moves to the former parent node.
		/// </summary>
		private void pumMainDelete_Click(object sender, System.EventArgs e)
		{
			if (this.trvMembers.SelectedNodes.Count == 1)
			{
				TreeNode aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
				TreeNode parNode = aNode.Parent;
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					IAEngine.IAUserSession.IANamedSet aSet;
					aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
					if (MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Are you sure you want to delete the Named Set: {0}?"),aSet.Caption),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Delete"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
					{
						aSet.Session.NamedSets.DropNamedSet(aSet,null);
						aNode.Remove();
						removeFromMemberSet(aSet);
					}
				}
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					IAEngine.IAUserSession.IACalcMember aCalcMem;
					aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
					if (MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Are you sure you want to delete the Member: {0}?"),aCalcMem.Caption),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Delete"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
					{
						if (p_theAxis.isCalcOnFilterOrSort(aCalcMem) == false)
						{
							aCalcMem.Session.CalcMembers.DropCalcMember(aCalcMem,null);
							aNode.Remove();
							removeFromMemberSet(aCalcMem);
						}
						else
						{
							MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"The Member: {0} exists in a filter or sort condition, Please remove it and then delete this member."),aCalcMem.Caption),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Delete"));
							return;
						}
					}
				}

				// For a root item the parent is null, so the first root node is picked if it holds
				// a member, otherwise the second.
				this.trvMembers.SelectedNode = parNode;
				if (this.trvMembers.SelectedNode == null)
				{
					if (this.trvMembers.Nodes.Count > 0)
					{
						this.trvMembers.SelectedNodes.Clear();
						if (this.trvMembers.Nodes[0].Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
						{
							this.trvMembers.SelectedNodes.Add(this.trvMembers.Nodes[0]);
							this.trvMembers.SelectedNode = this.trvMembers.Nodes[0];
						}
						else
						{
							this.trvMembers.SelectedNodes.Add(this.trvMembers.Nodes[1]);
							this.trvMembers.SelectedNode =  this.trvMembers.Nodes[1];
						}
					}
				}
				// The string sender "SelectParentNode" makes the event handler act even though
				// these event args carry no action.
				TreeViewEventArgs evt = new TreeViewEventArgs((TreeNode)this.trvMembers.SelectedNodes[0]);
				this.trvMembers_AfterSelect("SelectParentNode",evt);
				aNode = null;
				parNode = null;
				this.showSelections();
			}
		}

		private void pumMainChangeCaption_Click(object sender, System.EventArgs e)
		{
			frmChangeCaption cForm;
			IAEngine.IAUserSession.IAMember aMem;
			TreeNode aNode;
			aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
			aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
			cForm = new frmChangeCaption(aMem);
			if (cForm.ShowDialog() == DialogResult.OK)
			{
				aNode.Text = aMem.Caption;
			}
		}
		#endregion Menu Methods

		#region TreeView Methods
		/// <summary>
		/// Display folder nodes use the closed folder image 22 when collapsed and the open folder
		/// image 23 when expanded.
		/// </summary>
		private void trvMembers_AfterCollapse(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			this.trvMembers.BeginUpdate();
			TreeNode aNode = e.Node;
			if (aNode != null && aNode.Tag.GetType() == typeof(IADisplayFolderNode))
			{
				aNode.ImageIndex = 22;
			}
			this.trvMembers.EndUpdate();
		}

		/// <summary>
		/// Loads children lazily: a parent shows a "__placeHolder__" child until its first expand,
		/// which removes it and fetches up to maxDisplay + 1 children from position 0.
		/// </summary>
		private void trvMembers_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			this.trvMembers.BeginUpdate();

			IAEngine.IAUserSession.IAMember aParent;
			IAEngine.IAUserSession.IAMember aMem;
			TreeNode aNode = e.Node;
			if (aNode != null)
			{
				if (aNode.Tag.GetType() == typeof(IADisplayFolderNode))
				{
					aNode.ImageIndex = 23;
				}
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					aParent = (IAEngine.IAUserSession.IAMember)aNode.Tag;
					if (this.p_expandList.IndexOf(aParent) == -1)
					{
						p_expandList.Add(aParent);
						if (aNode.Nodes.Count > 0 && aNode.Nodes[0].Text =="__placeHolder__")
						{
							aNode.Nodes[0].Remove();
							TreeNode childNode;
							int i;
							IAEngine.IAUserSession.IAMemberSet aMemSet = aParent.GetChildren(0,maxDisplay + 1) ;
							int cnt = aMemSet.Count;
							TreeNode aMoreNode;
							int levNo;
							IAMemberNode memberNode;
							bool showMoreNode = false;
							int rangeEnd;
							// With maxDisplay 100 and 101 fetched, 100 are drawn and a more node
							// tagged IAMore(100) follows; with 40 fetched all 40 are drawn and no
							// more node is added.
							if (cnt > maxDisplay)
							{
								showMoreNode = true;
								rangeEnd = maxDisplay;
							}
							else
							{	
								rangeEnd = cnt;
							}
							for (i=0;i<rangeEnd;i++)
							{
								aMem = aMemSet[i];
								// Formula members are skipped here but still count toward the
								// page, so a page can show fewer than maxDisplay nodes.
								if (aMem.MemberType != IAEngine.IAEngineEnum.IAMemberTypes.MDMEMBER_TYPE_FORMULA)
								{
									aMoreNode = aNode.Nodes.Add(aMem.Caption);
									// The image index is the level number, capped at 11 for level
									// 12 and deeper.
									if (aMem.LevelNumber<12)
									{
										levNo = aMem.LevelNumber;
									}
									else
									{
										levNo = 11;
									}
									aMoreNode.Tag = aMem;
									aMoreNode.ImageIndex = levNo;
									aMoreNode.ImageIndex = levNo;
									aMoreNode.SelectedImageIndex = levNo;
									memberNode = new IAMemberNode();
									memberNode.theMember = aMem;
									memberNode.theNode = aMoreNode;
									this.p_memberNodeList.Add(memberNode);

									// Optimise no of children being loaded
									if (aMem.IsParent == true)
									{
										// The placeholder is tagged with itself, a TreeNode, which
										// the popup treats as a node without a member.
										childNode = aMoreNode.Nodes.Add("__placeHolder__");
										childNode.Tag = childNode;
									}
								}
							}
							
							if (showMoreNode == true)
							{
								aMoreNode = aNode.Nodes.Add(more );
								aMoreNode.Tag = new IAMore(maxDisplay);
								aMoreNode.ImageIndex = 17;
								aMoreNode.SelectedImageIndex = 17;
							}
						}
					}
				}
			}
			this.trvMembers.EndUpdate();
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Only user-driven selections, with an action other than Unknown, or the
		/// "SelectParentNode" call from delete, reach the node overload, using the tree's
		/// SelectedNode rather than e.Node.
		/// </summary>
		private void trvMembers_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Get active node
			TreeNode aNod = null;
			bool selectParentNode = false;
			try
			{
				if (sender is string && (string)sender == "SelectParentNode")
				{
					selectParentNode = true;
				}
			}
			catch
			{
			}
			if (e.Action != TreeViewAction.Unknown || selectParentNode == true)
			{
				aNod = this.trvMembers.SelectedNode;
				this.trvMembers_AfterSelect(aNod);
			}
		}

		/// <summary>
		/// True if any TreeNode in the list is tagged with a member, named set, calculated member,
		/// KPI or icon member; false for a null or empty list.
		/// </summary>
		private bool SelectionContainsValidMember(ArrayList selectedList)
		{
			if (selectedList != null && selectedList.Count > 0)
			{
				foreach(object selectedItem in selectedList)
				{
					TreeNode tn = selectedItem as TreeNode;
					if (tn != null)
					{
						Type tnType = tn.Tag.GetType();
						if (tnType == typeof(IAEngine.IAUserSession.IAMember) ||
							tnType == typeof(IAEngine.IAUserSession.IANamedSet) ||
							tnType == typeof(IAEngine.IAUserSession.IANamedSet) ||
							tnType == typeof(IAEngine.IAUserSession.IACalcMember) ||
							tnType == typeof(IAEngine.IAUserSession.IAKpi) ||
							tnType == typeof(IAEngine.IAUserSession.IAIconMember))
						{
							return true;
						}
					}
				}
				return false;
			}
			return false;
		}
		/// <summary>
		/// A right click on an unselected node makes it the only selection before the context menu
		/// opens, so the popup and its handlers act on that node; the member set is rebuilt at
		/// once.
		/// </summary>
		private void trvMembers_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				mouseDown = true;
			}
			if (e.Button == MouseButtons.Right)
			{
				TreeNode aNode = this.trvMembers.GetNodeAt(e.X,e.Y);
				if (aNode != null)
				{
					if (this.trvMembers.SelectedNodes.Contains(aNode) == false)
					{
						this.trvMembers.clearSelections();
						this.trvMembers.SelectedNodes.Add(aNode);
						this.trvMembers.Refresh();
						this.makeExplicitMemberSet();
					}
				}
			}
		}

		/// <summary>
		/// A left release with more than one node selected and no checked rule turns the selection
		/// into an explicit member set and notifies listeners. Every release then falls back to the
		/// default member when the set is missing or empty, and flashes the warning if rules are
		/// checked.
		/// </summary>
		private void trvMembers_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			mouseDown = false;	
			if (e.Button == MouseButtons.Left)
			{
				if (this.lstSelections.CheckedItems.Count == 0 && this.trvMembers.SelectedNodes.Count > 1)
				{
					this.makeExplicitMemberSet();
					if (OnSelectionChanged != null)
					{
						OnSelectionChanged();
					}
				}
			}
			if (this.p_theDimSel != null)
			{
				if (this.p_theDimSel.MemberSet != null)
				{
					if (this.p_theDimSel.MemberSet.HasContent == false)
					{
						ReduceToFirstMember();
					}
				}
				else
				{
					ReduceToFirstMember();
				}
			}
			flashCustomSelectionWarning();
		}

		/// <summary>
		/// Acts only on more nodes, found through the tree's last-selected node; a node no longer
		/// in the tree is ignored.
		/// </summary>
		private void trvMembers_DoubleClick(object sender, System.EventArgs e)
		{
			IAMore aMore;
			IAEngine.IAUserSession.IAMember aParent;
			int levNo;
			TreeNode aNode;
			IAEngine.IAUserSession.IAMember aMem;
			TreeNode bNode;
			IAMemberNode memberNode;
			bool sameLevels;
			IAEngine.IAUserSession.IAMemberSet aMemSet;
			IAEngine.IAUserSession.IACalcMember aCalcMem;
			bool toolTipVisible;

			IATreeView.IATreeView aTree = (IATreeView.IATreeView)sender;
			TreeNode lastSelNode = aTree.getLastSelected();
			bNode = lastSelNode;
			if (bNode == null)
			{
				return;
			}
			if (bNode.TreeView == null)
			{
				return;
			}
			if (bNode != null)
			{
				if (bNode.Tag.GetType() == typeof(IAMore))
				{
					aMore = (IAMore)bNode.Tag;
					toolTipVisible = false;
					// A root more node pages through level 0 from its stored position. A more node
					// under a member pages that member's children, while one under "Calculations"
					// re-reads level 0 with a count of 0.
					if (bNode.Parent == null)
					{
						sameLevels = true;
						aMemSet = this.p_theDimSel.Hierarchy.Levels[0].GetMembers(aMore.thisPosition ,maxDisplay + 1);
						aParent = null;
					}
					else
					{
						sameLevels = false;
						if (bNode.Parent.Text == "Calculations")
						{
							aMemSet = this.p_theDimSel.Hierarchy.Levels[0].GetMembers(aMore.thisPosition,0);
						}
						else
						{
							aParent = (IAEngine.IAUserSession.IAMember)bNode.Parent.Tag;
							aMemSet = aParent.GetChildren(aMore.thisPosition ,maxDisplay + 1);
						}
					}

					int cnt = 0;
					// Under Calculations only entries at or past the stored position are added, up
					// to maxDisplay; an entry left over once maxDisplay are added marks that
					// another more node is needed.
					if (sameLevels == false && bNode.Parent.Text == "Calculations")
					{
						for (int i=0;i<aMemSet.Count;i++)
						{
							aNode = null;
							levNo = 11;
							aMem = aMemSet[i];
							if (cnt >= maxDisplay)
							{
								toolTipVisible = true;
								break;
							}
							if (i >= aMore.thisPosition)
							{
								aNode = bNode.Parent.Nodes.Add(aMem.Caption);
								cnt++;
							}
							if (aNode != null)
							{
								aCalcMem = this.p_theDimSel.Session.CalcMembers[aMem.Name];
								if (aCalcMem.Scope == IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL)
								{
									levNo = 20;
								}
								else
								{
									levNo = 21;
								}
								memberNode = new IAMemberNode();
								memberNode.theMember = aCalcMem;
								memberNode.theNode = aNode;
								this.p_memberNodeList.Add(memberNode);
								aNode.Tag = aCalcMem;
								aNode.ImageIndex = levNo;
								aNode.SelectedImageIndex = levNo;
							}
						}
					}
					else
					{
						// Other pages skip formula members and add up to maxDisplay nodes at root
						// or under the parent. A more node at position 100 fetches 101 items;
						// after 100 are added the 101st trips the check and a new more node at 200
						// is added.
						cnt = 0;
						for (int i=0;i<aMemSet.Count;i++)
						{
							if (cnt >= maxDisplay)
							{
								toolTipVisible = true;
								break;
							}
							aNode = null;
							levNo = 11;
							aMem = aMemSet[i];
							if (aMem.MemberType != IAEngine.IAEngineEnum.IAMemberTypes.MDMEMBER_TYPE_FORMULA )
							{
								cnt++;
								if (sameLevels)
								{
									aNode = this.trvMembers.Nodes.Add(aMem.Caption);
								}
								else
								{
									aNode = bNode.Parent.Nodes.Add(aMem.Caption);
								}
								if (aNode != null)
								{
									if (aMem.LevelNumber<12)
									{
										levNo = aMem.LevelNumber;
									}
									else
									{
										levNo = 11;
									}
									memberNode = new IAMemberNode();
									memberNode.theMember = aMem;
									memberNode.theNode = aNode;
									this.p_memberNodeList.Add(memberNode);
									aNode.Tag = aMem;
									// Optimise no of children being loaded
									aNode.ImageIndex = levNo;
									aNode.SelectedImageIndex = levNo;
									if (aMem.IsParent == true)
									{
										aNode = aNode.Nodes.Add("__placeHolder__");
										aNode.Tag = aNode;
									}
								}
							}
						}
					}
					if (toolTipVisible)
					{
						if (sameLevels)
						{
							aNode = this.trvMembers.Nodes.Add(more );
						}
						else
						{
							aNode = bNode.Parent.Nodes.Add(more );
						}
						aNode.ImageIndex = 17;
						aNode.SelectedImageIndex = 17;
						aNode.Tag = new IAMore(aMore.thisPosition + maxDisplay);
					}
					// The clicked more node is removed only after the new nodes and any new more
					// node are appended after it.
					aNode = bNode.Parent;
					bNode.Remove();
					this.trvMembers.Refresh();
					this.makeExplicitMemberSet();
				}
			}
		}
		
		/// <summary>
		/// Leaving the tree with the left button held rebuilds the member set from the selection
		/// when the rule list is empty, then clears the flag.
		/// </summary>
		private void trvMembers_MouseLeave(object sender, System.EventArgs e)
		{
			if (this.mouseDown == true)
			{
				if (lstSelections.Items.Count == 0)
				{
					this.makeExplicitMemberSet();
				}
				this.mouseDown = false;
			}
		}
		#endregion TreeView methods


		#region find methods
		private void butFind_Click(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			this.lstFind.Items.Clear();
			this.lastFindMDX = "";
			int i;
			IAEngine.IAUserSession.IAMember aMem;
			ListViewItem anItem;
			string [] list;
			string memberName;
			IAMore anObj;
			ArrayList captList;
			string memberNameReplacedWithCaption;
			int lNo;
			IAEngine.IAUserSession.IAMemberSet aMemSet;

			// Without a caption property the session's pattern search supplies the matches. With
			// one, every member of every level is scanned for the text in its caption, ignoring
			// case when the checkbox is on, and each hit is stored as name and caption joined by
			// the same separator the loop below splits on.
			if (this.p_theDimSel.Session.GetCaptionProperty(this.p_theDimSel.Name) == null)
			{
				list = this.p_theDimSel.Session.FindMemberByPattern(this.p_theDimSel.Dimension.Name,this.p_theDimSel.Name,edtFind.Text,this.chkCase.Checked);
				this.lastFindMDX = "SELECT FILTER(" + this.p_theDimSel.Name + ".MEMBERS,INSTR(" + this.p_theDimSel.Name + ".CURRENTMEMBER.NAME,\"" + this.edtFind.Text + "\") <> 0) ON COLUMNS FROM " + this.p_theDimSel.Session.Cube.Name;
				memberNameReplacedWithCaption = "";
			}
			else
			{
				memberNameReplacedWithCaption = this.p_theDimSel.Session.GetCaptionProperty(this.p_theDimSel.Name);
				captList = new ArrayList();
				for (lNo=0;lNo<this.p_theDimSel.Hierarchy.Levels.Count;lNo++)
				{
					aMemSet = this.p_theDimSel.Hierarchy.Levels[lNo].GetMembers();
					for (i=0;i<aMemSet.Count;i++)
					{
						if (this.chkCase.Checked == true)
						{
							if (aMemSet[i].Caption.ToUpper().IndexOf(this.edtFind.Text.ToUpper())!= -1)
							{
								captList.Add(aMemSet[i].Name + "\x01" + aMemSet[i].Caption);
							}
						}
						else
						{
							if (aMemSet[i].Caption.IndexOf(this.edtFind.Text)!= -1)
							{
								captList.Add(aMemSet[i].Name + "\x01" + aMemSet[i].Caption);
							}
						}
					}
				}
				
				list = new string[captList.Count];
				for (i=0;i<captList.Count;i++)
				{
					list[i] = (string)captList[i];
				}
			}
			// The caption property is cleared for the name lookups below and put back after them.
			if (memberNameReplacedWithCaption != "")
			{
				this.p_theDimSel.Session.SetCaptionProperty(this.p_theDimSel.Name,null);
			}
			if (list != null)
			{
				if (list.GetUpperBound(0) == -1)
				{
					MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"No members found with the specified search criteria"),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"No Members"),MessageBoxButtons.OK,MessageBoxIcon.Exclamation);
				}
				// The full string list is kept on lstFind.Tag so lstFind_DoubleClick can page
				// further without searching again.
				this.lstFind.Tag = list;
				this.lstFind.ShowItemToolTips = true;
				for (i=0;i<=list.GetUpperBound(0);i++)
				{
					memberName = list[i].Substring(0,list[i].IndexOf('\x01'));
					aMem = this.p_theDimSel.Session.FindMemberByName(memberName);
					if (aMem != null)
					{
						anItem = this.lstFind.Items.Add(aMem.Caption);
						anItem.Tag = aMem;
						// Results start selected, so Add Selection, Add Set and Locate act on
						// every listed result unless the user narrows it.
						anItem.Selected = true;
						anItem.ToolTipText = aMem.Path;
					}
					// After maxDisplay entries a more item tagged with the last index read ends
					// the loop: with maxDisplay 100, i is 99 here and paging resumes at index 100.
					if (i+1 == maxDisplay)
					{
						anObj = new IAMore(i);
						anItem = this.lstFind.Items.Add(more );
						anItem.Tag = anObj;
						anItem.ImageIndex = 17;
						break;
					}
				}
			}
			else
			{
				MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"No members found with the specified search criteria"),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"No Members"),MessageBoxButtons.OK,MessageBoxIcon.Exclamation);
			}
			if (memberNameReplacedWithCaption != "")
			{
				this.p_theDimSel.Session.SetCaptionProperty(this.p_theDimSel.Name,memberNameReplacedWithCaption);
			}
			this.Cursor = Cursors.Default;
			if (this.lstFind.Items.Count > 0)
			{
				this.butAddNamedSet.Enabled = true;
				this.butLocate.Enabled = true;
			}
			else
			{
				this.butAddNamedSet.Enabled = false;
				this.butLocate.Enabled = false;
			}
		}

		private void edtFind_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar == '\r')
			{
				this.butFind_Click(null,null);
			}
		}

		/// <summary>
		/// Collects the selected find results, skipping the more item, into one rule described as
		/// "Find Results - " plus the search text; with nothing selected the rule holds an empty
		/// set.
		/// </summary>
		private void butAddRule_Click(object sender, System.EventArgs e)
		{
			int i;
			IAEngine.IAUserSession.IAMember theMem;
			IAEngine.IAUserSession.IAMemberSet aMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();

			for (i=0;i<this.lstFind.Items.Count;i++)
			{
				if (this.lstFind.Items[i].Selected == true)
				{
					if (this.lstFind.Items[i].Tag.GetType() != typeof(IAMore))
					{
						theMem = (IAEngine.IAUserSession.IAMember)this.lstFind.Items[i].Tag;
						aMemSet.AsOperations.AddMember(theMem);
					}
				}
			}
			addMemberSet("Find Results - " + this.edtFind.Text,aMemSet);
		}

		private void butCloseFind_Click(object sender, System.EventArgs e)
		{
			pnlFind.Visible = false;
			this.splFind.Visible = false;
		}

		private void butCloseSelection_Click(object sender, System.EventArgs e)
		{
			this.pnlSelections.Visible = false;
			this.splSelections.Visible = false;
		}
		#endregion Find methods

		#region selection methods
		/// <summary>
		/// Unless the "locateWarn" registry value is false, a warning dialog runs first and only a
		/// Yes answer continues. For each selected rule's members the ancestor chain is built root
		/// first, ancestor nodes are expanded, and the member's node is selected when found.
		/// </summary>
		private void butShow_Click(object sender, System.EventArgs e)
		{
			int j, k, l;
			IAEngine.IAUserSession.IAMember aMem;
			IAEngine.IAUserSession.IAMemberSet aSet;
			IAEngine.IAUserSession.IAMember aParMem;
			ArrayList selected;
			TreeNode aNode;
			ArrayList aList;
			IAEngine.IAUserCommand.IADimRule aRule;
			RegistryKey theKey;
			theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\BridaTix\\Excel Edition\\4.0");
			bool showWarn = true;
			if (theKey != null)
			{
				showWarn = Convert.ToBoolean(theKey.GetValue("locateWarn",true));
				theKey.Close();
			}
			frmShowWarn w;
			DialogResult result = DialogResult.Yes;
			if (showWarn)
			{
				w = new frmShowWarn();
				w.TopMost = true;
				result = w.ShowDialog();
			}
			if (result == DialogResult.Yes)
			{
				this.Cursor = Cursors.WaitCursor;
				this.SuspendLayout();
				this.trvMembers.BeginUpdate();
				selected = new ArrayList();
				for (j = 0; j < this.lstSelections.SelectedItems.Count; j++)
				{
					aRule = (IAEngine.IAUserCommand.IADimRule)lstSelections.SelectedItems[j].Tag;
					aSet = aRule.MemberSet;
					for (k = 0; k < aSet.Count; k++)
					{
						aMem = aSet[k];
						aList = new ArrayList();
						aParMem = aMem;
						while (aParMem != null)
						{
							aList.Insert(0,aParMem);
							aParMem = aParMem.ParentMember;
						}
						// The chain ends with the member itself, so the loop stops one short of
						// it.
						for (l = 0; l < aList.Count - 1; l++)
						{
							aMem =(IAEngine.IAUserSession.IAMember)aList[l];
							
							aNode = this.getMembersNode(aMem);
							if (aNode != null)
							{
								if (aNode.IsExpanded == false)
								{
									aNode.Expand();
								}
							}
						}
						aNode = this.getMembersNode(aSet[k]);
						if (aNode != null)
						{
							selected.Add(aNode);
						}
					}
				}
				this.trvMembers.clearSelections();
				this.trvMembers.SelectedNodes = selected;
				this.trvMembers.EndUpdate();
				this.trvMembers.Focus();
				this.ResumeLayout();
				this.Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Removes selected rules from the end backwards, so indexes still to be read stay valid
		/// while items are removed. The refresh, button state and change events run even when
		/// nothing was deleted.
		/// </summary>
		private void butDelete_Click(object sender, System.EventArgs e)
		{
			if (lstSelections.SelectedItems.Count > 0 && MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Are you sure you want to delete the selected Item[s]?"),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Warning"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
			{
				for (int i = this.lstSelections.SelectedItems.Count - 1;i >= 0;i--)
				{
					IAEngine.IAUserCommand.IADimRule aRule = (IAEngine.IAUserCommand.IADimRule)lstSelections.SelectedItems[i].Tag;
					p_theDimSel.DimSelectionRules.RemoveThis(aRule);
					lstSelections.SelectedItems[i].Remove();
				}
				this.showCustomSelectionStatus();
			}
			createMergedMemberSet();
			enableSelectionButtons();
			raiseSelectionRulesChanged();
		}
		#endregion Selection methods

		/// <summary>
		/// Both side panels start hidden, each sized to a third of the control's height.
		/// </summary>
		private void IADimensionTree_Load(object sender, System.EventArgs e)
		{
			this.pnlSelections.Visible = false;
			this.splSelections.Visible = false;

			this.pnlFind.Visible = false;
			this.splFind.Visible = false;

			this.pnlSelections.Height = this.Height /3;
			this.pnlFind.Height = this.Height /3;
		}

		private void pnlSelections_Resize(object sender, System.EventArgs e)
		{
			this.colRule.Width = this.lstSelections.Width - 24;
		}

		private void pnlFind_Resize(object sender, System.EventArgs e)
		{
			this.colFindMember.Width = this.lstFind.Width - 24;
		}

		/// <summary>
		/// Captures the selected rules and starts a drag carrying that list.
		/// </summary>
		private void lstSelections_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
		{
			dragItems = new ArrayList();
			for (int i=0;i<lstSelections.SelectedItems.Count;i++)
			{
				this.dragItems.Add(lstSelections.SelectedItems[i].Tag);
			}
			this.lstSelections.DoDragDrop(this.dragItems,DragDropEffects.Move | DragDropEffects.Copy);
		}

		/// <summary>
		/// Removes the dragged items, then reinserts them at the item under the drop point, or at
		/// the end over empty space, and moves each rule to the same place in DimSelectionRules.
		/// Dropping one rule on the item at index 1 puts it at 1 in both.
		/// </summary>
		private void lstSelections_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			int i;
			for (i=0;i<dragItems.Count;i++)
			{
				for (int j=0;j<this.lstSelections.Items.Count;j++)
				{
					if (this.lstSelections.Items[j].Tag.Equals(dragItems[i]))
					{
						this.lstSelections.Items[j].Remove();
						break;
					}
				}
			}
			int posn;
			ListViewItem newItem;
			int i_x,i_y;
			IAEngine.IAUserCommand.IADimRule aRule;
			ArrayList aList;

			// The drop index is read after the removal above, so it refers to the shortened list.
			Point cP = this.lstSelections.PointToClient(new Point(e.X,e.Y));
			i_x = cP.X;
			i_y = this.lstSelections.PointToClient(new Point(e.X,e.Y)).Y;
			posn = -1;
			if (this.lstSelections.GetItemAt(i_x,i_y) != null)
			{
				posn = this.lstSelections.GetItemAt(i_x,i_y).Index;
			}
			lstSelections.SelectedItems.Clear(); 
			for (i=0;i<dragItems.Count;i++)
			{
				aRule = (IAEngine.IAUserCommand.IADimRule)dragItems[i];
				if (posn == -1)
				{
					newItem = this.lstSelections.Items.Add(aRule.Description);
					newItem.Tag = aRule;
					newItem.Checked = aRule.Enabled;
					p_theDimSel.DimSelectionRules.RemoveThis(aRule);
					p_theDimSel.DimSelectionRules.Add(aRule);
				}
				else
				{
					newItem = this.lstSelections.Items.Insert(posn,aRule.Description);
					p_theDimSel.DimSelectionRules.RemoveThis(aRule);
					aList = new ArrayList();
					aList.Add(aRule);
					p_theDimSel.DimSelectionRules.InsertRange(posn,aList);
					newItem.Tag = aRule;
					newItem.Checked = aRule.Enabled;
				}
				newItem.Selected = true;
			}
			this.createMergedMemberSet();
		}

		private void lstSelections_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			e.Effect = DragDropEffects.Copy;
		}

		/// <summary>
		/// Double-clicking the more item adds the next maxDisplay names from the stored list,
		/// starting one past its index. A more item at 99 with maxDisplay 100 adds indexes 100 to
		/// 199; with an upper bound of 250, 199 &lt; 250, so a new more item at 199 follows.
		/// </summary>
		private void lstFind_DoubleClick(object sender, System.EventArgs e)
		{
			if (lstFind.SelectedItems != null && lstFind.SelectedItems.Count == 1)
			{
				IAMore anObj;
				ListViewItem anItem = lstFind.SelectedItems[0];
				if (anItem.Tag.GetType() == typeof(IAMore))
				{
					anObj = (IAMore)anItem.Tag;
					string [] list = (string[])this.lstFind.Tag;
					IAEngine.IAUserSession.IAMember aMem;
					int inx;
					
					int upper = list.GetUpperBound(0);
					string memberName;
					ListViewItem aNewItem;
					for (inx=anObj.thisPosition + 1;inx<=anObj.thisPosition + maxDisplay;inx++)
					{
						if (inx <= upper)
						{
							memberName = list[inx].Substring(0,list[inx].IndexOf('\x01'));
							aMem = this.p_theDimSel.Session.FindMemberByName(memberName);
							if (aMem != null)
							{
								aNewItem = this.lstFind.Items.Add(aMem.Caption);
								aNewItem.Tag = aMem;
								aNewItem.EnsureVisible();
							}
						}
					}
					anItem.Remove();
					if (anObj.thisPosition + maxDisplay < upper)
					{
						anObj = new IAMore(anObj.thisPosition + maxDisplay);
						aNewItem = this.lstFind.Items.Add(more );
						aNewItem.Tag = anObj;
						aNewItem.ImageIndex = 17;
						aNewItem.EnsureVisible();
					}
				}
			}
		}


		private void lstSelections_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			enableSelectionButtons();
		}

		/// <summary>
		/// Writes the choice to the selection's Hierarchize flag and turns manual ordering in the
		/// tree off while the hierarchy is kept.
		/// </summary>
		private void chkHier_CheckedChanged(object sender, System.EventArgs e)
		{
			this.p_theDimSel.Hierarchize = this.chkHier.Checked;
			this.trvMembers.orderEnabled = !chkHier.Checked;
		}

		/// <summary>
		/// Index 0 is the "No Display Property" entry and clears the caption property; any other
		/// entry makes that property the caption source and relabels the find panel. Node texts are
		/// refreshed in both cases.
		/// </summary>
		private void cmbProperties_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (this.cmbProperties.SelectedIndex != 0)
			{
				p_theDimSel.Session.SetCaptionProperty(p_theDimSel.Name,(string)this.cmbProperties.Items[this.cmbProperties.SelectedIndex]);
				lblFindCaption.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"Find Members Using Properties (slow)");
			}
			else
			{
				p_theDimSel.Session.SetCaptionProperty(p_theDimSel.Name,null);
				lblFindCaption.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"Find Members (Use * for wildcard)");
			}
			this.redrawCaptions();
		}

		/// <summary>
		/// Builds a set from the selected find results, asks for a unique name with the same loop
		/// as the New Named Set menu, and creates the named set only when a name was confirmed and
		/// the set has content.
		/// </summary>
		private void butAddNamedSet_Click(object sender, System.EventArgs e)
		{
			int i;
			IAEngine.IAUserSession.IAMember theMem;
			IAEngine.IAUserSession.IAMemberSet aMemSet = p_theDimSel.Dimension.Session.CreateMemberSet();

			for (i=0;i<this.lstFind.Items.Count;i++)
			{
				if (this.lstFind.Items[i].Selected == true)
				{
					if (this.lstFind.Items[i].Tag.GetType() != typeof(IAMore))
					{
						theMem = (IAEngine.IAUserSession.IAMember)this.lstFind.Items[i].Tag;
						aMemSet.AsOperations.AddMember(theMem);
					}
				}
			}


			IAEngine.IAUserSession.IANamedSet aNamedSet;
			TreeNode aNode;
			frmInput anInput;
			string newMemberName;
			int seqNo =1 ;
			bool gotValidValue;

			newMemberName = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"New Named Set ") + seqNo.ToString();
			while (this.p_theDimSel.Session.NamedSets[newMemberName] != null)
			{
				seqNo++;
				newMemberName = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"New Named Set ") + seqNo.ToString();
			}

			anInput = new frmInput(TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"New Named Set"),TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"Please enter a name for this named set"),newMemberName);
			gotValidValue = false;
			while (gotValidValue == false)
			{
				anInput.ShowDialog();
				if (anInput.enteredValue == null)
				{
					gotValidValue = true;
					break;
				}
				
				if (p_theDimSel.Session.NamedSets[anInput.enteredValue] == null)
				{
					gotValidValue = true;
				}
				else
				{
					MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"There is already a named set called {0}"),anInput.enteredValue),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Error"));
					gotValidValue = false;
				}
				if (anInput.enteredValue == "")
				{
					MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Please enter a name"),TerminologyManager._MSG_(TerminologyManager.TextType.TITLE,"Error"));
					gotValidValue = false;
				}
			}
			if (anInput.result == true && aMemSet != null && aMemSet.HasContent == true)
			{
				aNamedSet = p_theDimSel.Session.NamedSets.CreateNamedSetFromSet(anInput.enteredValue,aMemSet,IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_USER,anInput.enteredValue,null);
				aNamedSet.DimensionNames = p_theDimSel.Dimension.Name;
				aNamedSet.HierarchyName = p_theDimSel.Name;
				aNode = this.trvMembers.Nodes.Add(aNamedSet.Caption);
				aNode.Tag = aNamedSet;
				aNode.ImageIndex = 14;
				aNode.SelectedImageIndex = 14;
			}
		}

		/// <summary>
		/// Flips the rule's Enabled flag from the item's current state and sets Checked itself;
		/// loadingList keeps the nested ItemCheck raised by that assignment from flipping the rule
		/// again.
		/// </summary>
		private void lstSelections_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (this.loadingList == false)
			{
				this.loadingList = true;
				IAEngine.IAUserCommand.IADimRule aRule;
				aRule = (IAEngine.IAUserCommand.IADimRule)this.lstSelections.Items[e.Index].Tag;
				if (e.CurrentValue == CheckState.Checked)
				{
					this.lstSelections.Items[e.Index].Checked = false;
					aRule.Enabled = false;
				}
				else
				{
					this.lstSelections.Items[e.Index].Checked = true;
					aRule.Enabled = true;
				}
				this.loadingList = false;
				createMergedMemberSet();
				if (OnSelectionChanged != null)
				{
					OnSelectionChanged();
				}
			}
		}

		/// <summary>
		/// For each selected find result the ancestor chain is built root first and the ancestors
		/// that have nodes are expanded.
		/// </summary>
		private void butLocate_Click(object sender, System.EventArgs e)
		{
			if (this.lstFind.Items.Count > 0 && this.lstFind.SelectedItems != null)
			{
				this.Cursor = Cursors.WaitCursor;
				this.SuspendLayout();
				int i;
				IAEngine.IAUserSession.IAMember aParMem;
				int j;
				IAEngine.IAUserSession.IAMember aMem;
				ArrayList selected = new ArrayList();
				
				this.trvMembers.BeginUpdate();
				for (i=0;i<this.lstFind.Items.Count;i++)
				{
					if (this.lstFind.Items[i].Selected &&
						lstFind.Items[i].Tag.GetType() != typeof(IAMore))
					{
						aMem = (IAEngine.IAUserSession.IAMember)this.lstFind.Items[i].Tag;
						ArrayList aList = new ArrayList();
						aParMem = aMem;
						
						while (aParMem != null)
						{
							aList.Insert(0,aParMem);
							aParMem = aParMem.ParentMember;
						}
						
						TreeNode aNode;
						bool foundSeek = false;
						for (j = 0;j<aList.Count-1;j++)
						{
							aMem = (IAEngine.IAUserSession.IAMember)aList[j];
							
							aNode = this.getMembersNode(aMem);
							if (aNode != null)
							{
								if (aNode.IsExpanded == false)
								{
									aNode.Expand();
								}
							}
							else
							{
								// When an ancestor has no node, the last child of its parent's
								// node is selected instead, which is the more node when that
								// parent's children were paged.
								aMem = aMem.ParentMember;
								aNode = this.getMembersNode(aMem);
								if (aNode != null)
								{
									selected.Add(aNode.LastNode);
								}
								foundSeek = true;
								break;
							}
						}
						if (foundSeek == false)
						{
							aNode = this.getMembersNode(aMem);
							if (aNode != null)
							{
								selected.Add(aNode);
							}
							else
							{
								aMem = aMem.ParentMember;
								aNode = this.getMembersNode(aMem);
								if (aNode != null)
								{
									selected.Add(aNode.LastNode);
								}
							}
						}
					}
				}
				// The found nodes replace the selection, the first is scrolled into view, and the
				// member set and listeners are updated.
				this.trvMembers.clearSelections();
				this.trvMembers.SelectedNodes = selected;
				if (selected.Count > 0)
				{
					TreeNode firstNode = (TreeNode)selected[0];
					firstNode.EnsureVisible();
				}
				this.trvMembers.EndUpdate();
				this.trvMembers.Focus();
				this.makeExplicitMemberSet();
				if (OnSelectionChanged != null)
				{
					OnSelectionChanged();
				}
				this.ResumeLayout();
				this.Cursor = Cursors.Default;

			}

		}

		/// <summary>
		/// Ends the half-second red flash started by flashCustomSelectionWarning by restoring black
		/// text and stopping the timer.
		/// </summary>
		private void tmrWarn_Tick(object sender, System.EventArgs e)
		{
			this.lblCustSel.ForeColor = Color.Black;
			this.lblSelectionCaption.ForeColor = Color.Black;
			this.tmrWarn.Stop();
			this.tmrWarn.Enabled = false;
		}

		#region Draw Methods

		/// <summary>
		/// Refreshes the property combo, then draws the top level only if the tree is empty. The
		/// measures hierarchy goes to drawMeasuresMembers; otherwise calculated members go under a
		/// Calculations root and regular members at root with placeholders and a more node,
		/// followed by this dimension's named sets.
		/// </summary>
		private void drawMembers(bool drawHierarchies)
		{
			hierarchiesVisible = false;
			int i,j;
			IAEngine.IAUserSession.IAMember aMem;
			IAEngine.IAUserSession.IAMemberSet aMemSet;
			TreeNode aNode;
			TreeNode aMoreNode;
			int levNo;
			IAEngine.IAUserSession.IAHierarchy aHier;
			IAEngine.IAUserSession.IALevel aLevel;
			IAMemberNode memberNode;
			IAEngine.IAUserSession.IANamedSet aSet;
			IAEngine.IAUserSession.IACalcMember aCalcMem;
			
			int levelNo;
			IAEngine.IAUserSession.IALevel aLev;
			IAEngine.IAUserSession.IAUserProperty aProp;
			IAEngine.IAUserSession.IAHierarchy aHier1;
			int activeIndex = 0;
			
			aHier1 = this.p_theDimSel.Hierarchy;
			this.cmbProperties.Items.Clear();
			this.cmbProperties.Items.Add("No Display Property");
			// Lists each distinct user property caption of every level once, and remembers the
			// index of the one that is the current caption property.
			for (levelNo=0;levelNo<aHier1.Levels.Count;levelNo++)
			{
				aLev = aHier1.Levels[levelNo];
				for (j=0;j<aLev.UserProperties.Count;j++)
				{
					aProp = aLev.UserProperties[j];
					if (cmbProperties.Items.IndexOf(aProp.Caption) == -1)
					{
						cmbProperties.Items.Add(aProp.Caption);
						if (aProp.Caption == aHier1.Session.GetCaptionProperty(aHier1.Name))
						{
							activeIndex = cmbProperties.Items.Count - 1;
						}
					}
				}
			}

			// A combo holding only the "No Display Property" entry is hidden. Setting
			// SelectedIndex raises cmbProperties_SelectedIndexChanged, which writes the caption
			// property and refreshes node texts.
			if (cmbProperties.Items.Count > 1)
			{
				cmbProperties.SelectedIndex = activeIndex;
				this.cmbProperties.Visible = true;
				this.propertiesVisible = true;
			}
			else
			{
				this.cmbProperties.Visible = false;
				this.propertiesVisible = false;
			}
			
			if (!this.hierarchiesVisible && !this.propertiesVisible)
			{
				this.trvMembers.Top = 0;
				this.trvMembers.Height = this.pnlTop.Height - 24;
			}
			else
			{
				this.trvMembers.Top = 24;
				this.trvMembers.Height = this.pnlTop.Height - 48;
			}
			this.trvMembers.Top = 24;
			this.trvMembers.Height = this.pnlTop.Height - 48;
			aHier = this.p_theDimSel.Hierarchy;
			aLevel = (IAEngine.IAUserSession.IALevel)aHier.Levels[0];
			
			// A populated tree is left as is; setHierarchy and connect clear it first to force a
			// redraw.
			if (this.trvMembers.Nodes.Count == 0)
			{
				this.trvMembers.BeginUpdate();
				this.trvMembers.Nodes.Clear();
				if (aLevel != null)
				{
					if (this.p_theDimSel.Hierarchy.Name.StartsWith("[Measures]") == true)
					{
						drawMeasuresMembers(aLevel);
					}
					else
					{
						bool moreVisible = false;
						// One page plus one member is requested so an overflow can be detected.
						aMemSet = aLevel.GetMembers(0,maxDisplay + 1);
						int end = aMemSet.CalculatedMembers.Count;
						// Calculated members are drawn first, capped at maxDisplay, each added to
						// the tree selection with image 20 for global scope or 21 otherwise.
						if (end > 0)
						{
							if (end > maxDisplay)
							{
								moreVisible = true;
								end = maxDisplay;
							}
							for (i = 0;i<end;i++)
							{
								aMem = (IAEngine.IAUserSession.IAMember)aMemSet.CalculatedMembers[i];
								aNode = null;
								levNo = 0;
								if (calcMemNod == null)
								{
									calcMemNod = this.trvMembers.Nodes.Add("Calculations Root","Calculations");
									calcMemNod.ImageIndex = 13;
									calcMemNod.SelectedImageIndex = 13;
									calcMemNod.Tag = calcMemNod;
								}
								aNode = calcMemNod.Nodes.Add(aMem.Caption);
								aCalcMem = p_theDimSel.Session.CalcMembers[aMem.Name];
								if (aCalcMem.Scope == IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL)
								{
									levNo = 20;
								}
								else
								{
									levNo = 21;
								}
								memberNode = new IAMemberNode();
								memberNode.theMember = aCalcMem;
								memberNode.theNode = aNode;
								this.p_memberNodeList.Add(memberNode);
								aNode.Tag = aCalcMem;
								this.trvMembers.SelectedNodes.Add(aNode);
								if (aNode != null)
								{
									aNode.ImageIndex = levNo;
									aNode.SelectedImageIndex = levNo;
								}
								
							}
							if (moreVisible == true)
							{
								aMoreNode = calcMemNod.Nodes.Add(more );
								aMoreNode.Tag = new IAMore(maxDisplay);
								aMoreNode.ImageIndex = 17;
								aMoreNode.SelectedImageIndex = 17;
							}
							moreVisible = false;
						}
						
						// Regular members are counted as the total fetched minus the calculated
						// ones, which GetMembers adds ahead of the fetched page. With 101 regular
						// and 3 calculated, cnt is 101, more than a page of 100, so a "more" node is added.
						int cnt = aMemSet.Count - aMemSet.CalculatedMembers.Count;
						moreVisible = false;
						if (cnt > maxDisplay)
						{
							moreVisible = true;
							end = maxDisplay;
						}
						else
						{
							end = cnt;
						}
						// i walks the fetched set and j2 counts regular members drawn; calculated
						// members advance only i, and i reaching the end of the set stops the loop
						// early.
						i = 0;
						int j2 = 0;
						while (j2 < end)
						{
							if (i >= aMemSet.Count)
							{
								break;
							}
							aMem = aMemSet[i];
							aNode = null;
							levNo = 0;
							if (aMem.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
							{
								i++;
								continue;
							}
							else
							{
								aMem = aMemSet[i];
								aNode = this.trvMembers.Nodes.Add(aMem.Caption);
								if (aMem.LevelNumber<12)
								{
									levNo = aMem.LevelNumber;
								}
								else
								{
									levNo = 11;
								}
								memberNode = new IAMemberNode();
								memberNode.theMember = aMem;
								memberNode.theNode = aNode;
								p_memberNodeList.Add(memberNode);
								aNode.Tag = aMem;
								j2++;
								i++;
								if (aNode != null)
								{
									aNode.ImageIndex = levNo;
									aNode.SelectedImageIndex = levNo;
									// Parents get a placeholder child so they show an expand
									// glyph; KPIs get none.
									if (aMem.IsParent == true &&
										aMem.GetType() != typeof(IAEngine.IAUserSession.IAKpi))
									{
										aMoreNode = aNode.Nodes.Add("__placeHolder__");
										aMoreNode.Tag = aMoreNode;
									}
								}
							}
						}
						if (moreVisible)
						{
							aMoreNode = this.trvMembers.Nodes.Add(more );
							// The root more node is tagged with position maxDisplay, so the next
							// page starts right after the first.
							aMoreNode.Tag = new IAMore(maxDisplay);
							aMoreNode.ImageIndex = 17;
							aMoreNode.SelectedImageIndex = 17;
						}
					}
				}
				// A named set is listed when its dimension name, bracketed if needed, equals this
				// dimension's name and its hierarchy name equals this selection's name with all
				// square brackets stripped from both. Hierarchy [Time].[Year] and selection
				// [Time].[Year] both become Time.Year and match.
				int noMems = this.p_theDimSel.Session.NamedSets.Count;
				for (i = 0; i < noMems; i++)
				{
					aSet = this.p_theDimSel.Session.NamedSets[i];
					// This bit checks that the named set exists in the current dimension
					// and Heirarchy, otherwise a crash occurs.
					string tmpdimNames = aSet.DimensionNames;
					string tmphierNames = aSet.HierarchyName;
					if (tmpdimNames != null)
					{
						string dimName;
						if (!tmpdimNames.StartsWith("["))
						{
							dimName = "[" + tmpdimNames + "]";
						}
						else
						{
							dimName = tmpdimNames;
						}
							
						string hierName = this.p_theDimSel.Name.Replace("[","");
						hierName = hierName.Replace("]","");
						tmphierNames = tmphierNames.Replace("[","");
						tmphierNames = tmphierNames.Replace("]","");
						if (dimName == this.p_theDimSel.Dimension.Name && tmphierNames == hierName)
						{
							aNode = this.trvMembers.Nodes.Add(aSet.Caption);
							aNode.Tag = aSet;
							if (aSet.Scope == IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL)
							{
								aNode.ImageIndex = 15;
								aNode.SelectedImageIndex = 15;
							}
							else
							{
								aNode.ImageIndex = 14;
								aNode.SelectedImageIndex = 14;
							}
						}
					}
				}
				this.trvMembers.EndUpdate();
			}
		}

		/// <summary>
		/// Draws the measures tree: non-global calculated measures under a keyed Calculations root,
		/// then each measure under its measure group and optional display folder, then each KPI
		/// with child nodes for value, goal, status and trend. Non-global calculated measures are
		/// skipped in the second pass, since the first pass drew them.
		/// </summary>
		private void drawMeasuresMembers(IAEngine.IAUserSession.IALevel theLev)
		{
			TreeNode aNode;
			TreeNode aParentNode;
			IAMemberNode memberNode;

			// Get All CalcMembers
			IAEngine.IAUserSession.IAMemberSet aMemSet = theLev.GetCalcMembersforMeasures();
			
			// Only root nodes are searched by key, so a Calculations root left from an earlier
			// draw is reused.
			TreeNode[] foundNodes = this.trvMembers.Nodes.Find("Calculations Root",false);
			if (foundNodes.Length == 0)
			{
				calcMemNod = this.trvMembers.Nodes.Add("Calculations Root","Calculations");
				calcMemNod.ImageIndex = 13;
				calcMemNod.SelectedImageIndex = 13;
				calcMemNod.Tag = calcMemNod;
			}
			else
			{
				calcMemNod = foundNodes[0];
			}
			IAEngine.IAUserSession.IAMember aMem;
			IAEngine.IAUserSession.IACalcMember aCalcMem;
			for (int i=0;i<aMemSet.Count;i++)
			{
				aMem = (IAEngine.IAUserSession.IAMember)aMemSet[i];
				aCalcMem = p_theDimSel.Session.CalcMembers[aMem.Name];
				if (aCalcMem.Scope != IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL )
				{
					aNode = calcMemNod.Nodes.Add(aMem.UniqueName,aMem.Caption);
					aNode.ImageIndex = 21;
					memberNode = new IAMemberNode();
					memberNode.theMember = aCalcMem;
					memberNode.theNode = aNode;
					this.p_memberNodeList.Add(memberNode);
					aNode.Tag = aCalcMem;
				}
			}
			// Draw Measures
			string measureGroupName;
			string displayFolderName;
			IAEngine.IAUserSession.IAMeasures aMeasures = this.theAxis.Session.Measures;
			for (int i=0;i<aMeasures.Count;i++)
			{
				if (aMeasures[i].isCalculatedMeasure)
				{
					IAEngine.IAUserSession.IACalcMember calcMem = this.p_theDimSel.Session.CalcMembers[aMeasures[i].Name];
					if (calcMem != null)
					{
						if (calcMem.Scope != IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL )
						{
							continue;
						}
					}
				}
				IAEngine.IAUserSession.IAMember aMemMeasure = aMeasures[i].Member;
				measureGroupName = aMeasures[i].MeasureGroup;
				// getTreeNode finds or creates the group node at root by its name key, so measures
				// of the same group share one node.
				aParentNode = getTreeNode(measureGroupName,null,19,new IAMeasureGroupNode());
				displayFolderName = aMeasures[i].DisplayFolder;
				if (String.IsNullOrEmpty(displayFolderName))
				{
					aNode = aParentNode.Nodes.Add(aMemMeasure.UniqueName,aMemMeasure.Caption);
				}
				else
				{
					TreeNode displayFolderNode = getTreeNode(displayFolderName,aParentNode,22,new IADisplayFolderNode());
					aNode = displayFolderNode.Nodes.Add(aMemMeasure.UniqueName,aMemMeasure.Caption);
				}
				if (aMeasures[i].isCalculatedMeasure)
				{
					aNode.ImageIndex = 20;
				}
				else if (aMemMeasure.LevelNumber<12)
				{
					aNode.ImageIndex = aMemMeasure.LevelNumber;
				}
				else
				{
					aNode.ImageIndex = 11;
				}
				memberNode = new IAMemberNode();
				memberNode.theMember = aMemMeasure;
				memberNode.theNode = aNode;
				this.p_memberNodeList.Add(memberNode);
				aNode.Tag = aMemMeasure;
				
			}

			// Draw KPIs
			IAEngine.IAUserSession.IAKpis aKpis = this.theAxis.Session.Kpis;
			for (int i=0;i<aKpis.Count;i++)
			{
				IAEngine.IAUserSession.IAKpi aKpi = aKpis[i];
				measureGroupName = aKpi.MeasureGroup;
				aParentNode = getTreeNode(measureGroupName,null,19,new IAMeasureGroupNode());
				displayFolderName = aKpi.DisplayFolder;
				if (String.IsNullOrEmpty(displayFolderName))
				{
					aNode = aParentNode.Nodes.Add(aKpi.UniqueName,aKpi.Caption);
				}
				else
				{
					TreeNode displayFolderNode = getTreeNode(displayFolderName,aParentNode,22,new IADisplayFolderNode());
					aNode = displayFolderNode.Nodes.Add(aKpi.UniqueName,aKpi.Caption);
				}
				aNode.ImageIndex = 18;
				aNode.Tag = aKpi;

				// Each part node is tagged with its own member, but its IAMemberNode points at the
				// KPI node, so getMembersNode returns the KPI node for any part.
				TreeNode memberValueNode = aNode.Nodes.Add(aKpi.MemberValue.Caption);
				memberNode = new IAMemberNode();
				memberNode.theMember = aKpi.MemberValue;
				memberNode.theNode = aNode;
				this.p_memberNodeList.Add(memberNode);
				memberValueNode.Tag = aKpi.MemberValue;

				TreeNode memberGoalNode = aNode.Nodes.Add(aKpi.MemberGoal.Caption);
				memberNode = new IAMemberNode();
				memberNode.theMember = aKpi.MemberGoal;
				memberNode.theNode = aNode;
				this.p_memberNodeList.Add(memberNode);
				memberGoalNode.Tag = aKpi.MemberGoal;

				TreeNode memberStatusNode = aNode.Nodes.Add(aKpi.MemberStatus.Caption);
				memberNode = new IAMemberNode();
				memberNode.theMember = aKpi.MemberStatus;
				memberNode.theNode = aNode;
				this.p_memberNodeList.Add(memberNode);
				memberStatusNode.Tag = aKpi.MemberStatus;

				TreeNode memberTrendNode = aNode.Nodes.Add(aKpi.MemberTrend.Caption);
				memberNode = new IAMemberNode();
				memberNode.theMember = aKpi.MemberTrend;
				memberNode.theNode = aNode;
				this.p_memberNodeList.Add(memberNode);
				memberTrendNode.Tag = aKpi.MemberTrend;
			}

		}
		/// <summary>
		/// Finds a root node keyed by the group name or creates one with image 19, tagged with
		/// itself.
		/// </summary>
		private TreeNode getmeasureGroupNode(string groupName)
		{
			TreeNode aParentNode;

			TreeNode[] foundNodes = this.trvMembers.Nodes.Find(groupName,false);
			if (foundNodes.Length == 0)
			{
				aParentNode = this.trvMembers.Nodes.Add(groupName,groupName);
				aParentNode.ImageIndex = 19;
				aParentNode.SelectedImageIndex = 19;
				aParentNode.Tag = aParentNode;
			}
			else
			{
				aParentNode = (TreeNode)foundNodes.GetValue(0);
			}
			return aParentNode;
		}
		/// <summary>
		/// Find-or-create by key among root nodes or a parent's direct children; a new node uses
		/// the name as key and text and gets the given image and tag, while an existing node keeps
		/// its own.
		/// </summary>
		private TreeNode getTreeNode(string nodeName,TreeNode parent,int imageIndex,IANode nodeTag)
		{
			TreeNode aTreeNode;
			TreeNode[] foundNodes;
			if (parent == null)
			{
				foundNodes = this.trvMembers.Nodes.Find(nodeName,false);
			}
			else
			{
				foundNodes = parent.Nodes.Find(nodeName,false);
			}
			if (foundNodes.Length == 0)
			{
				if (parent == null)
				{
					aTreeNode = this.trvMembers.Nodes.Add(nodeName,nodeName);
				}
				else
				{
					aTreeNode = parent.Nodes.Add(nodeName,nodeName);
				}
				aTreeNode.ImageIndex = imageIndex;
				aTreeNode.SelectedImageIndex = imageIndex;
				aTreeNode.Tag = nodeTag;
			}
			else
			{
				aTreeNode = (TreeNode)foundNodes.GetValue(0);
			}
			return aTreeNode;
		}
		/// <summary>
		/// Maps an engine object to its drawn node by name: calculated members, and formula members
		/// known to the session, use the calculated member's name; plain and icon members use their
		/// own. The list is scanned in insertion order and the first matching pair wins; null
		/// returns null.
		/// </summary>
		private TreeNode getMembersNode(object aMember)
		{
			int i;
			IAMemberNode memberNode;
			object TestMember;
			IAEngine.IAUserSession.IAMember TestAsMember;
			IAEngine.IAUserSession.IACalcMember testAsCalcMember;
			string memberName = "";

			if (aMember == null)
				return null;
			if (aMember.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
			{
				memberName = ((IAEngine.IAUserSession.IACalcMember)aMember).Name;
			}
			else if (aMember.GetType() == typeof(IAEngine.IAUserSession.IAMember) ||
				aMember.GetType() == typeof(IAEngine.IAUserSession.IAIconMember))
			{
				IAEngine.IAUserSession.IAMember aMem = (IAEngine.IAUserSession.IAMember)aMember;
				if (aMem.MemberType == IAEngine.IAEngineEnum.IAMemberTypes.MDMEMBER_TYPE_FORMULA)
				{
					IAEngine.IAUserSession.IACalcMember aCalcMem = aMem.Session.CalcMembers[aMem.Name];
					if (aCalcMem != null)
					{
						memberName = aCalcMem.Name;
					}
					else
					{
						memberName = aMem.Name;
					}
				}
				else
				{
					memberName = ((IAEngine.IAUserSession.IAMember)aMember).Name;
				}
			}
			for (i=0;i<this.p_memberNodeList.Count;i++)
			{
				memberNode = (IAMemberNode)this.p_memberNodeList[i];
				TestMember = memberNode.theMember;

				if (TestMember.GetType() == typeof(IAEngine.IAUserSession.IAMember) || TestMember.GetType() == typeof(IAEngine.IAUserSession.IAIconMember))
				{
					if (TestMember.GetType() == typeof(IAEngine.IAUserSession.IAIconMember))
					{
						TestAsMember = (IAEngine.IAUserSession.IAIconMember)TestMember;
					}
					else
					{
						TestAsMember = (IAEngine.IAUserSession.IAMember)TestMember;
					}
					if (TestAsMember.Name == memberName)
					{
						return memberNode.theNode;
					}
				}
				if (TestMember.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					testAsCalcMember = (IAEngine.IAUserSession.IACalcMember)TestMember;
					if (testAsCalcMember.Name == memberName)
					{
						return memberNode.theNode;
					}
				}
			}
			return null;
		}
		/// <summary>
		/// Removes the first p_memberNodeList pair whose member name matches, using the naming
		/// rules of getMembersNode; the tree node itself stays in the tree.
		/// </summary>
		private void deleteMemberNode(object aMember)
		{
			int i;
			IAMemberNode memberNode;
			object TestMember;
			IAEngine.IAUserSession.IAMember TestAsMember;
			IAEngine.IAUserSession.IACalcMember testAsCalcMember;
			string memberName = "";
			if (aMember.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
			{
				memberName = ((IAEngine.IAUserSession.IACalcMember)aMember).Name;
			}
			else if (aMember.GetType() == typeof(IAEngine.IAUserSession.IAMember))
			{
				IAEngine.IAUserSession.IAMember aMem = (IAEngine.IAUserSession.IAMember)aMember;
				if (aMem.MemberType == IAEngine.IAEngineEnum.IAMemberTypes.MDMEMBER_TYPE_FORMULA)
				{
					IAEngine.IAUserSession.IACalcMember aCalcMem = aMem.Session.CalcMembers[aMem.Name];
					memberName = aCalcMem.Name;
				}
				else
				{
					memberName = ((IAEngine.IAUserSession.IAMember)aMember).Name;
				}
			}
			for (i=0;i<this.p_memberNodeList.Count;i++)
			{
				memberNode = (IAMemberNode)this.p_memberNodeList[i];
				TestMember = memberNode.theMember;

				if (TestMember.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					TestAsMember = (IAEngine.IAUserSession.IAMember)TestMember;
					if (TestAsMember.Name == memberName)
					{
						this.p_memberNodeList.RemoveAt(i);
						return;
					}
				}
				if (TestMember.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					testAsCalcMember = (IAEngine.IAUserSession.IACalcMember)TestMember;
					if (testAsCalcMember.Name == memberName)
					{
						this.p_memberNodeList.RemoveAt(i);
						return;
					}
				}
			}
		}


	

		#endregion 

		#region Selection Methods


		private void createMergedMemberSet()
		{
		}
		/// <summary>
		/// When no rule is checked, replaces the selection's MemberSet with a set built from the
		/// selected nodes: members, named sets, calculated members, KPI members and icon members.
		/// KPI status and trend members and icon members are also added to the selection's
		/// IconMembers. With a checked rule nothing changes.
		/// </summary>
		private void makeExplicitMemberSet()
		{
			if (this.lstSelections.CheckedItems.Count == 0)
			{
				IAEngine.IAUserSession.IAMemberSet aMemSet = this.p_theDimSel.Session.CreateMemberSet();
				IAEngine.IAUserSession.IAMember aMem;
				IAEngine.IAUserSession.IANamedSet aSet;
				IAEngine.IAUserSession.IACalcMember aCalcMem;
				IAEngine.IAUserSession.IAKpi aKpi;
				TreeNode aNode;
				for (int i=0;i<trvMembers.SelectedNodes.Count;i++)
				{
					aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
					{
						aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
						aMemSet.AsOperations.AddMember(aMem);
					}
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
					{
						aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
						aMemSet.AddNamedSet(aSet);
					}
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
					{
						aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
						aMemSet.AddCalcMember(aCalcMem);
					}
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAKpi))
					{
						aKpi = (IAEngine.IAUserSession.IAKpi)aNode.Tag;
						aMemSet.AddKpiMembers(aKpi);
						this.p_theDimSel.IconMembers.Add(aKpi.MemberStatus);
						this.p_theDimSel.IconMembers.Add(aKpi.MemberTrend);
					}
					if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAIconMember))
					{
						aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
						aMemSet.AsOperations.AddMember(aMem);
						this.p_theDimSel.IconMembers.Add((IAEngine.IAUserSession.IAIconMember)aMem);
					}
				}
				p_theDimSel.MemberSet = aMemSet;
			}
		}

		/// <summary>
		/// Adds a checked, enabled rule with the given description and set through AddDimRule and
		/// shows the rules panel; a null set adds nothing. loadingList is held for the whole call,
		/// and the change events fire whether or not a rule was added.
		/// </summary>
		private void addMemberSet(string description,IAEngine.IAUserSession.IAMemberSet aMemSet)
		{
			this.loadingList = true;
			if (aMemSet != null)
			{
				ListViewItem anItem = this.lstSelections.Items.Add(description);
				IAEngine.IAUserCommand.IADimRule anAdditionRule;
				anAdditionRule = this.p_theDimSel.AddDimRule();
				anAdditionRule.Description = description;
				anAdditionRule.MemberSet = aMemSet;
				anAdditionRule.Enabled = true;
				anItem.Tag = anAdditionRule;
				anItem.Checked = true;

				splSelections.Visible = true;
				pnlSelections.Visible = true;
			}

			this.showCustomSelectionStatus();
			createMergedMemberSet();
			raiseSelectionRulesChanged();
			this.loadingList = false;
		}

		/// <summary>
		/// False as soon as a named set, calculated member or formula member is selected; any other
		/// tag counts as real, and an empty selection returns true.
		/// </summary>
		private bool onlyRealMembersSelected()
		{
			for (int i = 0; i < this.trvMembers.SelectedNodes.Count; i++)
			{
				TreeNode aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					return false;
				}
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					return false;
				}
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					IAEngine.IAUserSession.IAMember aMember = (IAEngine.IAUserSession.IAMember)aNode.Tag;
					if (aMember.MemberType == IAEngine.IAEngineEnum.IAMemberTypes.MDMEMBER_TYPE_FORMULA)
					{
						return false;
					}
				}
			}
			return true;
		}
		/// <summary>
		/// False only when a named set is selected; an empty selection returns true.
		/// </summary>
		private bool onlyMembersSelected()
		{
			for (int i = 0; i < this.trvMembers.SelectedNodes.Count; i++)
			{
				TreeNode aNode = (TreeNode)this.trvMembers.SelectedNodes[i];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					return false;
				}
			}
			return true;
		}
		/// <summary>
		/// Replaces the member set with one holding only the dimension's default member.
		/// </summary>
		private void ReduceToFirstMember()
		{
			IAEngine.IAUserSession.IAMemberSet aMemSet = p_theDimSel.Session.CreateMemberSet();
			IAEngine.IAUserSession.IAMember aMem = p_theDimSel.Dimension.DefaultMember;
			aMemSet.Add(aMem);
			p_theDimSel.MemberSet = aMemSet;
		}

		/// <summary>
		/// Resets both lists, hides the rules panel, empties the tree and its selection, redraws
		/// from the bound selection's hierarchy and selects the first root node.
		/// </summary>
		private void setHierarchy(IAEngine.IAUserSession.IAHierarchy aHier)
		{
			p_expandList.Clear();
			p_memberNodeList.Clear();
			this.pnlSelections.Visible = false;
			this.splSelections.Visible = false;
			this.trvMembers.BeginUpdate();
			this.trvMembers.Nodes.Clear();
			this.trvMembers.EndUpdate();
			this.calcMemNod = null;
			this.trvMembers.clearSelections();
			this.drawMembers(true);
			if (this.trvMembers.Nodes.Count > 0)
			{
				this.trvMembers.SelectedNode = this.trvMembers.Nodes[0];
			}
		}

		/// <summary>
		/// Refreshes node texts from the tagged objects' captions after the caption property
		/// changes: root nodes here, their descendants through changeNodeCaption.
		/// </summary>
		private void redrawCaptions()
		{
			for (int i=0;i<this.trvMembers.Nodes.Count;i++)
			{
				TreeNode aNod = this.trvMembers.Nodes[i];
				if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					IAEngine.IAUserSession.IAMember aMem = (IAEngine.IAUserSession.IAMember)aNod.Tag;
					aNod.Text = aMem.Caption;
				}
				if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					IAEngine.IAUserSession.IANamedSet aSet = (IAEngine.IAUserSession.IANamedSet)aNod.Tag;
					aNod.Text = aSet.Caption;
				}
				if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					IAEngine.IAUserSession.IACalcMember aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNod.Tag;
					aNod.Text = aCalcMem.Caption;
				}
				this.changeNodeCaption(aNod);
			}
		}

		/// <summary>
		/// Recurses through all descendants, updating member nodes from their tag's caption; the
		/// named set and calculated member branches test the parent's tag type.
		/// </summary>
		private void changeNodeCaption(TreeNode aNod)
		{
			for (int i=0;i<aNod.Nodes.Count;i++)
			{
				TreeNode aNode = aNod.Nodes[i];
				if (aNode.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					IAEngine.IAUserSession.IAMember aMem = (IAEngine.IAUserSession.IAMember)aNode.Tag;
					aNode.Text = aMem.Caption;
				}
				if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					IAEngine.IAUserSession.IANamedSet aSet = (IAEngine.IAUserSession.IANamedSet)aNode.Tag;
					aNode.Text = aSet.Caption;
				}
				if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					IAEngine.IAUserSession.IACalcMember aCalcMem = (IAEngine.IAUserSession.IACalcMember)aNode.Tag;
					aNode.Text = aCalcMem.Caption;
				}
				this.changeNodeCaption(aNode);
			}
		}

		public delegate void selectionChangedHandler();
		public delegate void selectionRulesChangedHandler(IAEngine.IAUserCommand.IADimSelection theDimensionSelection);

		/// <summary>
		/// Fires the rules event with the bound selection first, then the general selection event.
		/// </summary>
		private void raiseSelectionRulesChanged()
		{
			if (this.OnSelectionRulesChanged != null)
			{
				this.OnSelectionRulesChanged(this.p_theDimSel);
			}
			if (this.OnSelectionChanged != null)
			{
				this.OnSelectionChanged();
			}
		}

		/// <summary>
		/// Removes a deleted calculated member or named set by name from every member set of the
		/// selection.
		/// </summary>
		private void removeFromMemberSet(object o)
		{
			for (int i = 0;i < this.p_theDimSel.MemberSets.Count;i++)
			{
				IAEngine.IAUserSession.IAMemberSet aMemSet = this.p_theDimSel.MemberSets[i];
				if (o.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					aMemSet.Remove(((IAEngine.IAUserSession.IACalcMember)o).Name);
				}
				if (o.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					aMemSet.Remove(((IAEngine.IAUserSession.IANamedSet)o).Name);
				}
			}
		}

		/// <summary>
		/// Show and Delete need both a tree selection and a selected rule, and stay disabled while
		/// hideMenu is set.
		/// </summary>
		private void enableSelectionButtons()
		{
			if (this.trvMembers.SelectedNodes.Count == 0 || this.hideMenu == true)
			{
				this.butShow.Enabled = false;
				this.butDelete.Enabled = false;
			}
			else if (this.lstSelections.SelectedItems != null && this.lstSelections.SelectedItems.Count != 0)
			{
				this.butShow.Enabled = true;
				this.butDelete.Enabled = true;
			}
			else
			{
				this.butShow.Enabled = false;
				this.butDelete.Enabled = false;
			}
	
		}

		private void showCustomSelectionStatus()
		{
			if (this.p_theDimSel.DimSelectionRules.Count == 0)
			{
				this.lblCustSel.Text = "";
			}
			else
			{
				this.lblCustSel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL,"Remove custom selections for individual selections");
			}
		}

		/// <summary>
		/// When any rule is checked the two labels turn red and the timer restarts; calling Stop
		/// before Start makes a repeated call begin a new 500 ms interval.
		/// </summary>
		private void flashCustomSelectionWarning()
		{
			if (this.lstSelections.CheckedItems.Count > 0)
			{
				this.lblCustSel.ForeColor = Color.Red;
				this.lblSelectionCaption.ForeColor = Color.Red;
				this.tmrWarn.Enabled = true;
				this.tmrWarn.Stop();
				this.tmrWarn.Start();
			}
		}
		#endregion Selection Methods

		#region KeyEvents

		/// <summary>
		/// Records the selected item's name by tag type. A node of another type with no valid item
		/// in the whole selection resyncs the tree and returns. Otherwise, with no checked rule the
		/// member set is rebuilt and listeners told, and for anything but a named set the tree is
		/// resynced through showCurrentSelections.
		/// </summary>
		private void trvMembers_AfterSelect(TreeNode aNod)
		{
			if (aNod != null)
			{
				this.p_selectedItemName = "";
				if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
				{
					IAEngine.IAUserSession.IAMember aMem = (IAEngine.IAUserSession.IAMember)aNod.Tag;
					this.p_selectedItemName = aMem.Name;
				}
				else if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IANamedSet))
				{
					IAEngine.IAUserSession.IANamedSet aSet = (IAEngine.IAUserSession.IANamedSet)aNod.Tag;
					this.p_selectedItemName = aSet.Name;
				}
				else if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IACalcMember))
				{
					IAEngine.IAUserSession.IACalcMember aMem = (IAEngine.IAUserSession.IACalcMember)aNod.Tag;
					this.p_selectedItemName = aMem.Name;
				}
				else if (aNod.Tag.GetType() == typeof(IAEngine.IAUserSession.IAKpi))
				{
					IAEngine.IAUserSession.IAKpi aKpi = (IAEngine.IAUserSession.IAKpi)aNod.Tag;
					this.p_selectedItemName = aKpi.Name;
				}
				else if (SelectionContainsValidMember(this.trvMembers.SelectedNodes) == false)
				{
					this.showCurrentSelections();
					return;
				}
			}
			if (this.lstSelections.CheckedItems.Count == 0)
			{
				this.makeExplicitMemberSet();
				if (OnSelectionChanged != null)
				{
					OnSelectionChanged();
				}
			}
			if (aNod != null && aNod.Tag.GetType() != typeof(IAEngine.IAUserSession.IANamedSet))
			{
				this.showCurrentSelections();
			}
		}

		
		/// <summary>
		/// Replaces the tree's own key handling: Left and Right collapse or expand the first
		/// selected node, Up and Down step from the last selected node to the previous or next
		/// visible one, and Home and End select the first root or the deepest last node. Each move
		/// rebuilds the member set and notifies listeners.
		/// </summary>
		private void trvMembers_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			TreeNode aNode;

			switch (e.KeyCode)
			{
				case Keys.Left:
					if (this.trvMembers.SelectedNodes.Count > 0)
					{
						aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
						aNode.Collapse();
					}
					break;
				case Keys.Right:
					if (this.trvMembers.SelectedNodes.Count > 0)
					{
						aNode = (TreeNode)this.trvMembers.SelectedNodes[0];
						aNode.Expand();
					}
					break;
				case Keys.Up:
					IATreeView.IATreeView aTree = (IATreeView.IATreeView)sender;
					TreeNode aTreeNode = aTree.getLastSelected();
					if (aTreeNode == null && this.trvMembers.SelectedNodes.Count > 0)
					{
						aTreeNode = (TreeNode)this.trvMembers.SelectedNodes[0];
					}
					if (aTreeNode != null)
					{
						aNode = aTreeNode.PrevVisibleNode;
						if (aNode != null)
						{
							switch (e.Modifiers)
							{
								// With no modifier the selection restarts on the new node.
								case Keys.None:
									this.iShiftkey = 0;
									trvMembers.clearSelections();
									break;
								// The first Shift step in this direction restarts the range at the
								// current node; later steps in the same direction keep adding
								// nodes.
								case Keys.Shift:
									if (this.iShiftkey != 1)
									{
										this.iShiftkey = 1;
										trvMembers.clearSelections();
										if (this.trvMembers.SelectedNodes.Contains(aTreeNode) == false)
										{
											this.trvMembers.SelectedNodes.Add(aTreeNode);
										}
									}
									break;
								// Control from plain mode clears the selection; while already
								// stepping with Control, the node being left is deselected; after
								// Shift or Control+Space the mode switches and the selection is
								// kept.
								case Keys.Control:
									if (this.iShiftkey == 3)
									{
										this.trvMembers.SelectedNodes.Remove(aTreeNode);
									}
									else if (this.iShiftkey == 0)
									{
										this.iShiftkey = 3;
										trvMembers.clearSelections();
									}
									else if (this.iShiftkey == 1 || this.iShiftkey == 4)
									{
										this.iShiftkey = 3;
									}
									break;
							}
							if (this.trvMembers.SelectedNodes.Contains(aNode) == false)
							{
								this.trvMembers.SelectedNodes.Add(aNode);
							}
							aTree.setLastSelected(aNode);
							this.trvMembers.Refresh();
							this.makeExplicitMemberSet();
							if (OnSelectionChanged != null)
							{
								OnSelectionChanged();
							}
							trvMembers_AfterSelect(aNode);
						}
					}
					break;
				case Keys.Down:
					aTree = (IATreeView.IATreeView)sender;
					aTreeNode = aTree.getLastSelected();
					if (aTreeNode == null && this.trvMembers.SelectedNodes.Count > 0)
					{
						aTreeNode = (TreeNode)this.trvMembers.SelectedNodes[0];
					}
					if (aTreeNode != null)
					{
						aNode = aTreeNode.NextVisibleNode;
						if (aNode != null)
						{
							switch (e.Modifiers)
							{
								case Keys.None:
									this.iShiftkey = 0;
									trvMembers.clearSelections();
									break;
								case Keys.Shift:
									if (this.iShiftkey != 2)
									{
										this.iShiftkey = 2;
										trvMembers.clearSelections();
										if (this.trvMembers.SelectedNodes.Contains(aTreeNode) == false)
										{
											this.trvMembers.SelectedNodes.Add(aTreeNode);
										}
									}
									break;
								case Keys.Control:
									if (this.iShiftkey == 3)
									{
										this.trvMembers.SelectedNodes.Remove(aTreeNode);
									}
									else if (this.iShiftkey == 0)
									{
										this.iShiftkey = 3;
										trvMembers.clearSelections();
									}
									else if (this.iShiftkey == 2 || this.iShiftkey == 4)
									{
										this.iShiftkey = 3;
									}
									break;
							}
							if (this.trvMembers.SelectedNodes.Contains(aNode) == false)
							{
								this.trvMembers.SelectedNodes.Add(aNode);
							}
							aTree.setLastSelected(aNode);
							this.trvMembers.Refresh();
							this.makeExplicitMemberSet();
							if (OnSelectionChanged != null)
							{
								OnSelectionChanged();
							}
							trvMembers_AfterSelect(aNode);
						}
					}
					break;
				case Keys.Space:
					if (e.Modifiers == Keys.Control)
					{
						iShiftkey = 4;
					}
					break;
				case Keys.Home:
					if (this.trvMembers.Nodes.Count > 0)
					{
						aNode = this.trvMembers.Nodes[0];
						this.trvMembers.clearSelections();
						this.trvMembers.SelectedNodes.Add(aNode);
						this.trvMembers.Refresh();
						this.makeExplicitMemberSet();
						if (OnSelectionChanged != null)
						{
							OnSelectionChanged();
						}
					}
					break;
				case Keys.End:
					// GetNodeCount(false) counts root nodes only, so the index picks the last
					// root; getLastNode then expands down through last children.
					int noTreeNodes = this.trvMembers.GetNodeCount(false);
					if (this.trvMembers.Nodes.Count > 0)
					{
						aNode = getLastNode(this.trvMembers.Nodes[noTreeNodes - 1]);
						this.trvMembers.clearSelections();
						this.trvMembers.SelectedNodes.Add(aNode);
						this.trvMembers.Refresh();
						this.makeExplicitMemberSet();
						if (OnSelectionChanged != null)
						{
							OnSelectionChanged();
						}
					}
					break;
			}
			// Every key is marked handled, including keys with no case above.
			e.Handled = true;
			base.OnKeyDown(e);
		}

		/// <summary>
		/// Expands each level, which loads lazy children, then follows LastNode down until it
		/// reaches a node without children.
		/// </summary>
		private TreeNode getLastNode(TreeNode treeNode)
		{
			treeNode.Expand();
			TreeNode aNode = treeNode.LastNode;
			if (aNode.Nodes.Count > 0)
			{
				aNode = getLastNode(aNode);
			}
			return aNode;
		}
		#endregion

	}
}
