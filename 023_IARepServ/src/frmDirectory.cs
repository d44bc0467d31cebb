/*
 * A modal dialog for browsing a report server's folder tree and choosing either an existing report
 * to load or a folder plus a new name to save under. The caller sets url and forLoad before
 * showing it. Load only fills the address box, so the tree stays empty until Go or Refresh calls
 * showDirectories, which builds the root and two folder levels through theRS.Directory. Expanding
 * a node fetches one more level, tracked in p_expandList. Selecting a folder lists its contents,
 * and OK writes the chosen path into filename before closing.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using IAEngine;

namespace IARepServ
{
	public class frmDirectory : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.ImageList imgToolbar;
		private System.Windows.Forms.ImageList imgIcons;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.ToolBarButton tbbRefresh;
		private System.Windows.Forms.ToolBarButton tbbUp;
		private System.Windows.Forms.Panel pnlTop;
		private System.Windows.Forms.ListView lstFiles;
		private System.Windows.Forms.Splitter splVert;
		private System.Windows.Forms.TreeView trvFolders;
		private System.Windows.Forms.ColumnHeader colName;
		public System.Windows.Forms.ToolBar tlbMain;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Remote directory client behind every listing; showDirectories points it at the server
		/// address before each rebuild.
		/// </summary>
		private AlteRo.IASQLRS theRS;
		/// <summary>
		/// Copied into the address box on Load and overwritten by each showDirectories call, so
		/// Refresh reloads the last server actually listed.
		/// </summary>
		public string url;
		/// <summary>
		/// Result of the dialog, assigned only in butOK_Click; Cancel or an invalid selection
		/// leaves it unchanged.
		/// </summary>
		public string filename;
		private System.Windows.Forms.Label lblRepServ;
		private System.Windows.Forms.TextBox edtURL;
		private System.Windows.Forms.Button butGO;
		/// <summary>
		/// Nodes whose grandchildren were already fetched, so a second expand adds no duplicates.
		/// Created in Load, which must run before showDirectories adds to it.
		/// </summary>
		private ArrayList p_expandList;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.TextBox edtName;
		/// <summary>
		/// True means pick an existing file; false means pick a folder and type a name, which shows
		/// the name box and renames OK to Save.
		/// </summary>
		public bool forLoad;
		//=========================================================================

		public frmDirectory()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			theRS = new AlteRo.IASQLRS();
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmDirectory));
			this.butOK = new System.Windows.Forms.Button();
			this.imgToolbar = new System.Windows.Forms.ImageList(this.components);
			this.imgIcons = new System.Windows.Forms.ImageList(this.components);
			this.butCancel = new System.Windows.Forms.Button();
			this.tbbRefresh = new System.Windows.Forms.ToolBarButton();
			this.tbbUp = new System.Windows.Forms.ToolBarButton();
			this.pnlTop = new System.Windows.Forms.Panel();
			this.lstFiles = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.splVert = new System.Windows.Forms.Splitter();
			this.trvFolders = new System.Windows.Forms.TreeView();
			this.tlbMain = new System.Windows.Forms.ToolBar();
			this.lblRepServ = new System.Windows.Forms.Label();
			this.edtURL = new System.Windows.Forms.TextBox();
			this.butGO = new System.Windows.Forms.Button();
			this.lblName = new System.Windows.Forms.Label();
			this.edtName = new System.Windows.Forms.TextBox();
			this.pnlTop.SuspendLayout();
			this.SuspendLayout();
			// 
			// butOK
			// 
			this.butOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.butOK.Enabled = false;
			this.butOK.Location = new System.Drawing.Point(400, 392);
			this.butOK.Name = "butOK";
			this.butOK.Size = new System.Drawing.Size(56, 23);
			this.butOK.TabIndex = 9;
			this.butOK.Text = "&OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// imgToolbar
			// 
			this.imgToolbar.ImageSize = new System.Drawing.Size(16, 16);
			this.imgToolbar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgToolbar.ImageStream")));
			this.imgToolbar.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// imgIcons
			// 
			this.imgIcons.ImageSize = new System.Drawing.Size(16, 16);
			this.imgIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgIcons.ImageStream")));
			this.imgIcons.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// butCancel
			// 
			this.butCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.butCancel.Location = new System.Drawing.Point(464, 392);
			this.butCancel.Name = "butCancel";
			this.butCancel.Size = new System.Drawing.Size(56, 23);
			this.butCancel.TabIndex = 12;
			this.butCancel.Text = "&Cancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// tbbRefresh
			// 
			this.tbbRefresh.Enabled = false;
			this.tbbRefresh.ImageIndex = 1;
			this.tbbRefresh.Tag = "REFRESH";
			// 
			// tbbUp
			// 
			this.tbbUp.Enabled = false;
			this.tbbUp.ImageIndex = 0;
			this.tbbUp.Tag = "UP";
			// 
			// pnlTop
			// 
			this.pnlTop.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlTop.Controls.Add(this.lstFiles);
			this.pnlTop.Controls.Add(this.splVert);
			this.pnlTop.Controls.Add(this.trvFolders);
			this.pnlTop.Location = new System.Drawing.Point(0, 56);
			this.pnlTop.Name = "pnlTop";
			this.pnlTop.Size = new System.Drawing.Size(528, 328);
			this.pnlTop.TabIndex = 8;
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
			this.lstFiles.Size = new System.Drawing.Size(307, 328);
			this.lstFiles.SmallImageList = this.imgIcons;
			this.lstFiles.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lstFiles.TabIndex = 7;
			this.lstFiles.View = System.Windows.Forms.View.Details;
			this.lstFiles.SelectedIndexChanged += new System.EventHandler(this.lstFiles_SelectedIndexChanged);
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
			this.splVert.Size = new System.Drawing.Size(5, 328);
			this.splVert.TabIndex = 6;
			this.splVert.TabStop = false;
			// 
			// trvFolders
			// 
			this.trvFolders.AllowDrop = true;
			this.trvFolders.Dock = System.Windows.Forms.DockStyle.Left;
			this.trvFolders.FullRowSelect = true;
			this.trvFolders.HideSelection = false;
			this.trvFolders.ImageList = this.imgIcons;
			this.trvFolders.LabelEdit = true;
			this.trvFolders.Location = new System.Drawing.Point(0, 0);
			this.trvFolders.Name = "trvFolders";
			this.trvFolders.Size = new System.Drawing.Size(216, 328);
			this.trvFolders.Sorted = true;
			this.trvFolders.TabIndex = 5;
			this.trvFolders.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.trvFolders_AfterExpand);
			this.trvFolders.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.trvFolders_AfterSelect);
			// 
			// tlbMain
			// 
			this.tlbMain.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.tlbMain.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																					   this.tbbUp,
																					   this.tbbRefresh});
			this.tlbMain.Divider = false;
			this.tlbMain.DropDownArrows = true;
			this.tlbMain.ImageList = this.imgToolbar;
			this.tlbMain.Location = new System.Drawing.Point(0, 0);
			this.tlbMain.Name = "tlbMain";
			this.tlbMain.ShowToolTips = true;
			this.tlbMain.Size = new System.Drawing.Size(528, 26);
			this.tlbMain.TabIndex = 7;
			this.tlbMain.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.tlbMain_ButtonClick);
			// 
			// lblRepServ
			// 
			this.lblRepServ.Location = new System.Drawing.Point(0, 32);
			this.lblRepServ.Name = "lblRepServ";
			this.lblRepServ.Size = new System.Drawing.Size(80, 23);
			this.lblRepServ.TabIndex = 13;
			this.lblRepServ.Text = "Report Server:";
			// 
			// edtURL
			// 
			this.edtURL.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.edtURL.Location = new System.Drawing.Point(80, 32);
			this.edtURL.Name = "edtURL";
			this.edtURL.Size = new System.Drawing.Size(392, 20);
			this.edtURL.TabIndex = 14;
			this.edtURL.Text = "http://localHost/ReportServer";
			// 
			// butGO
			// 
			this.butGO.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.butGO.ForeColor = System.Drawing.SystemColors.ControlText;
			this.butGO.Image = ((System.Drawing.Image)(resources.GetObject("butGO.Image")));
			this.butGO.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.butGO.Location = new System.Drawing.Point(472, 32);
			this.butGO.Name = "butGO";
			this.butGO.Size = new System.Drawing.Size(48, 21);
			this.butGO.TabIndex = 15;
			this.butGO.Text = "&Go";
			this.butGO.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.butGO.Click += new System.EventHandler(this.butGO_Click);
			// 
			// lblName
			// 
			this.lblName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lblName.Location = new System.Drawing.Point(8, 392);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(48, 23);
			this.lblName.TabIndex = 16;
			this.lblName.Text = "Name:";
			// 
			// edtName
			// 
			this.edtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.edtName.Location = new System.Drawing.Point(56, 392);
			this.edtName.Name = "edtName";
			this.edtName.Size = new System.Drawing.Size(336, 20);
			this.edtName.TabIndex = 17;
			this.edtName.Text = "";
			this.edtName.TextChanged += new System.EventHandler(this.edtName_TextChanged);
			// 
			// frmDirectory
			// 
			this.AcceptButton = this.butOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.butCancel;
			this.ClientSize = new System.Drawing.Size(528, 421);
			this.Controls.Add(this.edtName);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.butGO);
			this.Controls.Add(this.edtURL);
			this.Controls.Add(this.lblRepServ);
			this.Controls.Add(this.pnlTop);
			this.Controls.Add(this.tlbMain);
			this.Controls.Add(this.butOK);
			this.Controls.Add(this.butCancel);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "frmDirectory";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Reporting Services Directory";
			this.Load += new System.EventHandler(this.frmDirectory_Load);
			this.Closed += new System.EventHandler(this.frmDirectory_Closed);
			this.pnlTop.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Passes each caption through the terminology manager. Load runs it last, after choosing
		/// the OK or Save caption, so the mode-specific text is the one translated.
		/// </summary>
		private void TranslateTexts()
		{
			Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.MSG, Text);
			butCancel.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.CAP, butCancel.Text);	
			butOK.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.CAP, butOK.Text);
			butGO.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.CAP, butGO.Text);
			lblName.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.NCP, lblName.Text);
			lblRepServ.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.NCP, lblRepServ.Text);
			tbbRefresh.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.NCP, tbbRefresh.Text);
			tbbUp.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.NCP, tbbUp.Text);
			colName.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.NCP, colName.Text);
		}
		//========================================================================
		private void showDirectories(string theURL)
		{
			// Stored so the Refresh button can rebuild the same server's tree later.
			this.url = theURL;
			this.theRS.Url = theURL;
			this.Cursor = Cursors.WaitCursor;
			trvFolders.Nodes.Clear();
			try
			{
				try
				{
					// Null path lists the top level. Each row has column 0 starting with "+" for a
					// folder and column 1 holding the full path.
					string[,] folders = theRS.Directory(null, null);
					string[,] subFolders;
					int i, j;
					string item;
					TreeNode folderNode;
					TreeNode subNode;
					TreeNode subSubNode;
					// return data is {[+|-], {[path/][name][.ext]}} where first element is non-empty for sub-directories
					IADirectory dir = new IADirectory();
					dir.path = null;
					dir.name = "";
					folderNode = trvFolders.Nodes.Add("Reporting Services");
					folderNode.ImageIndex = 2;
					folderNode.SelectedImageIndex = 2;
					folderNode.Tag = dir;
					// Loads top folders and their subfolders up front so each visible folder can
					// already show an expand box; deeper levels are added in
					// trvFolders_AfterExpand.
					for (i = 0; i <= folders.GetUpperBound(0); i++)
					{
						item = folders.GetValue(i,0).ToString().Substring(0,1);
						if (item == "+")
						{
							dir = new IADirectory();
							// Display name is the text after the last "/", e.g. "/Sales/Monthly"
							// gives "Monthly"; with no slash LastIndexOf is -1 and the whole path
							// is kept.
							dir.name = folders[i,1].Substring(folders[i,1].LastIndexOf("/") + 1);
							dir.path = folders[i,1];
							subNode = folderNode.Nodes.Add(dir.name);
							subNode.ImageIndex = 0;
							subNode.SelectedImageIndex = 1;
							subNode.Tag = dir;
							subFolders = theRS.Directory(dir.path, null);
							for (j = 0; j <= subFolders.GetUpperBound(0); j++)
							{
								item = subFolders[j,0].Substring(0,1);
								if (item == "+")
								{
									dir = new IADirectory();
									dir.name = subFolders[j,1].Substring(subFolders[j,1].LastIndexOf("/") + 1);
									dir.path = subFolders[j,1];
									subSubNode = subNode.Nodes.Add(dir.name);
									subSubNode.ImageIndex = 0;
									subSubNode.SelectedImageIndex = 1;
									subSubNode.Tag = dir;
								}
							}
						}
					}
					// The root's two levels are already loaded, so marking it expanded stops the
					// Expand call below from fetching its children's folders a second time.
					this.p_expandList.Add(folderNode);
					folderNode.Expand();
					tbbRefresh.Enabled = true;
					// Setting SelectedNode raises AfterSelect, which fills the file list for that
					// folder.
					if (folderNode.Nodes.Count > 0)
					{
						trvFolders.SelectedNode = folderNode.Nodes[0];
					}
					else
					{
						trvFolders.SelectedNode = folderNode;
					}
				}
				catch
				{
					// Any failure while listing, including a row with an empty first column where
					// Substring throws, lands here and leaves a partly built tree.
					MessageBox.Show("There was an error connecting to the web reporting server", "Error", 
						MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			catch
			{
				MessageBox.Show("There was an error connecting to the web reporting server", "Error", 
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			// Reached after success or the error message, so the wait cursor is always cleared.
			this.Cursor = Cursors.Default;
		}
		//========================================================================
		private void frmDirectory_Load(object sender, System.EventArgs e)
		{
			IAForms.IAForms iaFO = new IAForms.IAForms();
			// Restores the size and position that frmDirectory_Closed saves.
			iaFO.loadFormSizeAndPos(this, false);
			this.p_expandList = new ArrayList();
			this.edtURL.Text = url;
			if (forLoad)
			{
				lblName.Visible = false;
				edtName.Visible = false;
				butOK.Text = "&OK";
			}
			else
			{
				lblName.Visible = true;
				edtName.Visible = true;
				butOK.Text = "&Save";
			}
			this.TranslateTexts();
		}
		//========================================================================
		private void trvFolders_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			TreeNode node = e.Node;
			// Root has a null-free Tag too, so only the expand list guards it. An expanding node's
			// children already exist; this loop fetches each child's subfolders, keeping the tree
			// one level ahead of what is shown.
			if ((node.Tag != null) && (this.p_expandList.IndexOf(node) == -1))
			{
				int i;
				IADirectory dir;
				string[,] data;
				string item;
				TreeNode newNode;
				TreeNode parent;
				this.p_expandList.Add(node);
				dir = (IADirectory)node.Tag;
				for (i = 0; i < node.Nodes.Count; i++)
				{
					parent = node.Nodes[i];
					// Unlike the initial listing, this call passes a "*.*" filter; only "+" rows
					// are used.
					data = this.theRS.Directory(((IADirectory)parent.Tag).path, "*.*");
					for (int j = 0; j <= data.GetUpperBound(0); j++)
					{
						item = data.GetValue(j,0).ToString().Substring(0,1);
						if (item == "+")
						{
							dir = new IADirectory();
							dir.name = data[j,1].Substring(data[j,1].LastIndexOf("/") + 1);
							dir.path = data[j,1];
							newNode = parent.Nodes.Add(dir.name);
							newNode.ImageIndex = 0;
							newNode.SelectedImageIndex = 1;
							newNode.Tag = dir;
						}
					}
				}
			}
			this.Cursor = Cursors.Default;
		}
		//========================================================================
		private void trvFolders_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Up is enabled only for a non-root node, since it moves to the parent.
			this.Cursor = Cursors.WaitCursor;
			TreeNode node = e.Node;
			if (node != null)
			{
				if (node.Parent == null)
				{
					tbbUp.Enabled = false;
				}
				else
				{
					tbbUp.Enabled = true;
				}
			}
			else
			{
				tbbUp.Enabled = false;
			}
			// The root's Tag is a directory with a null path, so selecting the root lists the top
			// level again.
			IADirectory dir = (IADirectory)node.Tag;
			// first, clear the list view
			lstFiles.Items.Clear();
			if (dir != null)
			{
				// return data is {[+|-], {[path/][name][.ext]}} where first element is non-empty for sub-directories    
				string[,] data = this.theRS.Directory(dir.path, null);
				string item;
				IAFile file;
				ListViewItem newItem;
				for (int i = 0; i <= data.GetUpperBound(0); i++)
				{
					// Rows without "+" become files: a path ending in ".XLS" in any case gets icon
					// 3, anything else icon 4. Folders get icon 0 and stay listable but cannot be
					// chosen.
					if (data.GetValue(i,0).ToString().Substring(0,1) != "+")
					{
						file = new IAFile();
						file.name = data[i,1].Substring(data[i,1].LastIndexOf("/") + 1);
						file.path = data[i,1];
						newItem = this.lstFiles.Items.Add(file.name);
						newItem.Tag = file;
						item = file.path.ToUpper();
						if (item.EndsWith(".XLS"))
						{
							newItem.ImageIndex = 3;
							newItem.StateImageIndex = 3;
						}
						else
						{
							newItem.ImageIndex = 4;
							newItem.StateImageIndex = 4;
						}
					}
					else
					{
						IADirectory subDir = new IADirectory();
						subDir.name = data[i,1].Substring(data[i,1].LastIndexOf("/") + 1);
						subDir.path = data[i,1];
						newItem = this.lstFiles.Items.Add(subDir.name);
						newItem.Tag = subDir;
						newItem.ImageIndex = 0;
						newItem.StateImageIndex = 0;
					}
				}
			}
			// Selecting the first item raises lstFiles_SelectedIndexChanged, which sets OK. An
			// empty folder disables OK in load mode and re-checks the name in save mode.
			if (lstFiles.Items.Count > 0)
			{
				lstFiles.Items[0].Selected = true;
			}
			else if (forLoad)
			{
				butOK.Enabled = false;
			}
			else
			{
				edtName_TextChanged(null, null);
			}
			this.Cursor = Cursors.Default;
		}
		//========================================================================
		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// butCancel carries DialogResult.Cancel, and filename is left as it was.
			theRS = null;
			this.Close();
		}
		//========================================================================
		private void butOK_Click(object sender, System.EventArgs e)
		{
			Cursor = Cursors.WaitCursor;

			object obj;
			string localFile;

			if (forLoad)
			{
				// Only a single selected file sets filename; a selected folder item leaves it
				// unchanged.
				if (lstFiles.SelectedItems != null)
				{
					if (lstFiles.SelectedItems.Count == 1)
					{
						obj = lstFiles.SelectedItems[0].Tag;
						if (obj.GetType() == typeof(IAFile))
              			{
							localFile = ((IAFile)obj).path;
       	       				filename = localFile;
                		} 
					}
				}
			}
			else
			{
				// Save mode joins the selected tree folder with the typed name: "/Sales" and "Q1"
				// give "/Sales/Q1". At the root the null path concatenates as empty, giving "/Q1".
				TreeNode node;
				node = trvFolders.SelectedNode;
				if (node != null)
				{
					obj = node.Tag;
					if (obj.GetType() == typeof(IADirectory))
					{
						localFile = ((IADirectory)obj).path + "/" + edtName.Text;
       	   				filename = localFile;
					}
				}
			}

			Cursor = Cursors.Default;
			// Closes in every case, whether or not filename was set.
			this.Close();
		}
		//========================================================================
		private void tlbMain_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// Buttons are told apart by their Tag strings. With no selected node, neither Up nor
			// Refresh does anything.
			TreeNode node = trvFolders.SelectedNode;
			if (node == null)
			{
				return;
			}
			if (node.Tag != null)
			{
				IADirectory dir = (IADirectory)node.Tag;
			}
			
			string command = (string)e.Button.Tag;
			switch (command)
			{
				case "UP":
					if ((node != null) && (node.Parent != null))
						trvFolders.SelectedNode = node.Parent;
					break;
				case "REFRESH":
					// Uses the stored url, not the address box, so an edited but unsubmitted
					// address is ignored.
					this.showDirectories(url);
					break;
				default:
					break;
			}
		}
		//========================================================================
		private void frmDirectory_Closed(object sender, System.EventArgs e)
		{
			IAForms.IAForms iaFO = new IAForms.IAForms();
			// Pairs with loadFormSizeAndPos in Load so the next opening reuses this size and
			// position.
			iaFO.saveForm(this);
		}
		//========================================================================
		private void butGO_Click(object sender, System.EventArgs e)
		{
			// Lists whatever address is typed; a successful or failed listing both update url
			// first.
			this.showDirectories(this.edtURL.Text);
		}
		//========================================================================
		private void lstFiles_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			object obj;

			// Load mode enables OK only when exactly one item is selected and it is a file.
			if (forLoad)
			{
				if (lstFiles.SelectedItems != null)
				{
					if (lstFiles.SelectedItems.Count == 1)
					{
						obj = lstFiles.SelectedItems[0].Tag;
						if (obj.GetType() == typeof(IAFile))
							butOK.Enabled = true;
						else
							butOK.Enabled = false;
					}
					else
						butOK.Enabled = false;
				}
				else
					butOK.Enabled = false;
			}
			else
			{
				if (lstFiles.SelectedItems != null)
				{
					if (lstFiles.SelectedItems.Count == 1)
					{
						obj = lstFiles.SelectedItems[0].Tag;
						if (obj.GetType() == typeof(IAFile))
						{
							// In save mode, picking a file copies its name into the box, so saving
							// targets that existing name in the selected folder.
							edtName.Text = ((IAFile)obj).name;
						}
					}
				}
				edtName_TextChanged(null, null);
			}
		}
		//========================================================================
		private void edtName_TextChanged(object sender, System.EventArgs e)
		{
			// OK needs a non-empty name and a tree with at least a root, meaning a listing has
			// been attempted since the last clear.
			if (edtName.Text != "")
			{
				if (trvFolders.Nodes.Count > 0)
					butOK.Enabled = true;
				else
					butOK.Enabled = false;
			}
			else
				butOK.Enabled = false;
		}
		//========================================================================
	}
}
