/*
 * Provides a dialog that browses two folder trees, a local file root read from the registry and a
 * central library reached through IAEngineServer.IACentralFiles, so the caller can pick a file to
 * run or open, choose where to save, or manage files. Every tree node and list item carries an
 * IADirectory or IAFile in its Tag, and that object's local flag decides whether an operation goes
 * to System.IO or to the central-files API. The caller sets action, fileSpec and showLocal, may
 * call connectToServer, then calls showStore to build the tree. After OK or Cancel hides the form,
 * the caller reads selectedFile, selectedLocal, selectedFileClaim and selectedTargetSubDir. Each
 * tree root is loaded two levels deep, and deeper levels are added when a node is first expanded.
 * After a paste, drop, delete or rename, the view is refreshed by re-running the folder-selection
 * handler, or by rebuilding the whole tree when folders changed.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using IACheckServer;
using ValmeVex.Utility;
using ValmeVex.Branding;

namespace IAStore
{
	public class frmStore : System.Windows.Forms.Form
	{
		public System.Windows.Forms.ToolBar tlbMain;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Panel pnlTop;
		private System.Windows.Forms.ListView lstFiles;
		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.Splitter splVert;
		private System.Windows.Forms.TreeView trvFolders;
		private System.Windows.Forms.Button butOK;
		/// <summary>
		/// Nodes whose grandchildren have already been loaded. trvFolders_AfterExpand checks this
		/// list so each node is filled only once. Both roots are added as soon as they are built
		/// because they already hold two levels. showStore creates the list, so showStore must run
		/// before any node can be expanded.
		/// </summary>
		private System.Collections.ArrayList p_expandList;
		/// <summary>
		/// Result path. For RunReport/OpenReport it is the chosen file's path. For SaveReport it is
		/// the selected folder path joined to the typed name, with .xls added if missing. It is
		/// empty after Cancel or when no single file was chosen.
		/// </summary>
		public string selectedFile;
		public string root;
		/// <summary>
		/// Search pattern used when filling the file list. On the local side the same pattern is
		/// also passed to Directory.GetDirectories, so it filters subfolder names as well as file
		/// names.
		/// </summary>
		public string fileSpec;
		private System.Windows.Forms.ToolBarButton tbbUp;
		private System.Windows.Forms.ToolBarButton tbbSep1;
		private System.Windows.Forms.ToolBarButton tbbCut;
		private System.Windows.Forms.ToolBarButton tbbCopy;
		private System.Windows.Forms.ToolBarButton tbbPaste;
		private System.Windows.Forms.ImageList imgToolbar;
		/// <summary>
		/// Value returned by IACentralFiles.Claim when OK is pressed on a server file. It is set to
		/// 0 when the Run/Open selection is not a single file. It is left untouched for local files
		/// and for SaveReport.
		/// </summary>
		public int selectedFileClaim;
		public System.Windows.Forms.Label lblTargetSubDir;
		public System.Windows.Forms.TextBox edtTargetSubDir;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.ImageList imgIcons;
		private System.Windows.Forms.ContextMenu pumFolder;
		private System.Windows.Forms.ContextMenu pumFile;
		private System.Windows.Forms.MenuItem pumFileDelete;
		private System.Windows.Forms.MenuItem pumFolderDelete;
		private System.Windows.Forms.ToolBarButton tbbRefresh;
		/// <summary>
		/// Copy of the target box text taken when OK accepts a Run/Open file, and emptied when the
		/// selection is not a single file.
		/// </summary>
		public string selectedTargetSubDir;
		/// <summary>
		/// Tags of the list items being dragged. While the list is non-empty,
		/// trvFolders_AfterSelect returns at once. This matters because DragOver and MouseMove keep
		/// moving the tree selection under the pointer, and without the early return each move
		/// would reload the file list. The list is emptied after a drop and on any click in the
		/// tree.
		/// </summary>
		private System.Collections.ArrayList dragItems;
		private System.Windows.Forms.MenuItem pumFileRename;
		private System.Windows.Forms.MenuItem pumFolderRename;
		/// <summary>
		/// Tree node that was selected before a drag or paste started. The selection moves during a
		/// drag, so the drop and paste handlers put this node back and refresh from it.
		/// </summary>
		private System.Windows.Forms.TreeNode preDragNod;
		/// <summary>
		/// Read only by showDirectories. When true, the Local root is added each time the tree is
		/// rebuilt.
		/// </summary>
		public bool showLocal;
		public bool selectedLocal;
		private System.Windows.Forms.ToolBarButton tbbServer;
		private System.Windows.Forms.ToolBarButton tbbSep2;
		/// <summary>
		/// Decides what butOK_Click writes to the result fields. It also decides whether
		/// enableOKBut and the double-click shortcut act at all.
		/// </summary>
		public eActions action;
		private System.Windows.Forms.ToolBarButton tbbNewFolder;
		/// <summary>
		/// Set by connectToServer or by a completed showServer. While it is true, every rebuild in
		/// showDirectories adds the Central root again.
		/// </summary>
		private bool serverShown;
		/// <summary>
		/// Pending clipboard lists. addItemsToList sets both to null before filling one of them, so
		/// at most one is non-null after any Cut or Copy. pasteItems uses whichever one is set.
		/// </summary>
		private System.Collections.ArrayList cutItems;
		private System.Collections.ArrayList copyItems;
	
		public frmStore()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Runs after InitializeComponent so the looked-up texts overwrite the designer's
			// English defaults.
			TranslateTexts();
		}

		/// <summary>
		/// Only marks the server tree as wanted. The Central root is built by the next
		/// showDirectories call, so this must be called before showStore to have an effect there.
		/// </summary>
		public void connectToServer()
		{
			serverShown = true;
		}

		/// <summary>
		/// Entry point once the caller has set action, fileSpec and showLocal. It starts a fresh
		/// expansion list and builds the tree. The result is always true because showDirectories
		/// never returns anything else.
		/// </summary>
		public bool showStore()
		{
			p_expandList = new ArrayList();
			return showDirectories();;
		}

		/// <summary>
		/// Write-only switch. Any assignment attaches both context menus, whatever the value. The
		/// value itself turns the three clipboard buttons on or off and hides Cancel when true.
		/// </summary>
		public bool forAdmin
		{
			set
			{
				tbbCut.Enabled = value;
				tbbCopy.Enabled = value;
				tbbPaste.Enabled = value;
				butCancel.Visible = !(value);
				lstFiles.ContextMenu = pumFile;
				trvFolders.ContextMenu = pumFolder;
			}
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
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmStore));
			this.tlbMain = new System.Windows.Forms.ToolBar();
			this.tbbServer = new System.Windows.Forms.ToolBarButton();
			this.tbbSep1 = new System.Windows.Forms.ToolBarButton();
			this.tbbUp = new System.Windows.Forms.ToolBarButton();
			this.tbbRefresh = new System.Windows.Forms.ToolBarButton();
			this.tbbNewFolder = new System.Windows.Forms.ToolBarButton();
			this.tbbSep2 = new System.Windows.Forms.ToolBarButton();
			this.tbbCut = new System.Windows.Forms.ToolBarButton();
			this.tbbCopy = new System.Windows.Forms.ToolBarButton();
			this.tbbPaste = new System.Windows.Forms.ToolBarButton();
			this.imgToolbar = new System.Windows.Forms.ImageList(this.components);
			this.imgIcons = new System.Windows.Forms.ImageList(this.components);
			this.pnlTop = new System.Windows.Forms.Panel();
			this.lstFiles = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.splVert = new System.Windows.Forms.Splitter();
			this.trvFolders = new System.Windows.Forms.TreeView();
			this.pumFile = new System.Windows.Forms.ContextMenu();
			this.pumFileDelete = new System.Windows.Forms.MenuItem();
			this.pumFileRename = new System.Windows.Forms.MenuItem();
			this.pumFolder = new System.Windows.Forms.ContextMenu();
			this.pumFolderDelete = new System.Windows.Forms.MenuItem();
			this.pumFolderRename = new System.Windows.Forms.MenuItem();
			this.butOK = new System.Windows.Forms.Button();
			this.lblTargetSubDir = new System.Windows.Forms.Label();
			this.edtTargetSubDir = new System.Windows.Forms.TextBox();
			this.butCancel = new System.Windows.Forms.Button();
			this.pnlTop.SuspendLayout();
			this.SuspendLayout();
			// 
			// tlbMain
			// 
			this.tlbMain.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.tlbMain.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																																							 this.tbbServer,
																																							 this.tbbSep1,
																																							 this.tbbUp,
																																							 this.tbbRefresh,
																																							 this.tbbNewFolder,
																																							 this.tbbSep2,
																																							 this.tbbCut,
																																							 this.tbbCopy,
																																							 this.tbbPaste});
			this.tlbMain.Divider = false;
			this.tlbMain.DropDownArrows = true;
			this.tlbMain.ImageList = this.imgToolbar;
			this.tlbMain.Location = new System.Drawing.Point(0, 0);
			this.tlbMain.Name = "tlbMain";
			this.tlbMain.ShowToolTips = true;
			this.tlbMain.Size = new System.Drawing.Size(536, 26);
			this.tlbMain.TabIndex = 1;
			this.tlbMain.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.tlbMain_ButtonClick);
			// 
			// tbbServer
			// 
			this.tbbServer.ImageIndex = 5;
			this.tbbServer.Name = "tbbServer";
			this.tbbServer.Tag = "SERVER";
			this.tbbServer.ToolTipText = "Show Server";
			// 
			// tbbSep1
			// 
			this.tbbSep1.Name = "tbbSep1";
			this.tbbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbUp
			// 
			this.tbbUp.Enabled = false;
			this.tbbUp.ImageIndex = 0;
			this.tbbUp.Name = "tbbUp";
			this.tbbUp.Tag = "UP";
			this.tbbUp.ToolTipText = "Show Parent";
			// 
			// tbbRefresh
			// 
			this.tbbRefresh.ImageIndex = 4;
			this.tbbRefresh.Name = "tbbRefresh";
			this.tbbRefresh.Tag = "REFRESH";
			this.tbbRefresh.ToolTipText = "Refresh";
			// 
			// tbbNewFolder
			// 
			this.tbbNewFolder.ImageIndex = 6;
			this.tbbNewFolder.Name = "tbbNewFolder";
			this.tbbNewFolder.Tag = "NEWFOLDER";
			this.tbbNewFolder.ToolTipText = "Create New Folder";
			// 
			// tbbSep2
			// 
			this.tbbSep2.Name = "tbbSep2";
			this.tbbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbCut
			// 
			this.tbbCut.ImageIndex = 1;
			this.tbbCut.Name = "tbbCut";
			this.tbbCut.Tag = "CUT";
			this.tbbCut.ToolTipText = "Cut";
			// 
			// tbbCopy
			// 
			this.tbbCopy.ImageIndex = 2;
			this.tbbCopy.Name = "tbbCopy";
			this.tbbCopy.Tag = "COPY";
			this.tbbCopy.ToolTipText = "Copy";
			// 
			// tbbPaste
			// 
			this.tbbPaste.ImageIndex = 3;
			this.tbbPaste.Name = "tbbPaste";
			this.tbbPaste.Tag = "PASTE";
			this.tbbPaste.ToolTipText = "Paste";
			// 
			// imgToolbar
			// 
			this.imgToolbar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgToolbar.ImageStream")));
			this.imgToolbar.TransparentColor = System.Drawing.Color.Transparent;
			this.imgToolbar.Images.SetKeyName(0, "");
			this.imgToolbar.Images.SetKeyName(1, "");
			this.imgToolbar.Images.SetKeyName(2, "");
			this.imgToolbar.Images.SetKeyName(3, "");
			this.imgToolbar.Images.SetKeyName(4, "");
			this.imgToolbar.Images.SetKeyName(5, "");
			this.imgToolbar.Images.SetKeyName(6, "");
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
			// 
			// pnlTop
			// 
			this.pnlTop.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlTop.Controls.Add(this.lstFiles);
			this.pnlTop.Controls.Add(this.splVert);
			this.pnlTop.Controls.Add(this.trvFolders);
			this.pnlTop.Location = new System.Drawing.Point(0, 24);
			this.pnlTop.Name = "pnlTop";
			this.pnlTop.Size = new System.Drawing.Size(536, 296);
			this.pnlTop.TabIndex = 2;
			// 
			// lstFiles
			// 
			this.lstFiles.AllowColumnReorder = true;
			this.lstFiles.AllowDrop = true;
			this.lstFiles.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																															 this.colName});
			this.lstFiles.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lstFiles.FullRowSelect = true;
			this.lstFiles.HideSelection = false;
			this.lstFiles.LabelEdit = true;
			this.lstFiles.Location = new System.Drawing.Point(221, 0);
			this.lstFiles.Name = "lstFiles";
			this.lstFiles.Size = new System.Drawing.Size(315, 296);
			this.lstFiles.SmallImageList = this.imgIcons;
			this.lstFiles.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lstFiles.TabIndex = 7;
			this.lstFiles.UseCompatibleStateImageBehavior = false;
			this.lstFiles.View = System.Windows.Forms.View.Details;
			this.lstFiles.AfterLabelEdit += new System.Windows.Forms.LabelEditEventHandler(this.lstFiles_AfterLabelEdit);
			this.lstFiles.SelectedIndexChanged += new System.EventHandler(this.lstFiles_SelectedIndexChanged);
			this.lstFiles.DoubleClick += new System.EventHandler(this.lstFiles_DoubleClick);
			this.lstFiles.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lstFiles_MouseDown);
			this.lstFiles.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lstFiles_KeyDown);
			this.lstFiles.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lstFiles_ItemDrag);
			// 
			// colName
			// 
			this.colName.Text = "Name";
			this.colName.Width = 285;
			// 
			// splVert
			// 
			this.splVert.Location = new System.Drawing.Point(216, 0);
			this.splVert.Name = "splVert";
			this.splVert.Size = new System.Drawing.Size(5, 296);
			this.splVert.TabIndex = 6;
			this.splVert.TabStop = false;
			// 
			// trvFolders
			// 
			this.trvFolders.AllowDrop = true;
			this.trvFolders.Dock = System.Windows.Forms.DockStyle.Left;
			this.trvFolders.FullRowSelect = true;
			this.trvFolders.HideSelection = false;
			this.trvFolders.ImageIndex = 0;
			this.trvFolders.ImageList = this.imgIcons;
			this.trvFolders.LabelEdit = true;
			this.trvFolders.Location = new System.Drawing.Point(0, 0);
			this.trvFolders.Name = "trvFolders";
			this.trvFolders.SelectedImageIndex = 0;
			this.trvFolders.Size = new System.Drawing.Size(216, 296);
			this.trvFolders.Sorted = true;
			this.trvFolders.TabIndex = 5;
			this.trvFolders.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.trvFolders_AfterLabelEdit);
			this.trvFolders.DragDrop += new System.Windows.Forms.DragEventHandler(this.trvFolders_DragDrop);
			this.trvFolders.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.trvFolders_AfterSelect);
			this.trvFolders.MouseMove += new System.Windows.Forms.MouseEventHandler(this.trvFolders_MouseMove);
			this.trvFolders.MouseDown += new System.Windows.Forms.MouseEventHandler(this.trvFolders_MouseDown);
			this.trvFolders.KeyDown += new System.Windows.Forms.KeyEventHandler(this.trvFolders_KeyDown);
			this.trvFolders.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.trvFolders_AfterExpand);
			this.trvFolders.DragOver += new System.Windows.Forms.DragEventHandler(this.trvFolders_DragOver);
			this.trvFolders.Click += new System.EventHandler(this.trvFolders_Click);
			// 
			// pumFile
			// 
			this.pumFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																						this.pumFileDelete,
																																						this.pumFileRename});
			this.pumFile.Popup += new System.EventHandler(this.pumFile_Popup);
			// 
			// pumFileDelete
			// 
			this.pumFileDelete.Index = 0;
			this.pumFileDelete.Text = "&Delete";
			this.pumFileDelete.Click += new System.EventHandler(this.pumFileDelete_Click);
			// 
			// pumFileRename
			// 
			this.pumFileRename.Index = 1;
			this.pumFileRename.Text = "&Rename";
			this.pumFileRename.Click += new System.EventHandler(this.pumFileRename_Click);
			// 
			// pumFolder
			// 
			this.pumFolder.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																							this.pumFolderDelete,
																																							this.pumFolderRename});
			this.pumFolder.Popup += new System.EventHandler(this.pumFolder_Popup);
			// 
			// pumFolderDelete
			// 
			this.pumFolderDelete.Index = 0;
			this.pumFolderDelete.Text = "&Delete";
			this.pumFolderDelete.Click += new System.EventHandler(this.pumFolderDelete_Click);
			// 
			// pumFolderRename
			// 
			this.pumFolderRename.Index = 1;
			this.pumFolderRename.Text = "&Rename";
			this.pumFolderRename.Click += new System.EventHandler(this.pumFolderRename_Click);
			// 
			// butOK
			// 
			this.butOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.butOK.Location = new System.Drawing.Point(465, 328);
			this.butOK.Name = "butOK";
			this.butOK.Size = new System.Drawing.Size(70, 23);
			this.butOK.TabIndex = 3;
			this.butOK.Text = "&OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// lblTargetSubDir
			// 
			this.lblTargetSubDir.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lblTargetSubDir.Location = new System.Drawing.Point(1, 330);
			this.lblTargetSubDir.Name = "lblTargetSubDir";
			this.lblTargetSubDir.Size = new System.Drawing.Size(88, 28);
			this.lblTargetSubDir.TabIndex = 4;
			this.lblTargetSubDir.Text = "Target Directory";
			// 
			// edtTargetSubDir
			// 
			this.edtTargetSubDir.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.edtTargetSubDir.Location = new System.Drawing.Point(89, 329);
			this.edtTargetSubDir.Name = "edtTargetSubDir";
			this.edtTargetSubDir.Size = new System.Drawing.Size(304, 20);
			this.edtTargetSubDir.TabIndex = 5;
			this.edtTargetSubDir.TextChanged += new System.EventHandler(this.edtTargetSubDir_TextChanged);
			// 
			// butCancel
			// 
			this.butCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.butCancel.Location = new System.Drawing.Point(395, 328);
			this.butCancel.Name = "butCancel";
			this.butCancel.Size = new System.Drawing.Size(70, 23);
			this.butCancel.TabIndex = 6;
			this.butCancel.Text = "&Cancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// frmStore
			// 
			this.AcceptButton = this.butOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(536, 357);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.edtTargetSubDir);
			this.Controls.Add(this.lblTargetSubDir);
			this.Controls.Add(this.butOK);
			this.Controls.Add(this.pnlTop);
			this.Controls.Add(this.tlbMain);
			this.HelpButton = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmStore";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "BridaTix Central Store";
			this.Load += new System.EventHandler(this.frmStore_Load);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.frmStore_Closing);
			this.pnlTop.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		
		/// <summary>
		/// Replaces each designer text with the TerminologyManager lookup for the same English
		/// string in a given text category. The window title is BrandingManager.IAProductName
		/// followed by the looked-up "Central Store".
		/// </summary>
		private void TranslateTexts()
		{
			tbbServer.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Show Server");
			tbbUp.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Show Parent");
			tbbRefresh.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Refresh");
			tbbNewFolder.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Create New Folder");
			tbbCut.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Cut");
			tbbCopy.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Copy");
			tbbPaste.ToolTipText = TerminologyManager._MSG_(TerminologyManager.TextType.Tip, "Paste");
			
			colName.Text = TerminologyManager._MSG_(TerminologyManager.TextType.General, "Name");

			pumFileDelete.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU, "&Delete");
			pumFileRename.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU, "&Rename");
			pumFolderDelete.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU, "&Delete");
			pumFolderRename.Text = TerminologyManager._MSG_(TerminologyManager.TextType.MENU, "&Rename");

			lblTargetSubDir.Text = TerminologyManager._MSG_(TerminologyManager.TextType.General, "Target Directory");
			
			this.butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Instruction, "&OK");
			this.butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Instruction, "&Cancel");

			this.Text = BrandingManager.IAProductName + " " + TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Central Store");
		}

		/// <summary>
		/// Rebuilds the whole tree and tries to keep the current folder selected. It saves the
		/// selected node's IADirectory, clears the tree, adds the Local root when showLocal is set
		/// and the Central root when serverShown is set, then finds the saved folder by path and
		/// reselects it. Both roots get two levels now; deeper levels come from
		/// trvFolders_AfterExpand.
		/// </summary>
		private bool showDirectories()
		{
			this.Cursor = Cursors.WaitCursor;
			// Created before any SelectedNode assignment below, because each assignment raises
			// AfterSelect, which reads dragItems.Count. Creating it here also drops any earlier
			// drag list.
			dragItems = new ArrayList();
			// Only this object's Path is used afterwards, so the lookup still works after the
			// nodes are rebuilt with new IADirectory objects.
			IADirectory theDir = null;
			if(trvFolders.SelectedNode != null)
				theDir = (IADirectory)trvFolders.SelectedNode.Tag;
			trvFolders.Nodes.Clear();
			trvFolders.BeginUpdate();
			if(showLocal)
			{
				// The local root folder is the FileRoot value of a key under HKEY_CURRENT_USER.
				// Its string is used exactly as stored as the root's Path.
				RegistryKey reg = Registry.CurrentUser.OpenSubKey(@"Software\BridaTix\Excel Edition\4.0");
				string localDir = (string)reg.GetValue("FileRoot");
				IADirectory aDir;
				aDir = new IADirectory();
				aDir.local = true;
				aDir.Path = localDir;
				// An empty name marks a root. pumFolder_Popup and pumFolderRename_Click test for
				// it to keep the roots from being renamed or deleted through the menus.
				aDir.name = "";
				TreeNode rootNode = trvFolders.Nodes.Add("Local");
				// Image 2 of imgIcons is used only for the two roots, and frmStore_Load replaces
				// it with the branding form icon. Folders use image 0 when unselected and 1 when
				// selected.
				rootNode.ImageIndex = 2;
				rootNode.SelectedImageIndex = 2;
				rootNode.Tag = aDir;
				string[] dirsI = Directory.GetDirectories(aDir.Path,"*.*");
				for(int iloop = 0;iloop <= dirsI.GetUpperBound(0);iloop++)
				{
					aDir = new IADirectory();
					aDir.local = true;
					// The display name is the text after the last backslash, so C:\Data\Reports
					// gives Reports.
					aDir.name = dirsI[iloop].Substring(dirsI[iloop].LastIndexOf("\\") + 1);
					aDir.Path = dirsI[iloop];
					TreeNode levelOneNode = rootNode.Nodes.Add(aDir.name);
					levelOneNode.ImageIndex = 0;
					levelOneNode.SelectedImageIndex  = 1;
					levelOneNode.Tag = aDir;
					// Fills the second level now, so every first-level folder shows an expand sign
					// when it has subfolders.
					string[] dirsJ = Directory.GetDirectories(aDir.Path,"*.*");
					for(int jloop = 0;jloop <= dirsJ.GetUpperBound(0);jloop++)
					{
						aDir = new IADirectory();
						aDir.local = true;
						aDir.name = dirsJ[jloop].Substring(dirsJ[jloop].LastIndexOf("\\") + 1);
						aDir.Path = dirsJ[jloop];
						TreeNode levelTwoNode = levelOneNode.Nodes.Add(aDir.name);
						levelTwoNode.ImageIndex = 0;
						levelTwoNode.SelectedImageIndex  = 1;
						levelTwoNode.Tag = aDir;
					}
				}
				// The root already holds two levels, so it is recorded as expanded. Without this,
				// AfterExpand would add the second level a second time when the root is expanded.
				p_expandList.Add(rootNode);
				rootNode.Expand();
				// Selecting the root raises AfterSelect, which lists the root folder's contents.
				trvFolders.SelectedNode = rootNode;
			}
			// Runs after the local part, so with both roots present the Central root is selected
			// last, unless the saved folder is found below.
			if(serverShown)
				showServer();
			if(theDir != null)
			{
				// Returns null when the saved folder no longer exists or lies deeper than a root's
				// direct children. In that case the last selected root stays selected.
				TreeNode aNod = getNodeFor(theDir);
				if(aNod != null)
				{
					trvFolders.SelectedNode = aNod;
					aNod.EnsureVisible();
					// Expanding raises AfterExpand, which loads the next level under this node if
					// that has not been done yet.
					aNod.Expand();
				}
			}
			this.Cursor = Cursors.Default;
			trvFolders.EndUpdate();
			// The list may have been refilled during the rebuild, so the OK state is recomputed.
			enableOKBut();
			return true;
		}

		/// <summary>
		/// Finds the node whose IADirectory Path equals aDir.Path, using an exact, case-sensitive
		/// string comparison. It checks each root first, then that root's direct children through
		/// findNode. It returns null if nothing matches.
		/// </summary>
		private TreeNode getNodeFor(IADirectory aDir)
		{
			for(int ploop = 0; ploop < trvFolders.Nodes.Count;ploop++)
			{
				if(trvFolders.Nodes[ploop].Tag != null)
				{
					IADirectory theDir = (IADirectory)trvFolders.Nodes[ploop].Tag;
					if(theDir.Path == aDir.Path)
						return trvFolders.Nodes[ploop];
				}
				TreeNode pNod = findNode(trvFolders.Nodes[ploop],aDir);
				if(pNod != null)
					return pNod;
			}
			return null;
		}

		/// <summary>
		/// Checks only the immediate children of aNod, not their descendants. Children with a null
		/// Tag are skipped, and the result is null when no Path matches.
		/// </summary>
		private TreeNode findNode(TreeNode aNod,IADirectory aDir)
		{
			for(int ploop = 0; ploop < aNod.Nodes.Count;ploop++)
			{
				if(aNod.Nodes[ploop].Tag != null)
				{
					IADirectory theDir = (IADirectory)aNod.Nodes[ploop].Tag;
					if(theDir.Path == aDir.Path)
						return aNod.Nodes[ploop];
				}
			}
			return null;
		}
	
		/// <summary>
		/// Adds the Central root for the server library and fills it two levels deep from
		/// IACentralFiles.Directory results. Success disables the server button and sets
		/// serverShown. Any exception inside the build shows a connection message instead. In that
		/// case serverShown stays as it was, and a root node added before the failure remains in
		/// the tree.
		/// </summary>
		private void showServer()
		{
			// This call is outside both try blocks, so anything it throws reaches the caller
			// instead of producing the connection message below.
			IACheckServer.IACheckServer.checkServer("IAApplicationLibraryServices");
			
			this.Cursor = Cursors.WaitCursor;
			trvFolders.BeginUpdate();
			try
			{
				try
				{
					IADirectory aDir = new IADirectory();
					aDir.local = false;
					// The library path is BaseRoot() with "Library" appended directly; no
					// separator is inserted between them.
					aDir.Path = IAEngineServer.IACentralFiles.BaseRoot();
					aDir.Path += @"Library";
					aDir.name = "";
					// Each row of the result describes one entry: column 0 starts with "+" for a
					// folder and column 1 holds the full path. A null result leaves the root with
					// no children, but the root is still added.
					string[,] dirsI = IAEngineServer.IACentralFiles.Directory(aDir.Path,"*.*");
					TreeNode rootNode = trvFolders.Nodes.Add("Central");
					rootNode.ImageIndex = 2;
					rootNode.SelectedImageIndex = 2;
					rootNode.Tag = aDir;
					if (dirsI != null)
					{
						for(int iloop = 0;iloop <= dirsI.GetUpperBound(0);iloop++)
						{
							string firstChar = dirsI[iloop,0].Substring(0,1);
							// Only rows marked "+" become tree nodes. Files in these folders are
							// listed later by trvFolders_AfterSelect.
							if(firstChar == "+")
							{
								aDir = new IADirectory();
								aDir.local = false;
								aDir.name = dirsI[iloop,1].Substring(dirsI[iloop,1].LastIndexOf("\\") + 1);
								aDir.Path = dirsI[iloop,1];
								TreeNode levelOneNode = rootNode.Nodes.Add(aDir.name);
								levelOneNode.ImageIndex = 0;
								levelOneNode.SelectedImageIndex  = 1;
								levelOneNode.Tag = aDir;
								string[,] dirsJ = IAEngineServer.IACentralFiles.Directory(aDir.Path,"*.*");
								if (dirsJ != null)
								{
									for(int jloop = 0;jloop <= dirsJ.GetUpperBound(0);jloop++)
									{
										firstChar = dirsJ[jloop,0].Substring(0,1);
										if(firstChar == "+")
										{
											aDir = new IADirectory();
											aDir.local = false;
											aDir.name = dirsJ[jloop,1].Substring(dirsJ[jloop,1].LastIndexOf("\\") + 1);
											aDir.Path = dirsJ[jloop,1];
											TreeNode levelTwoNode = levelOneNode.Nodes.Add(aDir.name);
											levelTwoNode.ImageIndex = 0;
											levelTwoNode.SelectedImageIndex  = 1;
											levelTwoNode.Tag = aDir;
										}
									}
								}
							}
						}
					}
					// Recorded as expanded for the same reason as the local root: its second level
					// is already loaded.
					p_expandList.Add(rootNode);
					rootNode.Expand();
					trvFolders.SelectedNode = rootNode;
					// Disabling the button stops the toolbar from adding a second Central root.
					// Later rebuilds still add it once through serverShown.
					tbbServer.Enabled = false;
					serverShown = true;
				}
				catch
				{
					System.Text.StringBuilder errorString = new System.Text.StringBuilder(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "There was an error connecting to the server."));
					errorString.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Please check that the server is running and that your configuration file is correct"));
					MessageBox.Show(errorString.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window,"Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
			catch
			{
				System.Text.StringBuilder errorString = new System.Text.StringBuilder(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "There was an error connecting to the server."));
				errorString.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message,"Please check that the server is running and that your configuration file is correct"));
				MessageBox.Show(errorString.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window,"Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
			}
			// Both catch blocks fall through to here, so updating resumes and the cursor is
			// restored on the error path too.
			trvFolders.EndUpdate();
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Loads one more level the first time a node is expanded. Each of the node's children gets
		/// its own subfolders added as grandchildren, so the children show expand signs before they
		/// are opened. For example, expanding level-one folder X with child Y adds Y's subfolders
		/// under Y. Because p_expandList records the node, later expansions of it change nothing.
		/// </summary>
		private void trvFolders_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			TreeNode aNod = e.Node;
			// Nodes without a Tag, and nodes already in p_expandList, are passed over.
			if(aNod.Tag != null && p_expandList.IndexOf(aNod) == -1)
			{
				p_expandList.Add(aNod);
				IADirectory theDir = (IADirectory)aNod.Tag;
				if(!theDir.local)
				{
					for(int iloop = 0; iloop < aNod.Nodes.Count;iloop++)
					{
						TreeNode levelOneNode = aNod.Nodes[iloop];
						// Server children are listed through the central-files API. As in
						// showServer, only rows marked "+" become nodes.
						string[,] dirsI = IAEngineServer.IACentralFiles.Directory(((IADirectory)levelOneNode.Tag).Path,"*.*");
						if (dirsI != null)
						{
							for(int jloop = 0;jloop <= dirsI.GetUpperBound(0);jloop++)
							{
								string firstChar = dirsI[jloop,0].Substring(0,1);
								if(firstChar == "+")
								{
									theDir = new IADirectory();
									theDir.name = dirsI[jloop,1].Substring(dirsI[jloop,1].LastIndexOf("\\") + 1);
									theDir.Path = dirsI[jloop,1];
									TreeNode levelTwoNode = levelOneNode.Nodes.Add(theDir.name);
									levelTwoNode.ImageIndex = 0;
									levelTwoNode.SelectedImageIndex  = 1;
									levelTwoNode.Tag = theDir;
								}
							}
						}
					}
				}
				else
				{
					for(int iloop = 0; iloop < aNod.Nodes.Count;iloop++)
					{
						TreeNode levelOneNode = aNod.Nodes[iloop];
						// Local children are listed with Directory.GetDirectories. Every entry
						// returned is a folder, so no "+" check is needed.
						string[] dirsI = Directory.GetDirectories(((IADirectory)levelOneNode.Tag).Path,"*.*");
						for(int jloop = 0;jloop <= dirsI.GetUpperBound(0);jloop++)
						{
							theDir = new IADirectory();
							theDir.local = true;
							theDir.name = dirsI[jloop].Substring(dirsI[jloop].LastIndexOf("\\") + 1);
							theDir.Path = dirsI[jloop];
							TreeNode levelTwoNode = levelOneNode.Nodes.Add(theDir.name);
							levelTwoNode.ImageIndex = 0;
							levelTwoNode.SelectedImageIndex  = 1;
							levelTwoNode.Tag = theDir;
						}
					}
				}
			}
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Fills lstFiles with the subfolders and files of the selected folder. Several handlers
		/// also call it directly, passing a built TreeViewEventArgs, to refresh the list after they
		/// change things. The custom sorter is detached while items are added and attached again at
		/// the end, which sorts the full list once. On the early return the sorter stays detached.
		/// </summary>
		private void trvFolders_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			lstFiles.ListViewItemSorter = null;
			// While a drag is in progress the selection follows the pointer. Returning here keeps
			// the list showing the source folder whose items are being dragged.
			if(dragItems.Count > 0)
				return;
			this.Cursor = Cursors.WaitCursor;
			TreeNode aNod = e.Node;
			// The Up button is available only when the node has a parent, so it is off for both
			// roots.
			if(aNod.Parent != null)
				tbbUp.Enabled = true;
			else
				tbbUp.Enabled = false;
			if(aNod.Tag != null)
			{
				IADirectory theDir = (IADirectory)aNod.Tag;
				lstFiles.Items.Clear();
				if(theDir != null)
				{
					if(!theDir.local)
					{
						// On the server side a single listing with fileSpec supplies both kinds of
						// entry: rows marked "+" become folder items and all other rows become
						// file items.
						string[,] dirsI = IAEngineServer.IACentralFiles.Directory(theDir.Path,fileSpec);
						if (dirsI != null)
						{
							for(int iloop = 0; iloop <= dirsI.GetUpperBound(0);iloop++)
							{
								string firstChar = dirsI[iloop,0].Substring(0,1);
								if(firstChar != "+")
								{
									IAFile aFile = new IAFile();
									aFile.local = false;
									aFile.name = dirsI[iloop,1].Substring(dirsI[iloop,1].LastIndexOf("\\") + 1);
									aFile.path = dirsI[iloop,1];
									ListViewItem anItem = lstFiles.Items.Add(aFile.name);
									anItem.Tag = aFile;
									// The icon choice ignores case, because the path is
									// upper-cased before the .XLS test. Image 3 is used for .xls
									// files and image 4 for any other file.
									if(aFile.path.ToUpper().EndsWith(".XLS"))
									{
										anItem.ImageIndex = 3;
										anItem.StateImageIndex = 3;
									}
									else
									{
										anItem.ImageIndex = 4;
										anItem.StateImageIndex = 4;
									}
								}
								else
								{
									theDir = new IADirectory();
									theDir.local = false;
									theDir.name = dirsI[iloop,1].Substring(dirsI[iloop,1].LastIndexOf("\\") + 1);
									theDir.Path = dirsI[iloop,1];
									ListViewItem anItem = lstFiles.Items.Add(theDir.name);
									anItem.Tag = theDir;
									anItem.ImageIndex = 0;
									anItem.StateImageIndex = 0;
								}
							}
						}
					}
					else
					{
						// On the local side folders are listed first and files second, and both
						// use fileSpec. With fileSpec "*.xls", a subfolder named Reports would not
						// be listed.
						string[] dirsI = Directory.GetDirectories(theDir.Path,fileSpec);
						for(int iloop = 0; iloop <= dirsI.GetUpperBound(0);iloop++)
						{
							theDir = new IADirectory();
							theDir.local = true;
							theDir.name = dirsI[iloop].Substring(dirsI[iloop].LastIndexOf("\\") + 1);
							theDir.Path = dirsI[iloop];
							ListViewItem anItem = lstFiles.Items.Add(theDir.name);
							anItem.Tag = theDir;
							anItem.ImageIndex = 0;
							anItem.StateImageIndex = 0;
						}
						// Reads the path from aNod.Tag again because theDir was reassigned to each
						// subfolder in the loop above.
						dirsI = Directory.GetFiles(((IADirectory)aNod.Tag).Path,fileSpec);
						for(int iloop = 0; iloop <= dirsI.GetUpperBound(0);iloop++)
						{
							IAFile aFile = new IAFile();
							aFile.local = true;
							aFile.name = dirsI[iloop].Substring(dirsI[iloop].LastIndexOf("\\") + 1);
							aFile.path = dirsI[iloop];
							ListViewItem anItem = lstFiles.Items.Add(aFile.name);
							anItem.Tag = aFile;
							if(aFile.path.ToUpper().EndsWith(".XLS"))
							{
								anItem.ImageIndex = 3;
								anItem.StateImageIndex = 3;
							}
							else
							{
								anItem.ImageIndex = 4;
								anItem.StateImageIndex = 4;
							}
						}
					}
				}
				// Selecting the first item raises SelectedIndexChanged, which updates the OK
				// button through enableOKBut.
				if(lstFiles.Items.Count > 0)
					lstFiles.Items[0].Selected = true;
				enableOKBut();
			}
			lstFiles.ListViewItemSorter = new itemSorter(); ;
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Turns the current selection into the public result fields according to action. It then
		/// saves the form's size and position through IAForms and hides the form instead of closing
		/// it, so the object and its fields remain available to the caller.
		/// </summary>
		private void butOK_Click(object sender, System.EventArgs e)
		{
			// Run and Open accept only exactly one selected list item whose Tag is an IAFile.
			// Anything else clears the three result fields to empty strings and 0.
			if(action == eActions.RunReport || action == eActions.OpenReport)
			{
				if(lstFiles.SelectedItems != null)
				{
					if(lstFiles.SelectedItems.Count == 1)
					{
						object anItem = lstFiles.SelectedItems[0].Tag;
						// An exact type comparison, so a folder item falls to the else branch.
						if(anItem.GetType() == typeof(IAFile))
						{
							IAFile aFile = (IAFile)anItem;
							selectedLocal = aFile.local;
							if(!selectedLocal)
								selectedFileClaim = IAEngineServer.IACentralFiles.Claim(null,null,aFile.path);
							selectedFile = ((IAFile)(lstFiles.SelectedItems[0].Tag)).path;
							selectedTargetSubDir = edtTargetSubDir.Text;
						}
						else
						{
							selectedFileClaim = 0;
							selectedFile = "";
							selectedTargetSubDir = "";
						}
					}
					else
					{
						selectedFileClaim = 0;
						selectedFile = "";
						selectedTargetSubDir = "";
					}
				}
				else
				{
					selectedFileClaim = 0;
					selectedFile = "";
					selectedTargetSubDir = "";
				}
			}
			// SaveReport builds the target from the selected tree folder and the typed name,
			// joining them with no separator. For example, a folder Path of C:\Store\ and the name
			// Q1 give C:\Store\Q1.xls. A name already ending in .xls, in any letter case, is kept
			// as typed.
			if(action == eActions.SaveReport)
			{
				if(trvFolders.SelectedNode != null)
				{
					IADirectory aDir = (IADirectory)(trvFolders.SelectedNode.Tag);
					selectedFile = aDir.Path + edtTargetSubDir.Text;
					selectedLocal = aDir.local;
					if(!selectedFile.ToUpper().EndsWith(".XLS"))
						selectedFile += ".xls";
				}
				else
				{
					selectedFile = "";
					selectedLocal = false;
				}
			}
			// Both exits, OK and Cancel, save the window geometry before hiding.
			IAForms.IAForms myForm = new IAForms.IAForms();
			myForm.saveForm(this);
			this.Hide();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// Cancel clears only the path and the local flag. selectedFileClaim and
			// selectedTargetSubDir keep whatever values they had before.
			selectedFile = "";
			selectedLocal = false;
			IAForms.IAForms myForm = new IAForms.IAForms();
			myForm.saveForm(this);
			this.Hide();
		}

		/// <summary>
		/// Double-clicking a folder item selects the child tree node with the same Path, which
		/// makes AfterSelect list that folder. Double-clicking a file acts like OK, but only for
		/// RunReport and OpenReport.
		/// </summary>
		private void lstFiles_DoubleClick(object sender, System.EventArgs e)
		{
			if(lstFiles.SelectedItems != null)
			{
				if(lstFiles.SelectedItems.Count == 1)
				{
					object anItem = lstFiles.SelectedItems[0].Tag;
					if(anItem.GetType() == typeof(IADirectory))
					{
						IADirectory theItem = (IADirectory)anItem;
						for(int nodeloop = 0; nodeloop < trvFolders.SelectedNode.Nodes.Count;nodeloop++)
						{
							IADirectory theDir = (IADirectory)(trvFolders.SelectedNode.Nodes[nodeloop].Tag);
							if(theDir.Path == theItem.Path)
								trvFolders.SelectedNode = trvFolders.SelectedNode.Nodes[nodeloop];
						}
					}
					if(anItem.GetType() == typeof(IAFile))
					{
						if(action == eActions.RunReport || action == eActions.OpenReport)
							butOK_Click(null,null);
					}
				}
			}
		}

		// Toolbar events.

		private void tlbMain_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// The button's Tag string, set in InitializeComponent, chooses the action. A button
			// whose Tag matches no case, such as a separator, does nothing.
			string anAction;
			TreeNode aNod = trvFolders.SelectedNode;
			anAction = (string)e.Button.Tag;
			switch(anAction)
			{
				case "UP":
					if (aNod != null && aNod.Parent != null)
						trvFolders.SelectedNode = aNod.Parent;
					return;
				case "REFRESH":
					showDirectories();
					return;
				case "SERVER":
					showServer();
					return;
				case "NEWFOLDER":
					newFolder();
					return;
				case "CUT":
					// Passing the field by ref lets addItemsToList replace it with the newly
					// filled list.
					addItemsToList(ref cutItems);
					return;
				case "COPY":
					addItemsToList(ref copyItems);
					return;
				case "PASTE":
					pasteItems();
					return;
			}
		}

		/// <summary>
		/// Applies the pending cut or copy list to a destination folder. Each item's operation
		/// depends on three things: whether the destination is local or on the server, whether the
		/// item is local or on the server, and whether this is a cut or a copy. If a target of the
		/// same name exists, the user is asked first, and answering No skips only that item. Each
		/// failure is reported and the loop moves on to the next item.
		/// </summary>
		private void pasteItems()
		{
			int ploop;
			IADirectory aDir;
			IAFile aFile;
			IADirectory destDir=null;
			bool changed;
		
			// If a directory in the files window is selected, use that else
			// Use the selected directory.

			if (lstFiles.Focused && lstFiles.SelectedItems != null && lstFiles.SelectedItems.Count == 1)
			{
				// A folder item in the list becomes the destination only when the list has focus
				// and exactly that one item is selected. Otherwise the folder selected in the tree
				// is used.
				object theTag = lstFiles.SelectedItems[0].Tag;
				if(theTag.GetType() == typeof(IADirectory))
				{
					destDir = (IADirectory)theTag;
				}
			}
			if (destDir == null)
				destDir = (IADirectory)(trvFolders.SelectedNode.Tag);
			// Saved so the refresh at the end starts from the folder that was selected when Paste
			// was pressed.
			preDragNod = trvFolders.SelectedNode;
			ArrayList theList = null;
			bool isCut = false;
			if(cutItems != null) // cut
			{
				isCut = true;
				theList = cutItems;
			}
			// Copy is checked second, so it would win if both lists were set. addItemsToList
			// leaves only one set, though.
			if(copyItems != null) // copy
			{
				isCut = false;
				theList = copyItems;
			}
			if(theList != null) // Something to do.
			{
				// Paste is switched off after a cut so the same cut is not pasted twice. cutItems
				// itself keeps its contents.
				if(isCut)
					tbbPaste.Enabled = false;
				changed = false;
				if(destDir != null && theList.Count > 0)
				{
					bool okChange;
					System.Text.StringBuilder mess;
					if(!destDir.local) // destination on server
					{
						// Server destination. Server-to-server cuts use Rename. Server-to-server
						// copies use CopyDirectory or CopyFile. Local sources go up with
						// CopyDirectoryToServer or CopyToServer. In the copy branches, an existing
						// target the user agrees to overwrite is deleted first.
						for(ploop = 0; ploop < theList.Count; ploop++)
						{
							if(theList[ploop].GetType() == typeof(IADirectory))
							{
								aDir = (IADirectory)theList[ploop];
								if(!aDir.local) // from server
								{
									if(isCut)
									{
										okChange = true;
										// The target path is the destination Path with the item's
										// name appended directly. For example, destination
										// \\srv\Library\ and folder Sales give
										// \\srv\Library\Sales.
										if(IAEngineServer.IACentralFiles.DirectoryExists(destDir.Path + aDir.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												okChange = true;
											else
												okChange = false;
										}
										if(okChange)
										{
											if (!IAEngineServer.IACentralFiles.Rename(aDir.Path,destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move directory {0}."),aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
											else
												changed = true;
										}
									}
									else
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.DirectoryExists(destDir.Path + aDir.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
											{
												okChange = true;
												IAEngineServer.IACentralFiles.DeleteDirectory(destDir.Path + aDir.name);
											}
											else
												okChange = false;
										}
										if(okChange)
										{
											if (!IAEngineServer.IACentralFiles.CopyDirectory(aDir.Path,destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move directory {0}."),aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
											else
												changed = true;
										}
									}
								}
								else // from local host
								{
									if(isCut)
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.DirectoryExists(destDir.Path + aDir.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												okChange = true;
											else
												okChange = false;
										}
										if(okChange)
										{
											// Local folder cut to the server: the folder is
											// uploaded and, only if the upload succeeds, the local
											// folder is deleted. A failure of that delete is
											// ignored.
											if (!IAEngineServer.IACentralFiles.CopyDirectoryToServer(aDir.Path,destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy directory {0}."),aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
											else
											{
												try
												{
													Directory.Delete(aDir.Path,true);
												}
												catch{}
											}
											changed = true;
										}
									}
									else
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.DirectoryExists(destDir.Path + aDir.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
											{
												okChange = true;
												IAEngineServer.IACentralFiles.DeleteDirectory(destDir.Path + aDir.name);
											}
											else
												okChange = false;
										}
										if(okChange)
										{
											if (!IAEngineServer.IACentralFiles.CopyDirectoryToServer(aDir.Path,destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy directory {0}."),aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
											changed = true;
										}
									}
								}
							}
							// Files never set changed. Only folders appear in the tree, so when
							// only files are pasted, the list reload at the end is enough to show
							// the result.
							if(theList[ploop].GetType() == typeof(IAFile))
							{
								aFile = (IAFile)theList[ploop];
								if(!aFile.local) // from server
								{
									if(isCut)
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.FileExists(destDir.Path + aFile.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												okChange = true;
											else
												okChange = false;
										}
										if(okChange)
										{
											if (!IAEngineServer.IACentralFiles.Rename(aFile.path,destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move file {0}."),aFile.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
										}
									}
									else
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.FileExists(destDir.Path + aFile.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
											{
												okChange=true;
												IAEngineServer.IACentralFiles.Delete(destDir.Path + aFile.name);
											}
											else
												okChange = false;
										}
										if (okChange)
										{
											if (!IAEngineServer.IACentralFiles.CopyFile(aFile.path,destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
										}
									}
								}
								else // from local host
								{
									if(isCut)
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.FileExists(destDir.Path + aFile.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												okChange = true;
											else
												okChange = false;
										}
										if (okChange)
										{
											// Local file cut to the server: the file is uploaded
											// and the local copy is removed only after the upload
											// succeeds. A failure of that delete is ignored.
											if (!IAEngineServer.IACentralFiles.CopyToServer(aFile.path,destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
											else
											{
												try
												{
													File.Delete(aFile.path);
												}
												catch{}
											}
										}
									}
									else
									{
										okChange = true;
										if(IAEngineServer.IACentralFiles.FileExists(destDir.Path + aFile.name))
										{
											mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
											if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
											{
												okChange = true;
												IAEngineServer.IACentralFiles.Delete(destDir.Path + aFile.name);
											}
											else
												okChange = false;
										}
										if (okChange)
										{
											if (!IAEngineServer.IACentralFiles.CopyToServer(aFile.path,destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
												MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
											}
										}
									}
								}
							}
						}
					}
					else // destination local.
					{
						// Local destination. Server items come down with CopyDirectoryFromServer
						// or CopyFromServer. A cut removes the server source only after the
						// download succeeds. Local folders and files are moved or copied with
						// System.IO.
						for(ploop = 0; ploop < theList.Count; ploop++)
						{
							if(theList[ploop].GetType() == typeof(IADirectory))
							{
								aDir = (IADirectory)theList[ploop];
								// A folder whose Path equals the destination's Path is skipped, so
								// pasting a folder onto itself does nothing.
								if(aDir.Path != destDir.Path)
								{
									if(!aDir.local)
									{
										if(isCut)
										{
											okChange = true;
											if(Directory.Exists(destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
													okChange = true;
												else
													okChange = false;
											}
											if (okChange)
											{
												if (!IAEngineServer.IACentralFiles.CopyDirectoryFromServer(aDir.Path,destDir.Path + aDir.name))
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy directory {0}."),aDir.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
												else
													IAEngineServer.IACentralFiles.DeleteDirectory(aDir.Path);
												changed = true;
											}
										}
										else
										{
											okChange = true;
											if(Directory.Exists(destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												{
													okChange = true;
													try
													{
														Directory.Delete(destDir.Path + aDir.name,true);
													}
													catch{}
												}
												else
													okChange = false;
											}
											if (okChange)
											{
												if (!IAEngineServer.IACentralFiles.CopyDirectoryFromServer(aDir.Path,destDir.Path + aDir.name))
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy directory {0}."),aDir.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
												changed = true;
											}
										}
									}
									else // local, to local.
									{
										if(isCut)
										{
											okChange = true;
											if(Directory.Exists(destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
													okChange = true;
												else
													okChange = false;
											}
											if (okChange)
											{
												try
												{
													// Directory.Move throws if the target exists, and
													// that exception is shown as the move warning below.
													Directory.Move(aDir.Path,destDir.Path + aDir.name);
													changed = true;
												}
												catch
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move directory {0}."),aDir.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
											}
										}
										else // copy
										{
											okChange = true;
											if(Directory.Exists(destDir.Path + aDir.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												{
													okChange = true;
													try
													{
														Directory.Delete(destDir.Path + aDir.name,true);
													}
													catch{}
												}
												else
													okChange = false;
											}
											if (okChange)
											{
												// Copies the local folder tree with copyDirectory.
												// The folder's own Path is passed both as the folder
												// to walk and as the base for relative paths.
												copyDirectory(aDir.Path,aDir.Path,destDir.Path);
											}
										}
									}
								}
							}
							if(theList[ploop].GetType() == typeof(IAFile))
							{
								aFile = (IAFile)theList[ploop];
								// A file that is already at the computed target path is skipped.
								if(aFile.path != destDir.Path + aFile.name)
								{
									if(!aFile.local)
									{
										if(isCut)
										{
											okChange = true;
											if(File.Exists(destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
												mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
													okChange = true;
												else
													okChange = false;
											}
											if (okChange)
											{
												if (!IAEngineServer.IACentralFiles.CopyFromServer(aFile.path,destDir.Path + aFile.name))
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
												else
													IAEngineServer.IACentralFiles.Delete(aFile.path);
											}
										}
										else
										{
											okChange = true;
											if(File.Exists(destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
												mess.Append(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												{
													okChange = true;
													try
													{
														File.Delete(destDir.Path + aFile.name);
													}
													catch{}
												}
												else
													okChange = false;
											}
											if (okChange)
											{
												if (!IAEngineServer.IACentralFiles.CopyFromServer(aFile.path,destDir.Path + aFile.name))
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
											}
										}
									}
									else
									{
										if(isCut)
										{
											okChange = true;
											if(File.Exists(destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
												mess.Append(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												{
													try
													{
														// File.Move and File.Copy here do not overwrite, so
														// the existing target is deleted first after the
														// user confirms. If that delete fails, the move or
														// copy then fails and shows its own warning.
														File.Delete(destDir.Path + aFile.name);
													}
													catch{}
													okChange = true;
												}
												else
													okChange = false;
											}
											if(okChange)
											{
												try
												{
													File.Move(aFile.path,destDir.Path + aFile.name);
												}
												catch
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move file {0}."),aFile.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
											}
										}
										else
										{
											okChange = true;
											if(File.Exists(destDir.Path + aFile.name))
											{
												mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
												mess.Append(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
												if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
												{
													try
													{
														File.Delete(destDir.Path + aFile.name);
													}
													catch{}
													okChange = true;
												}
												else
													okChange = false;
											}
											if(okChange)
											{
												try
												{
													File.Copy(aFile.path,destDir.Path + aFile.name);
												}
												catch
												{
													mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy {0}"),aFile.name));
													mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
													MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
												}
											}
										}
									}
								}
							}
						}
					}
				}
				// Putting the saved node back and then refreshing shows the destination's parent
				// view again. A full rebuild is done when a folder changed, and a list reload
				// otherwise.
				trvFolders.SelectedNode = preDragNod;
				if(!changed)
					trvFolders_AfterSelect(null,new TreeViewEventArgs(preDragNod));
				else
					showDirectories();
			}
		}

		/// <summary>
		/// Records the tags of the selected list items as the pending clipboard. Both lists are set
		/// to null first, so a new Cut discards an earlier Copy and the reverse. Tags that are
		/// neither IAFile nor IADirectory are skipped. Paste is switched on only when at least one
		/// item was captured.
		/// </summary>
		private void addItemsToList(ref ArrayList theList)
		{
			copyItems = null;
			cutItems = null;
			theList = new ArrayList();
			theList.Clear();
            if (lstFiles.SelectedItems != null)
            {
                for (int ploop = 0; ploop < lstFiles.SelectedItems.Count; ploop++)
                {
                    object theTag = lstFiles.SelectedItems[ploop].Tag;
                    if (theTag.GetType() == typeof(IAFile))
                    {
                        IAFile aFile = (IAFile)theTag;
                        theList.Add(aFile);
                    }
                    if (theTag.GetType() == typeof(IADirectory))
                    {
                        IADirectory aDir = (IADirectory)theTag;
                        theList.Add(aDir);
                    }
                }
            }
			if(theList.Count > 0)
				tbbPaste.Enabled = true;
        }

		/// <summary>
		/// Deletes the folder selected in the tree after asking the user. Local folders are removed
		/// recursively with Directory.Delete and server folders with DeleteDirectory, and then the
		/// tree is rebuilt. The Delete key in the tree also reaches this handler.
		/// </summary>
		private void pumFolderDelete_Click(object sender, System.EventArgs e)
		{
			TreeNode aNod = trvFolders.SelectedNode;
			if(aNod.Tag != null)
			{
				IADirectory aDir = (IADirectory)aNod.Tag;
				if(aDir != null)
				{
					if(aDir.local)
					{
						if(MessageBox.Show(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Really delete the local directory {0}?"),aDir.name),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Delete"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
						{
							Directory.Delete(aDir.Path,true);
							showDirectories();
						}
					}
					else
					{
						if(MessageBox.Show(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Really delete the central directory {0}?"),aDir.name),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Delete"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
						{
							IAEngineServer.IACentralFiles.DeleteDirectory(aDir.Path);
							showDirectories();
						}
					}
				}
			}
		}

		/// <summary>
		/// Deletes every selected list item after one confirmation. Whether the items are treated
		/// as local or server items is decided by the folder selected in the tree, not by each
		/// item. A local file that cannot be deleted shows a warning and the loop continues.
		/// Deleting any folder leads to a full rebuild; deleting only files just reloads the list.
		/// </summary>
		private void pumFileDelete_Click(object sender, System.EventArgs e)
		{
			IAFile aFile;
			IADirectory aDir;
			int iloop;
			System.Windows.Forms.ListViewItem anItem;
			object Tag;
			bool changed;
			if(lstFiles.SelectedItems != null)
			{
				if(lstFiles.SelectedItems.Count > 0)
				{
					IADirectory theDir = (IADirectory)trvFolders.SelectedNode.Tag;
					if(theDir.local)
					{
						if(MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Really delete the selected local items?"),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Delete"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
						{
							changed = false;
							for(iloop = 0; iloop < lstFiles.SelectedItems.Count; iloop++)
							{
								anItem = lstFiles.SelectedItems[iloop];
								Tag = anItem.Tag;
								// Any tag that is not an IADirectory is treated as an IAFile.
								if(Tag.GetType() == typeof(IADirectory))
								{
									aDir = (IADirectory)anItem.Tag;
									if(aDir != null)
									{
										Directory.Delete(aDir.Path,true);
										changed = true;
									}
								}
								else
								{
									aFile = (IAFile)anItem.Tag;
									if(aFile != null)
									{
										try
										{
											File.Delete(aFile.path);
										}
										catch
										{
											System.Text.StringBuilder mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to delete {0}"),aFile.path));
											mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "The file may be in use by another process."));
											MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
										}
									}
								}
							}
							if(changed)
								showDirectories();
							else
								trvFolders_AfterSelect(null,new TreeViewEventArgs(trvFolders.SelectedNode));
						}
					}
					else
					{
						if(MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Really delete the selected central items?"),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Delete"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
						{
							changed = false;
							for(iloop = 0; iloop < lstFiles.SelectedItems.Count; iloop++)
							{
								anItem = lstFiles.SelectedItems[iloop];
								Tag = anItem.Tag;
								if(Tag.GetType() == typeof(IADirectory))
								{
									aDir = (IADirectory)anItem.Tag;
									if(aDir != null)
									{
										IAEngineServer.IACentralFiles.DeleteDirectory(aDir.Path);
										changed = true;
									}
								}
								else
								{
									aFile = (IAFile)anItem.Tag;
									if(aFile != null)
									{
										IAEngineServer.IACentralFiles.Delete(aFile.path);
									}
								}
							}
							if(changed)
								showDirectories();
							else
								trvFolders_AfterSelect(null,new TreeViewEventArgs(trvFolders.SelectedNode));
						}
					}
				}
			}
		}

		/// <summary>
		/// Menu Delete and Rename are disabled for the roots, which are recognised by their empty
		/// name, and enabled for every other folder.
		/// </summary>
		private void pumFolder_Popup(object sender, System.EventArgs e)
		{
			TreeNode aNod = trvFolders.SelectedNode;
			if(aNod.Tag != null)
			{
				IADirectory aDir = (IADirectory)aNod.Tag;
				if(aDir.name != "")
				{
					pumFolderDelete.Enabled = true;
					pumFolderRename.Enabled = true;
				}
				else
				{
					pumFolderDelete.Enabled = false;
					pumFolderRename.Enabled = false;
				}
			}
		}

		/// <summary>
		/// A right-click selects the node under the pointer, so the context menu acts on that
		/// folder. Any mouse press in the tree turns Cut and Copy off, and lstFiles_MouseDown turns
		/// them on again. As a result, clipboard captures always come from the file list.
		/// </summary>
		private void trvFolders_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Right)
			{
				TreeNode aNod = trvFolders.GetNodeAt(e.X,e.Y);
				if(aNod != null)
				{
					trvFolders.SelectedNode = aNod;
				}
			}
			tbbCut.Enabled = false;
			tbbCopy.Enabled = false;
		}
	
		/// <summary>
		/// Copies the tags of all selected items into dragItems, remembers the current folder and
		/// starts a drag that allows Move or Copy. DoDragDrop does not return until the drag ends.
		/// trvFolders_DragDrop reads the dragItems field, not the data carried with the drag.
		/// </summary>
		private void lstFiles_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
		{
			dragItems.Clear();
			preDragNod = trvFolders.SelectedNode;
			for(int iloop = 0; iloop < lstFiles.SelectedItems.Count;iloop++)
				dragItems.Add(lstFiles.SelectedItems[iloop].Tag);
			lstFiles.DoDragDrop(dragItems, DragDropEffects.Move | DragDropEffects.Copy);
		}

		private void trvFolders_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			int x, y;
			TreeNode aNod;
			Point p;
			// Drag coordinates are in screen units and are converted to tree client coordinates
			// before hit-testing.
			p = this.trvFolders.PointToClient(new Point(e.X, e.Y));
			x = p.X;
			y = this.trvFolders.PointToClient(new Point(e.X, e.Y)).Y;
			aNod = trvFolders.GetNodeAt(x,y);
			if(aNod != null)
			{
				// Selecting the hovered node highlights the drop target. The AfterSelect this
				// raises returns early because dragItems is not empty.
				trvFolders.SelectedNode = aNod;
				e.Effect = DragDropEffects.Move;
			}
		}

		/// <summary>
		/// Handles a drop onto a tree folder. Within one side a drop moves the item: server items
		/// are renamed into place and local items are moved. A drop that crosses between local and
		/// server copies the item and leaves the source where it was. Each existing target asks
		/// before overwriting, and each failure shows a warning and continues.
		/// </summary>
		private void trvFolders_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			int ploop;
			IADirectory aDir;
			IAFile aFile;
			TreeNode aNod;
			int x, y;
			IADirectory destDir;
			bool changed;

			System.Text.StringBuilder mess;

			Point p;
			p = this.trvFolders.PointToClient(new Point(e.X, e.Y));
			x = p.X;
			y = this.trvFolders.PointToClient(new Point(e.X, e.Y)).Y;
			aNod = trvFolders.GetNodeAt(x,y);
			// Dropping on empty tree space gives a null destination. Nothing is changed, but the
			// cleanup at the end still runs.
			destDir = aNod != null ? (IADirectory)aNod.Tag : null;
			changed = false;
			if(destDir != null && dragItems.Count > 0)
			{
				if(!destDir.local) // destination on server
				{
					bool okChange;
					for(ploop = 0; ploop < dragItems.Count; ploop++)
					{
						if(dragItems[ploop].GetType() == typeof(IADirectory))
						{
							aDir = (IADirectory)dragItems[ploop];
							if(!aDir.local) // from server
							{
								okChange = true;
								if(IAEngineServer.IACentralFiles.DirectoryExists(destDir.Path + aDir.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
										okChange = true;
									else
										okChange = false;
								}
								if(okChange)
								{
									if(!IAEngineServer.IACentralFiles.Rename(aDir.Path,destDir.Path + aDir.name))
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move directory {0}."),aDir.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
									else
										changed = true;
								}
							}
							else // from local host
							{
								okChange = true;
								if(IAEngineServer.IACentralFiles.DirectoryExists(destDir.Path + aDir.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
									{
										okChange = true;
										// Only this branch and the local-file move below delete an
										// existing target before writing. The other branches go
										// ahead after the user says Yes without deleting it first.
										IAEngineServer.IACentralFiles.DeleteDirectory(destDir.Path + aDir.name);
									}
									else
										okChange = false;
								}
								if(okChange)
								{
									if(!IAEngineServer.IACentralFiles.CopyDirectoryToServer(aDir.Path,destDir.Path + aDir.name))
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy directory {0}."),aDir.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
									else
										changed = true;
								}
							}
						}
						if(dragItems[ploop].GetType() == typeof(IAFile))
						{
							aFile = (IAFile)dragItems[ploop];
							if(!aFile.local) // from server
							{
								okChange = true;
								if(IAEngineServer.IACentralFiles.FileExists(destDir.Path + aFile.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
										okChange = true;
									else
										okChange = false;
								}
								if(okChange)
								{
									if (!IAEngineServer.IACentralFiles.Rename(aFile.path,destDir.Path + aFile.name))
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move file {0}."),aFile.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
								}
							}
							else // from local host
							{
								okChange = true;
								if(IAEngineServer.IACentralFiles.FileExists(destDir.Path + aFile.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
										okChange = true;
									else
										okChange = false;
								}
								if(okChange)
								{
									if (!IAEngineServer.IACentralFiles.CopyToServer(aFile.path,destDir.Path + aFile.name))
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
								}
							}
						}
					}
				}
				else // destination local.
				{
					bool okChange;
					for(ploop = 0; ploop < dragItems.Count; ploop++)
					{
						if(dragItems[ploop].GetType() == typeof(IADirectory))
						{
							aDir = (IADirectory)dragItems[ploop];
							if(!aDir.local) // from server
							{
								okChange = true;
								if(Directory.Exists(destDir.Path + aDir.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
										okChange = true;
									else
										okChange = false;
								}
								if(okChange)
								{
									if (!IAEngineServer.IACentralFiles.CopyDirectoryFromServer(aDir.Path,destDir.Path + aDir.name))
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy directory {0}."),aDir.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
									else
										changed = true;
								}
							}
							else // from local host
							{
								okChange = true;
								if(Directory.Exists(destDir.Path + aDir.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aDir.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this directory?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
										okChange = true;
									else
										okChange = false;
								}
								if(okChange)
								{
									try
									{
										Directory.Move(aDir.Path,destDir.Path + aDir.name);
										changed = true;
									}
									catch
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move directory {0}."),aDir.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
								}
							}
						}
						if(dragItems[ploop].GetType() == typeof(IAFile))
						{
							aFile = (IAFile)dragItems[ploop];
							if(!aFile.local) // from server
							{
								okChange = true;
								if(File.Exists(destDir.Path + aFile.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
										okChange = true;
									else
										okChange = false;
								}
								if(okChange)
								{
									if (!IAEngineServer.IACentralFiles.CopyFromServer(aFile.path,destDir.Path + aFile.name))
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy file {0}."),aFile.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
								}
							}
							else // from local host
							{
								okChange = true;
								if(File.Exists(destDir.Path + aFile.name))
								{
									mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "{0} already exists."),destDir.Path + aFile.name));
									mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Do you wish to overwrite this file?"));
									if(MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Overwrite"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
									{
										try
										{
											File.Delete(destDir.Path + aFile.name);
										}
										catch{}
										okChange = true;
									}
									else
										okChange = false;
								}
								if(okChange)
								{
									try
									{
										File.Move(aFile.path,destDir.Path + aFile.name);
									}
									catch
									{
										mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to move file {0}."),aFile.name));
										mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "It may be in use or it already exists in this location."));
										MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
									}
								}
							}
						}
					}
				}
			}
            // Emptied before the selection is restored, so the AfterSelect raised by that
            // assignment reloads the list instead of returning early.
            dragItems.Clear();
			trvFolders.SelectedNode = preDragNod;
			if(!changed)
				trvFolders_AfterSelect(null,new TreeViewEventArgs(preDragNod));
			else
				showDirectories();
		}

		/// <summary>
		/// Starts in-place editing only when exactly one item is selected. The rename itself
		/// happens in lstFiles_AfterLabelEdit. The F2 key also reaches this handler.
		/// </summary>
		private void pumFileRename_Click(object sender, System.EventArgs e)
		{
			if(lstFiles.SelectedItems != null)
			{
				if(lstFiles.SelectedItems.Count == 1)
				{
					lstFiles.SelectedItems[0].BeginEdit();
				}
			}
		}

		/// <summary>
		/// Renames the edited item on disk or on the server. The parent part of the path is kept
		/// and the last segment is replaced with the new label; a change that differs only in
		/// letter case is ignored. On any exception the edit is cancelled, which restores the old
		/// label. On success the item's tag is updated in place.
		/// </summary>
		private void lstFiles_AfterLabelEdit(object sender, System.Windows.Forms.LabelEditEventArgs e)
		{
			// e.Label is null when the edit was cancelled or the text was left unchanged, so there
			// is nothing to rename.
			if(e.Label == null)
				return;
			ListViewItem anItem = lstFiles.SelectedItems[0];
			string thePath;
			string newPath;
			object Tag = lstFiles.SelectedItems[0].Tag;
			if(Tag.GetType() == typeof(IAFile))
			{
				IAFile aFile = (IAFile)Tag;
				if(aFile.local)
				{
					thePath = aFile.path;
					// This takes the whole string, so the file path is kept as it is. Only the
					// folder branches below drop a final character.
					thePath = thePath.Substring(0,thePath.Length);
					// For example, C:\Store\a.xls edited to b.xls becomes C:\Store\b.xls.
					newPath = thePath.Substring(0,thePath.LastIndexOf("\\")) + @"\" + e.Label;
					if(thePath.ToUpper() == newPath.ToUpper())
						return;
					try
					{
						File.Move(thePath,newPath);
						aFile.path = newPath;
						aFile.name = aFile.path.Substring(aFile.path.LastIndexOf("\\") + 1);
					}
					catch
					{
						e.CancelEdit = true;
						MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to rename file"),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				}
				else
				{
					thePath = aFile.path;
					newPath = thePath.Substring(0,thePath.LastIndexOf("\\")) + @"\" + e.Label;
					if(thePath.ToUpper() == newPath.ToUpper())
						return;
					try
					{
						IAEngineServer.IACentralFiles.Rename(thePath,newPath);
						aFile.path = newPath;
						aFile.name = aFile.path.Substring(aFile.path.LastIndexOf("\\") + 1);
					}
					catch
					{
						e.CancelEdit = true;
						MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to rename file"),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				}
			}
			else
			{
				IADirectory aDir = (IADirectory)Tag;
				if(aDir.local)
				{
					thePath = aDir.Path;
					// Drops the last character of the folder Path before replacing the last
					// segment. For example, C:\Store\Old\ becomes C:\Store\Old, and with the label
					// New the target is C:\Store\New.
					thePath = thePath.Substring(0,thePath.Length - 1);;
					newPath = thePath.Substring(0,thePath.LastIndexOf("\\")) + @"\" + e.Label;
					if(thePath.ToUpper() == newPath.ToUpper())
						return;
					try
					{
						Directory.Move(thePath,newPath);
						aDir.Path = newPath;
						aDir.name = aDir.Path.Substring(aDir.Path.LastIndexOf("\\") + 1);
					}
					catch
					{
						e.CancelEdit = true;
						MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to rename directory"),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				}
				else
				{
					thePath = aDir.Path;
					thePath = thePath.Substring(0,thePath.Length - 1);;
					newPath = thePath.Substring(0,thePath.LastIndexOf("\\")) + @"\" + e.Label;
					if(thePath.ToUpper() == newPath.ToUpper())
						return;
					try
					{
						IAEngineServer.IACentralFiles.Rename(thePath,newPath);
						aDir.Path = newPath;
						aDir.name = aDir.Path.Substring(aDir.Path.LastIndexOf("\\") + 1);
					}
					catch
					{
						e.CancelEdit = true;
						MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to rename directory"),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				}
				// A renamed folder also appears in the tree, so the tree is rebuilt before the
				// list is reloaded.
				showDirectories();
			}
			trvFolders_AfterSelect(null, new TreeViewEventArgs(trvFolders.SelectedNode));
		}

		/// <summary>
		/// Renames the tree folder that is being edited, using the same path rule as the list
		/// rename: drop the final character, then replace the last segment. It reads the selected
		/// node, which is the one both callers of BeginEdit put into edit mode. On failure the edit
		/// is cancelled, so the node keeps its old text. On success only the node's tag is updated;
		/// the tree is not rebuilt.
		/// </summary>
		private void trvFolders_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
		{
			if(e.Label == null)
				return;
			string thePath;
			string newPath;
			object Tag = trvFolders.SelectedNode.Tag;
			IADirectory aDir = (IADirectory)Tag;
			if(aDir.local)
			{
				thePath = aDir.Path;
				thePath = thePath.Substring(0,thePath.Length - 1);;
				newPath = thePath.Substring(0,thePath.LastIndexOf("\\")) + @"\" + e.Label;
				if(thePath.ToUpper() == newPath.ToUpper())
					return;
				try
				{
					Directory.Move(thePath,newPath);
					aDir.Path = newPath;
					aDir.name = newPath.Substring(newPath.LastIndexOf("\\") + 1);
				}
				catch
				{
					e.CancelEdit = true;
					System.Text.StringBuilder mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to name folder as {0}"),e.Label));
					mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Check that a folder of this name noes not already exist"));
					MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
			else
			{
				thePath = aDir.Path;
				thePath = thePath.Substring(0,thePath.Length - 1);;
				newPath = thePath.Substring(0,thePath.LastIndexOf("\\")) + @"\" + e.Label;
				if(thePath.ToUpper() == newPath.ToUpper())
					return;
				try
				{
					IAEngineServer.IACentralFiles.Rename(thePath,newPath);
					aDir.Path = newPath;
					aDir.name = newPath.Substring(newPath.LastIndexOf("\\") + 1);
				}
				catch
				{
					e.CancelEdit = true;
					System.Text.StringBuilder mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to name folder as {0}"),e.Label));
					mess.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Check that a folder of this name noes not already exist"));
					MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Error"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
		}

		/// <summary>
		/// Starts in-place editing of the selected folder unless it is a root, which has an empty
		/// name. The F2 key in the tree also reaches this handler.
		/// </summary>
		private void pumFolderRename_Click(object sender, System.EventArgs e)
		{
			if(trvFolders.SelectedNode != null)
			{
				IADirectory aDir = (IADirectory)trvFolders.SelectedNode.Tag;
				if(aDir.name != "")
					trvFolders.SelectedNode.BeginEdit();		
			}
		}

		/// <summary>
		/// While the left button is held down, the selection follows the pointer across the tree.
		/// </summary>
		private void trvFolders_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Left)
			{
				TreeNode aNod = trvFolders.GetNodeAt(e.X,e.Y);
				if(aNod != null)
				{
					trvFolders.SelectedNode = aNod;
				}
			}
		}

		/// <summary>
		/// Creates a new folder under the selected one with the first free name from the sequence
		/// NewFolder, NewFolder1, NewFolder2, and so on. For example, if NewFolder and NewFolder1
		/// already exist, NewFolder2 is created. The new node is added under the current one,
		/// selected, and put into label editing, so the name the user types goes through
		/// trvFolders_AfterLabelEdit.
		/// </summary>
		private void newFolder()
		{
			string newName;
			string currentFolder;
			object Tag;
			object Tag2;
			TreeNode newNod;
			int usn;
			string currentName;
			string currentFullPath;
			TreeNode currentNode = trvFolders.SelectedNode;
			if(currentNode != null)
			{
				Tag = trvFolders.SelectedNode.Tag;
				IADirectory currentDirectory = (IADirectory)Tag;
				currentFolder = currentDirectory.Path;
				// A trailing backslash is added so that appending the new name gives a child path.
				if(!currentFolder.EndsWith(@"\"))
					currentFolder += @"\";
				if(currentDirectory.local)
				{
					currentName = "NewFolder";
					currentFullPath = currentFolder + currentName;
					if(Directory.Exists(currentFullPath))
					{
						usn = 0;

						currentName = "NewFolder";
						currentFullPath = currentFolder + currentName;
						while (Directory.Exists(currentFullPath))
						{
							usn++;
							currentName = "NewFolder" + usn.ToString();
							currentFullPath = currentFolder + currentName;
						}
					}
					Directory.CreateDirectory(currentFullPath);

					Tag2 = new IADirectory();
					((IADirectory)Tag2).name = currentName;
					((IADirectory)Tag2).local = true;
					((IADirectory)Tag2).Path = currentFullPath;
					// The new node's image indexes are not set, so it uses the tree's default
					// image 0, both when selected and when not.
					newNod = currentNode.Nodes.Add(currentName);
					newNod.Tag = Tag2;
					currentNode.Expand();
					trvFolders.SelectedNode = newNod;
					newNod.BeginEdit();
				}
				else
				{
					currentName = "NewFolder";
					currentFullPath = currentFolder + currentName;
					// The server side follows the same naming loop, using the central-files
					// existence check.
					if(IAEngineServer.IACentralFiles.DirectoryExists(currentFullPath))
					{
						usn = 0;

						currentName = "NewFolder";
						currentFullPath = currentFolder + currentName;
						while (IAEngineServer.IACentralFiles.DirectoryExists(currentFullPath))
						{
							usn++;
							currentName = "NewFolder" + usn.ToString();
							currentFullPath = currentFolder + currentName;
						}
					}
					IAEngineServer.IACentralFiles.CreateDirectory(currentFullPath);

					Tag2 = new IADirectory();
					((IADirectory)Tag2).name = currentName;
					((IADirectory)Tag2).local = false;
					((IADirectory)Tag2).Path = currentFullPath;
					newNod = currentNode.Nodes.Add(currentName);
					newNod.Tag = Tag2;
					currentNode.Expand();
					trvFolders.SelectedNode = newNod;
					newNod.BeginEdit();
				}
			}
		}

		/// <summary>
		/// Replaces the root icon, image 2 of imgIcons, with the FormIcon.ico resource from the
		/// branding assembly when that resource exists and is not empty. An image that cannot be
		/// decoded is ignored and the default stays. The saved size and position are then restored
		/// and the OK state is computed.
		/// </summary>
		private void frmStore_Load(object sender, System.EventArgs e)
		{
			System.Reflection.Assembly myAssm = BrandingManager.GetBrandingAssembly();
			string resourceFolder = "IABranding.Images";
			System.IO.Stream resourceStream = myAssm.GetManifestResourceStream(resourceFolder + ".FormIcon.ico");
			if(resourceStream != null && resourceStream.Length > 0)
			{
				try
				{
					imgIcons.Images[2] = new System.Drawing.Bitmap(resourceStream);
				}
				catch{}
			}
			IAForms.IAForms newForm = new IAForms.IAForms();
			newForm.loadFormSizeAndPos(this,false);
			enableOKBut();
		}

		/// <summary>
		/// Also saves the window geometry when the form is closed from its title bar, since OK and
		/// Cancel hide the form instead of closing it.
		/// </summary>
		private void frmStore_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			IAForms.IAForms newForm = new IAForms.IAForms();
			newForm.saveForm(this);
		}

		/// <summary>
		/// Any press in the list turns Cut and Copy on. Pressing on a file copies its name into the
		/// target box, except for RunReport, so SaveReport and OpenReport start with the clicked
		/// name.
		/// </summary>
		private void lstFiles_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			tbbCut.Enabled = true;
			tbbCopy.Enabled = true;
			if(lstFiles.SelectedItems != null)
			{
				object Tag;
				ListViewItem anItem = lstFiles.GetItemAt(e.X,e.Y);
				if(anItem != null)
				{
					Tag = anItem.Tag;
					if(Tag.GetType() == typeof(IAFile))
					{
						IAFile aFile = (IAFile)Tag;
						if(aFile != null)
						{
							if(action != eActions.RunReport)
								edtTargetSubDir.Text = aFile.name;
						}
					}
				}
			}
		}

		/// <summary>
		/// Copies a local folder tree into target. topDir loses its last character first. For
		/// example, with C:\A\Rep\ and target C:\B\, the source becomes C:\A\Rep and the copy root
		/// becomes C:\B\Rep. Files directly in the folder are copied with overwrite, and then
		/// copyDir walks directory, recreating subfolders and copying files.
		/// </summary>
		private void copyDirectory(string directory, string topDir, string target)
		{
			topDir = topDir.Substring(0,topDir.Length -1);
			string[] theFiles = System.IO.Directory.GetFiles(topDir);
			target += Path.GetFileName(topDir);
			try
			{
				// A failure to create the copy root is ignored here. Each file copy that then
				// fails reports its own warning.
				System.IO.Directory.CreateDirectory(target);
			}
			catch{}
			for (int loop = 0;loop <= theFiles.GetUpperBound(0);loop++)
			{
				string fn = theFiles[loop];
				// The part of the path after topDir keeps its leading separator. For example,
				// C:\A\Rep\x.xls becomes C:\B\Rep\x.xls.
				string tgtFn = target + fn.Substring(topDir.Length);
				try
				{
					File.Copy(fn,tgtFn,true);
				}
				catch (Exception ex)
				{
					System.Text.StringBuilder mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy {0}"),fn));
					mess.AppendLine(ex.Message);
					MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Information);
				}
			}
			copyDir(directory,topDir,target);
		}

		/// <summary>
		/// Walks directory depth-first, recreating each subfolder under target before going into
		/// it, and then copies that level's files with overwrite. Relative paths are always
		/// measured from topDir, so C:\A\Rep\Sub\y.xls goes to C:\B\Rep\Sub\y.xls. A failed file
		/// copy shows a message and the walk continues. Errors from GetDirectories or
		/// CreateDirectory are not caught here.
		/// </summary>
		private void copyDir(string directory, string topDir, string target)
		{
			int loop = 0;
			string[] theDirs = System.IO.Directory.GetDirectories(directory);
			for (loop = 0; loop <= theDirs.GetUpperBound(0);loop++)
			{
				string fn = theDirs[loop];
				string tgtFn = target + fn.Substring(topDir.Length);
				System.IO.Directory.CreateDirectory(tgtFn);
				copyDir(fn,topDir,target);
			}
			string[] theFiles = System.IO.Directory.GetFiles(directory);
			for (loop = 0;loop <= theFiles.GetUpperBound(0);loop++)
			{
				string fn = theFiles[loop];
				string tgtFn = target + fn.Substring(topDir.Length);
				try
				{
					File.Copy(fn,tgtFn,true);
				}
				catch (Exception ex)
				{
					System.Text.StringBuilder mess = new System.Text.StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to copy {0}"),fn));
					mess.AppendLine(ex.Message);
					MessageBox.Show(mess.ToString(),TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Warning"),MessageBoxButtons.OK,MessageBoxIcon.Information);
				}
			}
		}

		/// <summary>
		/// Delete and F2 in the tree call the folder menu handlers directly, so the root check in
		/// pumFolder_Popup is not applied on this route.
		/// </summary>
		private void trvFolders_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if(e.KeyCode == Keys.Delete)
				pumFolderDelete_Click(null,null);
			if(e.KeyCode == Keys.F2)
				pumFolderRename_Click(null,null);
		}

		/// <summary>
		/// Delete and F2 in the list call the file menu handlers directly.
		/// </summary>
		private void lstFiles_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if(e.KeyCode == Keys.Delete)
				pumFileDelete_Click(null,null);
			if(e.KeyCode == Keys.F2)
				pumFileRename_Click(null,null);
		}

		/// <summary>
		/// Disables OK when the target box is blank or only whitespace, whatever the action.
		/// enableOKBut also writes butOK.Enabled, and whichever runs last decides the state.
		/// </summary>
		private void edtTargetSubDir_TextChanged(object sender, System.EventArgs e)
		{
			if(edtTargetSubDir.Text.Trim() == "")
				butOK.Enabled = false;
			else
				butOK.Enabled = true;
		}

		/// <summary>
		/// Empties any drag list left over from a drag that ended somewhere other than the tree.
		/// Until it is emptied, AfterSelect would keep returning early.
		/// </summary>
		private void trvFolders_Click(object sender, System.EventArgs e)
		{
			dragItems.Clear();
		}

		/// <summary>
		/// Only for RunReport and OpenReport: OK is enabled exactly when one list item is selected
		/// and its Tag is an IAFile. For other actions this method changes nothing, and
		/// edtTargetSubDir_TextChanged alone controls OK.
		/// </summary>
		private void enableOKBut()
		{
            if (action == eActions.RunReport || action == eActions.OpenReport)
            {
                if (lstFiles.SelectedItems != null)
                {
                    if (lstFiles.SelectedItems.Count == 1)
                    {
                        object anItem = lstFiles.SelectedItems[0].Tag;
                        if (anItem.GetType() == typeof(IAFile))
                        {
                            butOK.Enabled = true;
                        }
                        else
                        {
                            butOK.Enabled = false;
                        }
                    }
                    else
                    {
                        butOK.Enabled = false;
                    }
                }
                else
                {
                    butOK.Enabled = false;
                }
            }
		}

		private void lstFiles_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			enableOKBut();
		}

		/// <summary>
		/// Enables Delete and Rename whenever at least one item is selected. Rename then acts only
		/// when exactly one item is selected.
		/// </summary>
		private void pumFile_Popup(object sender, System.EventArgs e)
		{
			if(lstFiles.SelectedItems != null)
			{
				if(lstFiles.SelectedItems.Count > 0)
				{
					pumFileDelete.Enabled = true;
					pumFileRename.Enabled = true;
				}
				else
				{
					pumFileDelete.Enabled = false;
					pumFileRename.Enabled = false;
				}
			}
			else
			{
				pumFileDelete.Enabled = false;
				pumFileRename.Enabled = false;
			}
		}
	}
}
