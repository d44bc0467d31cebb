/*
 * A Windows Forms user control that lets a user lay out the dimension selections of an IACommand
 * across a row list, a column list and a checkable filter tree, with a detail panel that shows one
 * IADimensionTree for the dimension in focus. connect builds the lists, one hidden tree per row or
 * column selection, and filter nodes grouped by dimension and display folder; disconnect undoes
 * all of it. Drags and context-menu moves share the fields dragSource, dragTarget and dragItems:
 * items are collected first, then removed from their old place, then added at the new place, and
 * each add calls p_command.MoveDimSelection. The command's moved callback rebuilds both lists and
 * reapplies the included-dimension string. Changes reach the host through the
 * OnOrientationChanged, OnDimensionSelected and OnSelectionRulesChanged events.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using IAEngine;
using IADimensionTree;
using IAEngine.IAUserCommand;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserSession;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Collections;
using System.Linq;
using BravoRo;
using ValmeVex.Utility;

namespace IADimensionSelector
{
    public class IADimensionSelector : UserControl
    {
        /// <summary>
        /// Win32 window-style bits for the horizontal and vertical scroll bars.
        /// </summary>
        private const int WS_HSCROLL = 0x100000;
        private const int WS_VSCROLL = 0x200000;
        /// <summary>
        /// Index passed to GetWindowLong to read a window's style bits.
        /// </summary>
        private const int GWL_STYLE = (-16);

        [DllImport("user32", CharSet = CharSet.Auto)]
        private static extern int GetWindowLong(IntPtr hwnd, int nIndex);

        [DllImport("user32.dll")]
        public static extern bool LockWindowUpdate(IntPtr hWndLock);
        /// <summary>
        /// Infers whether a vertical scroll bar is shown by comparing the outer width with the
        /// client width. For example, Width 200, ClientSize.Width 179 and VerticalScrollBarWidth 17
        /// give a difference of 21, which is at least 17, so the result is true, while a border of
        /// 4 pixels alone gives false. Before the native window exists the sizes are not read and
        /// the result is false.
        /// </summary>
        internal static bool isVerticalScrollBarVisible(Control ctrl)
        {
            if (ctrl.IsHandleCreated == false) return false;
            // A shown scroll bar takes its width from the client area.
            return ctrl.Width - ctrl.ClientSize.Width >= SystemInformation.VerticalScrollBarWidth;
        }
        /// <summary>
        /// Same test as isVerticalScrollBarVisible, applied to height and the system horizontal
        /// scroll bar height.
        /// </summary>
        internal static bool isHorizontalScrollBarVisible(Control ctrl)
        {
            if (ctrl.IsHandleCreated == false) return false;
            return ctrl.Height - ctrl.ClientSize.Height >= SystemInformation.HorizontalScrollBarHeight;
        }

        #region delegates, properties, and variables

        /// <summary>
        /// Raised after a pivot, after a filter node's check changes, after a tree reports a
        /// selection change, and after drops when both the row and the column lists hold at least
        /// one item.
        /// </summary>
        public delegate void orientationChangedHandler();
        public event orientationChangedHandler OnOrientationChanged;

        /// <summary>
        /// Raised with the selection that showDimension has just displayed, whether it came from a
        /// list click, from a list gaining focus, or from a filter node click or check.
        /// </summary>
        public delegate void dimensionSelectedHandler(IADimSelection theSelectedDimension);
        public event dimensionSelectedHandler OnDimensionSelected;

        /// <summary>
        /// Relays OnSelectionRulesChanged from any of the IADimensionTree controls this selector
        /// creates.
        /// </summary>
        public delegate void selectionRulesChangedHandler(IADimSelection theSelectedDimension);
        public event selectionRulesChangedHandler OnSelectionRulesChanged;

        /// <summary>
        /// splitContainer1 splits left and right: pnlDims with the lists and filter tree on the
        /// left, pnlDim with the dimension trees on the right.
        /// </summary>
        private System.Windows.Forms.SplitContainer splitContainer1;
        /// <summary>
        /// splitContainer2 puts lstCols above splitContainer3, and splitContainer3 puts lstRows
        /// above the slice label and the filter tree.
        /// </summary>
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.SplitContainer splitContainer3;
        private System.Windows.Forms.Panel pnlDim;
        private System.Windows.Forms.Panel pnlDims;
        private System.Windows.Forms.Label lblSlice;
        /// <summary>
        /// Each item of lstCols and lstRows carries its IADimSelection in Tag, and the drop and
        /// pivot code relies on that Tag.
        /// </summary>
        private System.Windows.Forms.ListView lstCols;
        private System.Windows.Forms.ListView lstRows;
        /// <summary>
        /// colRows is the header of lstCols (caption "Column") and colCols is the header of lstRows
        /// (caption "Row").
        /// </summary>
        private System.Windows.Forms.ColumnHeader colRows;
        private System.Windows.Forms.ColumnHeader colCols;
        /// <summary>
        /// pumMainRow and pumMainCol belong to the two lists; pumSlice belongs to the filter tree
        /// and offers select all, select none, invert and move to row or column.
        /// </summary>
        private System.Windows.Forms.ContextMenu pumMainRow;
        private System.Windows.Forms.ContextMenu pumMainCol;
        private System.Windows.Forms.ContextMenu pumSlice;
        private System.Windows.Forms.MenuItem pumMainPivot1;
        private System.Windows.Forms.MenuItem pumMainPivot2;
        private System.Windows.Forms.MenuItem pumSliceAll;
        private System.Windows.Forms.MenuItem pumSliceNone;
        private System.Windows.Forms.MenuItem pumSliceInvert;
        private System.Windows.Forms.MenuItem pumDragRowToPage;
        private System.Windows.Forms.MenuItem pumDragColToPage;
        private System.Windows.Forms.MenuItem pumDragToRow;
        private System.Windows.Forms.MenuItem pumDragToCol;

        /// <summary>
        /// Name of the dimension last shown by showDimension; dimTreeFound matches trees against
        /// it, so it must be set before theDimTreeList.Find is called.
        /// </summary>
        public string currentDimension;

        private bool p_canDoOrientation = false;

        /// <summary>
        /// Dimension names, each followed by the character '\x0001'; the includedDimensions setter
        /// and aCommand_OnDimensionMoved store it, and connect reapplies it to the filter check
        /// boxes.
        /// </summary>
        private string p_includeDims = "";

        /// <summary>
        /// When false, no DoDragDrop is started from the lists or the filter tree, but the menu
        /// commands still move items directly.
        /// </summary>
        private bool p_canDragDrop = true;

        /// <summary>
        /// Set while the includedDimensions setter changes check states, so
        /// bravoRoFilter_AfterCheck does not show a dimension and raise OnOrientationChanged for
        /// every leaf.
        /// </summary>
        private bool stopCheckEvent = false;

        /// <summary>
        /// Counts the trees that connect creates for the row and column axes; connect resets it to
        /// 0.
        /// </summary>
        private int current = 0;
        /// <summary>
        /// dragSource is the list the items are leaving (null after any removal), dragTarget is the
        /// list receiving a drop, and dragItems holds the IADimSelection objects being moved; an
        /// entry is null when it came from a node without a Tag.
        /// </summary>
        private ListView dragSource = null;
        private ListView dragTarget = null;
        private ArrayList dragItems = null;
        private BravoRo.BravoRo bravoRoFilter;
        /// <summary>
        /// One IADimensionTree per dimension name, all docked in pnlDim, with only the current one
        /// visible; it is null before connect and after disconnect.
        /// </summary>
        private List<IADimensionTree.IADimensionTree> theDimTreeList = null;
        /// <summary>
        /// The command whose axes this control edits; it is set by connect and cleared by
        /// disconnect.
        /// </summary>
        private IACommand p_command = null;
        private System.Windows.Forms.ImageList ImgListIcons;
        private System.ComponentModel.IContainer components;

        #endregion

        #region construction and destruction        

        ///<summary>
        /// constructor
        ///</summary>
        public IADimensionSelector()
        {
            // TranslateTexts reads the captions of controls created here, so the two calls must
            // stay in this order.
            InitializeComponent();
            TranslateTexts();

            // Reads the Menus value of a per-user registry key, defaulting to true when the value
            // is absent; when the key itself is missing, nothing is read.
            RegistryKey regApp = Registry.CurrentUser.OpenSubKey(@"Software\BridaTix\Excel Edition\4.0");
            if (regApp != null)
            {
                bool enableRptWizard = Convert.ToBoolean(regApp.GetValue("Menus", true));
            }
        }

        /// <summary>
        /// Disposes the designer container, which owns the image list, before the base control
        /// disposes its child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Builds the layout and wires every event handler. Layout is suspended on each container
        /// while children are added and resumed at the end, so the nested split containers are
        /// sized only once.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(IADimensionSelector));
            this.pumMainCol = new System.Windows.Forms.ContextMenu();
            this.pumDragColToPage = new System.Windows.Forms.MenuItem();
            this.pumMainPivot1 = new System.Windows.Forms.MenuItem();
            this.pumMainRow = new System.Windows.Forms.ContextMenu();
            this.pumDragRowToPage = new System.Windows.Forms.MenuItem();
            this.pumMainPivot2 = new System.Windows.Forms.MenuItem();
            this.pumSlice = new System.Windows.Forms.ContextMenu();
            this.pumSliceAll = new System.Windows.Forms.MenuItem();
            this.pumSliceNone = new System.Windows.Forms.MenuItem();
            this.pumSliceInvert = new System.Windows.Forms.MenuItem();
            this.pumDragToRow = new System.Windows.Forms.MenuItem();
            this.pumDragToCol = new System.Windows.Forms.MenuItem();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.pnlDims = new System.Windows.Forms.Panel();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.lstCols = new System.Windows.Forms.ListView();
            this.colRows = new System.Windows.Forms.ColumnHeader();
            this.splitContainer3 = new System.Windows.Forms.SplitContainer();
            this.lstRows = new System.Windows.Forms.ListView();
            this.colCols = new System.Windows.Forms.ColumnHeader();
            this.bravoRoFilter = new BravoRo.BravoRo();
            this.ImgListIcons = new System.Windows.Forms.ImageList(this.components);
            this.lblSlice = new System.Windows.Forms.Label();
            this.pnlDim = new System.Windows.Forms.Panel();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.pnlDims.SuspendLayout();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.splitContainer3.Panel1.SuspendLayout();
            this.splitContainer3.Panel2.SuspendLayout();
            this.splitContainer3.SuspendLayout();
            this.SuspendLayout();
            // 
            // pumMainCol
            // 
            this.pumMainCol.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.pumDragColToPage,
            this.pumMainPivot1});
            this.pumMainCol.Popup += new System.EventHandler(this.pumMain_Popup);
            // 
            // pumDragColToPage
            // 
            this.pumDragColToPage.Index = 0;
            this.pumDragColToPage.Text = "Drag To Page";
            this.pumDragColToPage.Click += new System.EventHandler(this.pumDragColToPage_Click);
            // 
            // pumMainPivot1
            // 
            this.pumMainPivot1.Index = 1;
            this.pumMainPivot1.Text = "&Pivot";
            this.pumMainPivot1.Click += new System.EventHandler(this.pumMainPivot_Click);
            // 
            // pumMainRow
            // 
            this.pumMainRow.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.pumDragRowToPage,
            this.pumMainPivot2});
            this.pumMainRow.Popup += new System.EventHandler(this.pumMain_Popup);
            // 
            // pumDragRowToPage
            // 
            this.pumDragRowToPage.Index = 0;
            this.pumDragRowToPage.Text = "Drag To Page";
            this.pumDragRowToPage.Click += new System.EventHandler(this.pumDragRowToPage_Click);
            // 
            // pumMainPivot2
            // 
            this.pumMainPivot2.Index = 1;
            this.pumMainPivot2.Text = "&Pivot";
            this.pumMainPivot2.Click += new System.EventHandler(this.pumMainPivot_Click);
            // 
            // pumSlice
            // 
            this.pumSlice.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.pumSliceAll,
            this.pumSliceNone,
            this.pumSliceInvert,
            this.pumDragToRow,
            this.pumDragToCol});
            this.pumSlice.Popup += new System.EventHandler(this.pumSlice_Popup);
            // 
            // pumSliceAll
            // 
            this.pumSliceAll.Index = 0;
            this.pumSliceAll.Text = "Select &All";
            this.pumSliceAll.Click += new System.EventHandler(this.pumSliceAll_Click);
            // 
            // pumSliceNone
            // 
            this.pumSliceNone.Index = 1;
            this.pumSliceNone.Text = "Select &None";
            this.pumSliceNone.Click += new System.EventHandler(this.pumSliceNone_Click);
            // 
            // pumSliceInvert
            // 
            this.pumSliceInvert.Index = 2;
            this.pumSliceInvert.Text = "&Invert Selection";
            this.pumSliceInvert.Click += new System.EventHandler(this.pumSliceInvert_Click);
            // 
            // pumDragToRow
            // 
            this.pumDragToRow.Index = 3;
            this.pumDragToRow.Text = "Drag To &Row";
            this.pumDragToRow.Click += new System.EventHandler(this.pumDragToRow_Click);
            // 
            // pumDragToCol
            // 
            this.pumDragToCol.Index = 4;
            this.pumDragToCol.Text = "Drag To &Column";
            this.pumDragToCol.Click += new System.EventHandler(this.pumDragToCol_Click);
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.pnlDims);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.pnlDim);
            this.splitContainer1.Size = new System.Drawing.Size(632, 488);
            this.splitContainer1.SplitterDistance = 272;
            this.splitContainer1.TabIndex = 3;
            // 
            // pnlDims
            // 
            this.pnlDims.Controls.Add(this.splitContainer2);
            this.pnlDims.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDims.Location = new System.Drawing.Point(0, 0);
            this.pnlDims.Name = "pnlDims";
            this.pnlDims.Size = new System.Drawing.Size(272, 488);
            this.pnlDims.TabIndex = 1;
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.lstCols);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.splitContainer3);
            this.splitContainer2.Size = new System.Drawing.Size(272, 488);
            this.splitContainer2.SplitterDistance = 107;
            this.splitContainer2.TabIndex = 0;
            // 
            // lstCols
            // 
            this.lstCols.AllowDrop = true;
            this.lstCols.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colRows});
            this.lstCols.ContextMenu = this.pumMainCol;
            this.lstCols.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstCols.ForeColor = System.Drawing.Color.Maroon;
            this.lstCols.FullRowSelect = true;
            this.lstCols.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstCols.HideSelection = false;
            this.lstCols.Location = new System.Drawing.Point(0, 0);
            this.lstCols.Name = "lstCols";
            this.lstCols.Size = new System.Drawing.Size(272, 107);
            this.lstCols.TabIndex = 17;
            this.lstCols.UseCompatibleStateImageBehavior = false;
            this.lstCols.View = System.Windows.Forms.View.Details;
            this.lstCols.Enter += new System.EventHandler(this.lstCols_Enter);
            this.lstCols.DragDrop += new System.Windows.Forms.DragEventHandler(this.lstCols_DragDrop);
            this.lstCols.DragEnter += new System.Windows.Forms.DragEventHandler(this.lstCols_DragEnter);
            this.lstCols.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lstCols_ItemDrag);
            this.lstCols.DragOver += new System.Windows.Forms.DragEventHandler(this.lstCols_DragOver);
            this.lstCols.Click += new System.EventHandler(this.lstCols_Click);
            // 
            // colRows
            // 
            this.colRows.Text = "Column";
            // 
            // splitContainer3
            // 
            this.splitContainer3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer3.Location = new System.Drawing.Point(0, 0);
            this.splitContainer3.Name = "splitContainer3";
            this.splitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer3.Panel1
            // 
            this.splitContainer3.Panel1.Controls.Add(this.lstRows);
            // 
            // splitContainer3.Panel2
            // 
            this.splitContainer3.Panel2.Controls.Add(this.bravoRoFilter);
            this.splitContainer3.Panel2.Controls.Add(this.lblSlice);
            this.splitContainer3.Size = new System.Drawing.Size(272, 377);
            this.splitContainer3.SplitterDistance = 134;
            this.splitContainer3.TabIndex = 0;
            // 
            // lstRows
            // 
            this.lstRows.AllowDrop = true;
            this.lstRows.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colCols});
            this.lstRows.ContextMenu = this.pumMainRow;
            this.lstRows.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstRows.ForeColor = System.Drawing.Color.Navy;
            this.lstRows.FullRowSelect = true;
            this.lstRows.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstRows.HideSelection = false;
            this.lstRows.Location = new System.Drawing.Point(0, 0);
            this.lstRows.Name = "lstRows";
            this.lstRows.Size = new System.Drawing.Size(272, 134);
            this.lstRows.TabIndex = 19;
            this.lstRows.UseCompatibleStateImageBehavior = false;
            this.lstRows.View = System.Windows.Forms.View.Details;
            this.lstRows.Enter += new System.EventHandler(this.lstRows_Enter);
            this.lstRows.DragDrop += new System.Windows.Forms.DragEventHandler(this.lstRows_DragDrop);
            this.lstRows.DragEnter += new System.Windows.Forms.DragEventHandler(this.lstRows_DragEnter);
            this.lstRows.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lstRows_ItemDrag);
            this.lstRows.DragOver += new System.Windows.Forms.DragEventHandler(this.lstRows_DragOver);
            this.lstRows.Click += new System.EventHandler(this.lstRows_Click);
            // 
            // colCols
            // 
            this.colCols.Text = "Row";
            // 
            // bravoRoFilter
            // 
            this.bravoRoFilter.AllowDrop = true;
            this.bravoRoFilter.ContextMenu = this.pumSlice;
            this.bravoRoFilter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.bravoRoFilter.ForeColor = System.Drawing.Color.IndianRed;
            this.bravoRoFilter.ImageIndex = 0;
            this.bravoRoFilter.ImageList = this.ImgListIcons;
            this.bravoRoFilter.Location = new System.Drawing.Point(0, 13);
            this.bravoRoFilter.multiSelect = true;
            this.bravoRoFilter.Name = "bravoRoFilter";
            this.bravoRoFilter.SelectedImageIndex = 0;
            this.bravoRoFilter.SelectedNodes = ((System.Collections.ArrayList)(resources.GetObject("bravoRoFilter.SelectedNodes")));
            this.bravoRoFilter.Size = new System.Drawing.Size(272, 226);
            this.bravoRoFilter.TabIndex = 25;
            this.bravoRoFilter.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.bravoRoFilter_AfterCheck);
            this.bravoRoFilter.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.bravoRoFilter_AfterCollapse);
            this.bravoRoFilter.DragDrop += new System.Windows.Forms.DragEventHandler(this.bravoRoFilter_DragDrop);
            this.bravoRoFilter.DragEnter += new System.Windows.Forms.DragEventHandler(this.bravoRoFilter_DragEnter);
            this.bravoRoFilter.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.bravoRoFilter_NodeMouseClick);
            this.bravoRoFilter.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.bravoRoFilter_AfterExpand);
            this.bravoRoFilter.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.bravoRoFilter_ItemDrag);
            this.bravoRoFilter.DragOver += new System.Windows.Forms.DragEventHandler(this.bravoRoFilter_DragOver);
            // 
            // ImgListIcons
            // 
            this.ImgListIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImgListIcons.ImageStream")));
            this.ImgListIcons.TransparentColor = System.Drawing.Color.Transparent;
            this.ImgListIcons.Images.SetKeyName(0, "Dot.ico");
            this.ImgListIcons.Images.SetKeyName(1, "CLSDFOLD.ICO");
            this.ImgListIcons.Images.SetKeyName(2, "OPENFOLD.ICO");
            // 
            // lblSlice
            // 
            this.lblSlice.AutoSize = true;
            this.lblSlice.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblSlice.Location = new System.Drawing.Point(0, 0);
            this.lblSlice.Name = "lblSlice";
            this.lblSlice.Size = new System.Drawing.Size(60, 13);
            this.lblSlice.TabIndex = 24;
            this.lblSlice.Text = " Slice/Filter";
            // 
            // pnlDim
            // 
            this.pnlDim.BackColor = System.Drawing.SystemColors.Control;
            this.pnlDim.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDim.Location = new System.Drawing.Point(0, 0);
            this.pnlDim.Name = "pnlDim";
            this.pnlDim.Size = new System.Drawing.Size(356, 488);
            this.pnlDim.TabIndex = 3;
            // 
            // IADimensionSelector
            // 
            this.Controls.Add(this.splitContainer1);
            this.Name = "IADimensionSelector";
            this.Size = new System.Drawing.Size(632, 488);
            this.Resize += new System.EventHandler(this.IADimensionSelector_Resize);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.pnlDims.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.ResumeLayout(false);
            this.splitContainer3.Panel1.ResumeLayout(false);
            this.splitContainer3.Panel2.ResumeLayout(false);
            this.splitContainer3.Panel2.PerformLayout();
            this.splitContainer3.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Folder nodes, meaning nodes with a parent and with children, get image 1 when collapsed.
        /// Root dimension nodes are excluded by the parent test, and leaves by the child count.
        /// </summary>
        private void bravoRoFilter_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            TreeNode node = e.Node;
            if (node.Parent != null && node.Nodes.Count > 0)
                node.ImageIndex = 1;
        }

        /// <summary>
        /// The counterpart of the collapse handler: an expanded folder node gets image 2.
        /// </summary>
        private void bravoRoFilter_AfterExpand(object sender, TreeViewEventArgs e)
        {
            TreeNode node = e.Node;
            if (node.Parent != null && node.Nodes.Count > 0)
                node.ImageIndex = 2;
        }

        /// <summary>
        /// The move-to-row and move-to-column items appear only while at least one filter node is
        /// selected, because their handlers collect from SelectedNodes.
        /// </summary>
        private void pumSlice_Popup(object sender, EventArgs e)
        {
            if (bravoRoFilter.SelectedNodes.Count > 0)
            {

                this.pumDragToCol.Visible = true;
                this.pumDragToRow.Visible = true;
            }
            else
            {
                this.pumDragToCol.Visible = false;
                this.pumDragToRow.Visible = false;
            }

        }


        /// <summary>
        /// Menu version of dragging filter nodes onto the column list. It collects the Tags of the
        /// selected nodes, starts a real drag if dragging is enabled, then always drops onto
        /// lstCols through doDropAction with synthetic event arguments.
        /// </summary>
        private void pumDragToCol_Click(object sender, EventArgs e)
        {
            if (bravoRoFilter.SelectedNodes.Count == 0) return;

            dragItems = new ArrayList();
            for (int i = 0; i < bravoRoFilter.SelectedNodes.Count; i++)
            {
                dragItems.Add(((TreeNode)bravoRoFilter.SelectedNodes[i]).Tag);
            }
            if (p_canDragDrop)
            {
                bravoRoFilter.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
            dragTarget = lstCols;
            // The synthetic screen point (0,0) is mapped through PointToClient in
            // ValidateListViewDragDrop; when no item lies there, the selections are appended after
            // the last column item.
            DragEventArgs dde = new DragEventArgs(null, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
            doDropAction(dde);
        }

        /// <summary>
        /// Same sequence as pumDragToCol_Click, but the drop target is lstRows.
        /// </summary>
        private void pumDragToRow_Click(object sender, EventArgs e)
        {
            if (bravoRoFilter.SelectedNodes.Count == 0) return;
            dragItems = new ArrayList();
            for (int i = 0; i < bravoRoFilter.SelectedNodes.Count; i++)
            {
                dragItems.Add(((TreeNode)bravoRoFilter.SelectedNodes[i]).Tag);
            }
            if (p_canDragDrop)
            {
                bravoRoFilter.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
            dragTarget = lstRows;
            DragEventArgs dde = new DragEventArgs(null, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
            doDropAction(dde);
        }


        /// <summary>
        /// pumDragRowToPage_Click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void pumDragRowToPage_Click(object sender, EventArgs e)
        {
            // Moves the selected row items into the filter tree without a drop: it collects them,
            // optionally starts a drag, removes them from lstRows and from any matching filter
            // nodes, then addDragItems re-adds them under their dimension node and moves them to
            // the filter axis.
            dragSource = lstRows;
            getDragItems(lstRows);
            if (p_canDragDrop)
            {
                lstRows.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
            // Removal must come first, because removeDragItems also deletes filter nodes whose
            // name matches the selection, which would otherwise delete the nodes just added.
            removeDragItems();
            DragEventArgs dde = new DragEventArgs(null, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
            addDragItems(bravoRoFilter, dde);
        }

        /// <summary>
        /// pumDragColToPage_Click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void pumDragColToPage_Click(object sender, EventArgs e)
        {
            // Same sequence as pumDragRowToPage_Click, with lstCols as the source.
            dragSource = lstCols;
            getDragItems(lstCols);
            if (p_canDragDrop)
            {
                lstCols.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
            removeDragItems();
            DragEventArgs dde = new DragEventArgs(null, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
            addDragItems(bravoRoFilter, dde);
        }

        /// <summary>
        /// Passes each control's default caption through TerminologyManager._MSG_ with a table,
        /// menu or other text type and stores the returned string back on the control.
        /// </summary>
        private void TranslateTexts()
        {
            lblSlice.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Table, lblSlice.Text);
            colCols.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Table, colCols.Text);
            colRows.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Table, colRows.Text);
            pumSliceInvert.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumSliceInvert.Text);
            pumSliceNone.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumSliceNone.Text);
            pumSliceAll.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumSliceAll.Text);
            pumMainPivot1.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumMainPivot1.Text);
            pumMainPivot2.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumMainPivot2.Text);
            pumDragRowToPage.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumDragRowToPage.Text);
            pumDragColToPage.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumDragColToPage.Text);
            pumDragToRow.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumDragToRow.Text);
            pumDragToCol.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Menu, pumDragToCol.Text);
         }

        #region public procedures

        /// <summary>
        /// Binds the control to a command and rebuilds everything from its axes. Any earlier
        /// command is disconnected first, so the old trees and the moved callback are released
        /// before new ones are made. Returns true.
        /// </summary>
        public bool connect(IACommand aCommand)
        {
            this.SuspendLayout();
            if (p_command != null)
            {
                disconnect();
            }
            p_command = aCommand;
            // Registers the handler that rebuilds the lists whenever the command moves a
            // dimension, including moves this control makes itself.
            p_command.RegisterOnMoved(new IAEngine.IAUserCommand.IACommand.DimensionMovedAxis(aCommand_OnDimensionMoved));

            IADimensionTree.IADimensionTree aDimTree;
            IADimSelection aDimSel;
            IAAxis anAxis;
            ListViewItem listViewItem;

            int numbDims = p_command.Axes[IAAxisConstants.AXIS_ROWS].DimSelections.Count;
            numbDims += p_command.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections.Count;
            numbDims += p_command.Axes[IAAxisConstants.AXIS_FILTER].DimSelections.Count;
            // Creates a fresh tree list; disconnect leaves it null, and showDimension and the
            // lookups need a list.
            theDimTreeList = new List<IADimensionTree.IADimensionTree>();
            current = 0;

            lstRows.Items.Clear();
            anAxis = aCommand.Axes[IAAxisConstants.AXIS_ROWS];
            // Every row selection gets a list item showing its display name, plus a hidden tree
            // docked in pnlDim whose events are forwarded to this control's events.
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                aDimSel = anAxis.DimSelections[i];
                listViewItem = lstRows.Items.Add(DimSelectionDisplayName(aDimSel));
                listViewItem.Tag = aDimSel;
                aDimTree = new IADimensionTree.IADimensionTree();
                aDimTree.OnSelectionChanged += new IADimensionTree.IADimensionTree.selectionChangedHandler(aDimTree_OnSelectionChanged);
                aDimTree.OnSelectionRulesChanged += new IADimensionTree.IADimensionTree.selectionRulesChangedHandler(aDimTree_OnSelectionRulesChanged);
                pnlDim.Controls.Add(aDimTree);
                aDimTree.Dock = DockStyle.Fill;
                aDimTree.Visible = false;
                aDimTree.theDimensionName = aDimSel.Name;
                theDimTreeList.Add(aDimTree);
                current++;
            }
            // Selecting the first item ensures a later dimensionClick on this list has an item to
            // show.
            if (lstRows.Items.Count > 0) lstRows.Items[0].Selected = true;
            
            lstCols.Items.Clear();
            anAxis = aCommand.Axes[IAAxisConstants.AXIS_COLUMNS];
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                aDimSel = anAxis.DimSelections[i];
                listViewItem = lstCols.Items.Add(DimSelectionDisplayName(aDimSel));
                listViewItem.Tag = aDimSel;
                aDimTree = new IADimensionTree.IADimensionTree();
                aDimTree.OnSelectionChanged += new IADimensionTree.IADimensionTree.selectionChangedHandler(aDimTree_OnSelectionChanged);
                aDimTree.OnSelectionRulesChanged += new IADimensionTree.IADimensionTree.selectionRulesChangedHandler(aDimTree_OnSelectionRulesChanged);
                pnlDim.Controls.Add(aDimTree);
                aDimTree.Dock = DockStyle.Fill;
                aDimTree.Visible = false;
                aDimTree.theDimensionName = aDimSel.Name;
                theDimTreeList.Add(aDimTree);
                current++;
            }
            if (lstCols.Items.Count > 0) lstCols.Items[0].Selected = true;

            // The filter tree gets one root node per session dimension, but leaf nodes only for
            // hierarchies that already have a selection on the filter axis.
            anAxis = aCommand.Axes[IAAxisConstants.AXIS_FILTER];
            foreach (IADimension h in p_command.Session.Dimensions)
            {
                addDiemnsionToTree(h, anAxis);
            }
            // Shows the first column dimension if there is one, otherwise the first row dimension,
            // so the detail panel is not left empty.
            if (lstCols.Items.Count > 0)
            {
                lstCols_Click(null, null);
            }
            else if (lstRows.Items.Count > 0)
            {
                lstRows_Click(null, null);
            }
            // Reapplies the stored names to the filter check boxes. p_includeDims starts as "", so
            // on a first connect every filter leaf ends up unchecked.
            if (p_includeDims != null)
            {
                this.includedDimensions = p_includeDims;
            }
            this.ResumeLayout();
            return true;

        }

        /// <summary>
        /// Releases everything connect built, and does nothing when theDimTreeList is already null.
        /// Each tree is unsubscribed, disconnected from its axis, removed from pnlDim and disposed
        /// before the lists and the filter tree are cleared.
        /// </summary>
        public void disconnect()
        {
            if (theDimTreeList != null)
            {
                for (int t = 0; t < theDimTreeList.Count; t++)
                {
                    IADimensionTree.IADimensionTree aDimTree = theDimTreeList[t];
                    // Removing a newly created delegate works because delegates compare equal when
                    // their target and method match.
                    aDimTree.OnSelectionChanged -= new IADimensionTree.IADimensionTree.selectionChangedHandler(aDimTree_OnSelectionChanged);
                    aDimTree.OnSelectionRulesChanged -= new IADimensionTree.IADimensionTree.selectionRulesChangedHandler(aDimTree_OnSelectionRulesChanged);
                    aDimTree.disconnect();
                    pnlDim.Controls.Remove(aDimTree);
                    aDimTree.myDispose();
                    aDimTree.Parent = null;
                }
                theDimTreeList = null;
                lstRows.Items.Clear();
                lstCols.Items.Clear();
                bravoRoFilter.Nodes.Clear();
                if (p_command != null)
                {
                    p_command.UnRegisterOnMoved();
                    p_command = null;
                }
                // Clears the host's subscriptions to OnDimensionSelected and
                // OnSelectionRulesChanged; subscriptions to OnOrientationChanged are kept.
                OnDimensionSelected = null;
                OnSelectionRulesChanged = null;
                System.GC.Collect();
            }
        }

        /// <summary>
        /// Sizes each header to fill its list, subtracting 4 pixels and, when the list shows one,
        /// the scroll bar width. For example, a list 272 wide with a 17-pixel bar gives 272 − 17 −
        /// 4 = 251.
        /// </summary>
        public void resizeColumns()
        {
            if (isVerticalScrollBarVisible(lstRows))
                colRows.Width = lstRows.Width - SystemInformation.VerticalScrollBarWidth - 4;
            else
                colRows.Width = lstRows.Width - 4;
            if (isVerticalScrollBarVisible(lstCols))
                colCols.Width = lstCols.Width - SystemInformation.VerticalScrollBarWidth - 4;
            else
                colCols.Width = lstCols.Width - 4;
        }

        #endregion

        #region private procedures

        /// <summary>
        /// Shows the dimension of the first selected item. If nothing is selected, it selects and
        /// shows the first item. An empty list does nothing and raises no event.
        /// </summary>
        private void dimensionClick(ListView lv)
        {
            IADimSelection aDimSel;
            object obj;
            ListViewItem selectedItem = null;
            if (lv.SelectedItems.Count == 0)
            {
                if (lv.Items.Count > 0)
                {
                    selectedItem = lv.Items[0];
                    selectedItem.Selected = true;
                }
            }
            else
            {
                selectedItem = lv.SelectedItems[0];
            }
            if (selectedItem != null)
            {
                obj = selectedItem.Tag;
                aDimSel = (IADimSelection)obj;
                showDimension(aDimSel, false, true);
                if (OnDimensionSelected != null)
                {
                    OnDimensionSelected(aDimSel);
                }
            }
        }

        /// <summary>
        /// Makes the tree for aDimSel the only visible one in pnlDim. It creates the tree if it is
        /// missing, colours it with the fore colour of the matching list or filter tree, and
        /// connects it to the selection's axis.
        /// </summary>
        private void showDimension(IADimSelection aDimSel, bool disconnectFirst, bool highlightMembers)
        {
            // This must be set before Find, because dimTreeFound compares against
            // currentDimension.
            currentDimension = aDimSel.Name;
            this.Cursor = Cursors.WaitCursor;
            if (theDimTreeList != null)
            {
                IADimensionTree.IADimensionTree aDimTree = theDimTreeList.Find(dimTreeFound);
                if (aDimTree == null)
                {
                    aDimTree = new IADimensionTree.IADimensionTree();
                    aDimTree.OnSelectionChanged += new IADimensionTree.IADimensionTree.selectionChangedHandler(aDimTree_OnSelectionChanged);
                    aDimTree.OnSelectionRulesChanged += new IADimensionTree.IADimensionTree.selectionRulesChangedHandler(aDimTree_OnSelectionRulesChanged);
                    pnlDim.Controls.Add(aDimTree);
                    aDimTree.Dock = DockStyle.Fill;
                    aDimTree.Visible = false;
                    aDimTree.theDimensionName = aDimSel.Name;
                    theDimTreeList.Add(aDimTree);
                }
                aDimTree.allowMultiSelect = true;
                aDimTree.Visible = true;

                if (aDimSel.OnAxis == IAAxisConstants.AXIS_ROWS)
                {
                    aDimTree.dimensionColour = lstRows.ForeColor;
                    // disconnectFirst is true only from reDrawCurrentDimension, which forces the
                    // tree to reconnect and reload from the axis.
                    if (disconnectFirst) aDimTree.disconnect();
                    aDimTree.connect(p_command.Axes[IAAxisConstants.AXIS_ROWS], aDimSel.Name);
                }
                if (aDimSel.OnAxis == IAAxisConstants.AXIS_COLUMNS)
                {
                    aDimTree.dimensionColour = lstCols.ForeColor;
                    if (disconnectFirst) aDimTree.disconnect();
                    aDimTree.connect(p_command.Axes[IAAxisConstants.AXIS_COLUMNS], aDimSel.Name);
                }
                if (aDimSel.OnAxis == IAAxisConstants.AXIS_FILTER)
                {
                    aDimTree.dimensionColour = bravoRoFilter.ForeColor;
                    if (disconnectFirst) aDimTree.disconnect();
                    aDimTree.connect(p_command.Axes[IAAxisConstants.AXIS_FILTER], aDimSel.Name);
                }

                aDimTree.showAsymetricStatus();
                // When the axis reports that asymmetric MDX is in use, the tree is disabled and
                // neither highlighting step runs; the status and selections are still shown.
                if (aDimSel.Axis.isAsymetricMDXinUse())
                {
                    aDimTree.TreeEnabled = false;
                }
                else
                {
                    aDimTree.TreeEnabled = true;
                    // highlightMembers true shows the current selections; false, as used by
                    // selectDimension, highlights only the first member.
                    if (highlightMembers == true)
                    {
                        aDimTree.showCurrentSelections();
                    }
                    else
                    {
                        aDimTree.highlightFirstMember();
                    }
                }
                aDimTree.showDimensionSelections();
                aDimTree.Refresh();
            }
            // Hides every other tree, so only the tree named by currentDimension stays visible.
            foreach (IADimensionTree.IADimensionTree aDimTree in theDimTreeList)
            {
                if (aDimTree.theDimensionName != currentDimension) aDimTree.Visible = false;
            }
            this.Cursor = Cursors.Default;
        }

        public IACommand Command
        {
            get { return p_command; }
        }

        /// <summary>
        /// Shows a dimension by name with first-member highlighting, using the axis the tree is
        /// currently bound to, and hides the other trees. A name with no tree only hides all trees.
        /// </summary>
        public void selectDimension(string dimensionName)
        {
            foreach (IADimensionTree.IADimensionTree aDimTree in theDimTreeList)
            {
                if (aDimTree.theDimensionName == dimensionName)
                {
                    showDimension(aDimTree.theAxis.DimSelections[dimensionName], false, false);
                }
                else
                {
                    aDimTree.Visible = false;
                }
            }
        }

        /// <summary>
        /// Rebinds the first tree with this name to the given axis, so that the tree's later
        /// connect and selectDimension use the axis the dimension now lives on.
        /// </summary>
        private void changeAxisForDimension(string aDimName, IAAxis anAxis)
        {
            foreach (IADimensionTree.IADimensionTree aDimTree in theDimTreeList)
            {
                if (aDimTree.theDimensionName == aDimName)
                {
                    aDimTree.theAxis = anAxis;
                    break;  // found it - stop looking
                }
            }
        }

        /// <summary>
        /// Any member selection change inside a tree is reported to the host as an orientation
        /// change.
        /// </summary>
        private void aDimTree_OnSelectionChanged()
        {
            if (OnOrientationChanged != null)
            {
                OnOrientationChanged();
            }
        }

        private void lstRows_Click(object sender, EventArgs e)
        {
            dimensionClick(lstRows);
        }
        private void lstCols_Click(object sender, EventArgs e)
        {
            dimensionClick(lstCols);
        }

        /// <summary>
        /// Records the source and snapshots the selected Tags before DoDragDrop, which does not
        /// return until the drop ends; the drop handlers read these fields instead of the drag
        /// data.
        /// </summary>
        private void lstRows_ItemDrag(object sender, ItemDragEventArgs e)
        {
            if (p_canDragDrop)
            {
                dragSource = lstRows;
                getDragItems(lstRows);
                lstRows.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
        }

        private void lstCols_ItemDrag(object sender, ItemDragEventArgs e)
        {
            if (p_canDragDrop)
            {
                dragSource = lstCols;
                getDragItems(lstCols);
                lstCols.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
        }

        /// <summary>
        /// Every drag is accepted as a copy regardless of its data, because the drop works from
        /// dragItems.
        /// </summary>
        private void lstRows_DragEnter(object sender, DragEventArgs e)
        {
            e.Effect = DragDropEffects.Copy;
        }

        private void lstCols_DragEnter(object sender, DragEventArgs e)
        {
            e.Effect = DragDropEffects.Copy;
        }

        private void lstRows_DragDrop(object sender, DragEventArgs e)
        {
            // dragTarget must be set before doDropAction, since the validation reads it.
            dragTarget = lstRows;
            doDropAction(e);
        }

        private void lstCols_DragDrop(object sender, DragEventArgs e)
        {
            dragTarget = lstCols;
            doDropAction(e);
        }

        /// <summary>
        /// Decides whether a drop is allowed and where the items go. A drop onto the source list is
        /// refused when that list has one item or none. Otherwise the position is the index of the
        /// item under the cursor, or the end of the list.
        /// </summary>
        private bool ValidateListViewDragDrop(DragEventArgs e, out int iDropPosition)
        {
            bool fValidDrop = true;
            iDropPosition = -1;
            int x, y;

            bool sameListView = (dragSource == dragTarget);

            //don't allow drop on self if only one item exists (no-op)
            if ((dragSource == dragTarget) && (dragTarget.Items.Count <= 1))
                return false;

            // e.X and e.Y are screen coordinates and must be mapped to the list's client area
            // before hit testing.
            Point mousePosition = dragTarget.PointToClient(new Point(e.X, e.Y));
            x = mousePosition.X;
            y = dragTarget.PointToClient(new Point(e.X, e.Y)).Y;

            if (dragTarget.GetItemAt(x, y) != null)
                iDropPosition = dragTarget.GetItemAt(x, y).Index;

            //bottom area without items -> insert at end
            if ((sameListView) && (-1 == iDropPosition))
            {
                Rectangle rectExtent = dragTarget.GetItemRect(dragTarget.Items.Count - 1);
                if (rectExtent.Bottom > y)
                    return false;
            }

            if (-1 == iDropPosition)    //insert at end
                iDropPosition = dragTarget.Items.Count;
            return fValidDrop;
        }

        ///<summary>
        /// handle a drag drop action
        ///</summary>
        private void doDropAction(DragEventArgs e)
        {
            int iDropPosition = 0;
            if (!ValidateListViewDragDrop(e, out iDropPosition))
            {
                // Clearing dragSource on a refused drop keeps a later menu move from removing
                // items from the list that was dragged last.
                dragSource = null;
                return;
            }
            try
            {
                addDragItemsListView(dragTarget, iDropPosition, e);
                if (dragSource != dragTarget)
                {
                    removeDragItems();
                    dragSource = null;
                }
            }
            catch (Exception)
            {
                // do nothing
            }
        }

        /// <summary>
        /// Replaces dragItems with the Tags of the selected items of lv, in SelectedItems order; an
        /// empty selection gives an empty list.
        /// </summary>
        private void getDragItems(ListView lv)
        {
            dragItems = new ArrayList();
            for (int i = 0; i < lv.SelectedItems.Count; i++)
            {
                dragItems.Add(lv.SelectedItems[i].Tag);
            }
        }

        /// <summary>
        /// Removes each non-null dragged selection from its old places. That is the first list item
        /// in dragSource whose Tag equals it, and every filter node with a Tag whose name equals
        /// the selection name. A folder node left empty is removed too, but a root dimension node
        /// is kept.
        /// </summary>
        private void removeDragItems()
        {
            for (int i = 0; i < dragItems.Count; i++)
            {
                if (dragItems[i] == null) continue;
                if (dragSource != null)
                {
                    for (int k = 0; k < dragSource.Items.Count; k++)
                    {
                        if (dragSource.Items[k].Tag.Equals(dragItems[i]))
                        {
                            dragSource.Items[k].Remove();
                            break;
                        }
                    }
                }
                // The search includes all descendants, because leaves may sit inside
                // display-folder nodes.
                TreeNode[] tn = bravoRoFilter.Nodes.Find(((IADimSelection)dragItems[i]).Name, true);
                if (tn.Length != 0)
                {
                    for (int a = 0; a < tn.Length; a++)
                    {
                        if (tn[a].Tag != null)
                        {
                            TreeNode parent = tn[a].Parent;
                            tn[a].Remove();
                            if (parent != null && parent.Nodes.Count == 0 && parent.Parent != null)
                            {
                                parent.Remove();
                            }
                        }
                    }
                }
            }
            // Clears the filter tree's multi-selection so removed nodes are not referenced, and
            // resets dragSource for the next operation.
            bravoRoFilter.SelectedNodes.Clear();
            dragSource = null;
        }

        /// <summary>
        /// Inserts the dragged selections into a list and moves them to that list's axis in the
        /// command. The axis is chosen by the control's Name, so renaming lstRows or lstCols makes
        /// this throw.
        /// </summary>
        private void addDragItemsListView(ListView lv, int iDropPosition, DragEventArgs e)
        {
            IADimSelection aDimSel;
            IAAxisConstants anAxis;
            if (lv.Name.Equals("lstRows") == true)
            {
                anAxis = IAAxisConstants.AXIS_ROWS;
            }
            else if (lv.Name.Equals("lstCols") == true)
            {
                anAxis = IAAxisConstants.AXIS_COLUMNS;
            }
            else
            {
                throw new Exception("addDragItemsListView; drag and drop: unknow control name");
            }
            lv.SelectedItems.Clear();
            // Each selection is inserted at the same index, so with two items dropped at index 1,
            // the second ends up at 1 and the first moves to 2.
            for (int i = 0; i < dragItems.Count; i++)
            {
                aDimSel = (IADimSelection)dragItems[i];
                if (aDimSel != null)
                {
                    addSelectionToList(lv, aDimSel, iDropPosition);
                    // Rules are checked before the move, so the user's answer about existing
                    // selection rules is applied to the selection that MoveDimSelection receives.
                    checkDimSelRules(aDimSel, false);
                    p_command.MoveDimSelection(aDimSel, anAxis, iDropPosition, null);
                    changeAxisForDimension(aDimSel.Name, p_command.Axes[anAxis]);
                }
            }
            // Re-running the click handler shows the newly selected item of the target list in the
            // detail panel.
            switch (anAxis)
            {
                case IAAxisConstants.AXIS_ROWS:
                    lstRows_Click(null, null);
                    break;
                case IAAxisConstants.AXIS_COLUMNS:
                    lstCols_Click(null, null);
                    break;
            }
            if (lstRows.Items.Count > 0 && lstCols.Items.Count > 0)
            {
                if (OnOrientationChanged != null)
                {
                    OnOrientationChanged();
                }
            }
        }

        /// <summary>
        /// Marks the selection as part of the query and reduces it to its first member when it has
        /// no usable members, so a moved dimension never arrives empty. The new item is selected
        /// for the click that follows.
        /// </summary>
        private void addSelectionToList(ListView lv, IADimSelection dimSel, int position)
        {
            string dimName = DimSelectionDisplayName(dimSel);
            dimSel.isInQuery = true;
            if (dimSel.MemberSets[0] == null || !dimSel.MemberSet.HasContent)
            {
                dimSel.ReduceToFirstMember();
            }
            ListViewItem lvi = lv.Items.Insert(position, dimName);
            lvi.Tag = dimSel;
            lvi.Selected = true;
        }


        ///<summary>
        /// checks the selection rules of a dimension selection
        ///</summary>
        ///<param name="aDimSel"></param>
        ///<param name="reduceToFirst"></param>
        private void checkDimSelRules(IADimSelection aDimSel, bool reduceToFirst)
        {
            if (aDimSel.MemberSet.Tuple == true)
            {
                // i holds the count fixed at loop start and j walks 0 to i − 1 over the axis's
                // selections.
                for (int i = p_command.Axes[aDimSel.OnAxis].DimSelections.Count, j = 0; j < i; j++)
                {
                    p_command.Axes[aDimSel.OnAxis].DimSelections[j].ReduceToFirstMember();
                    p_command.Axes[aDimSel.OnAxis].DimSelections[j].DimSelectionRules.Clear();
                    //clear the WHEN hint
                    p_command.Axes[aDimSel.OnAxis].DimSelections[j].AsHint = null;
                }
            }
            IADimRules dimSelRules = aDimSel.DimSelectionRules;
            if (dimSelRules.Count > 0)
            {
                string k = TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Message, "You currently have selection rules associated with '{0}'.");
                k += Environment.NewLine;
                k += TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Message, "Do you want to keep them?");
                if (MessageBox.Show(String.Format(k, aDimSel.ShortName), TerminologyManager._MSG_(TerminologyManager.TextType.Captura_Form, "Selection Rules"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                {
                    aDimSel.ReduceToFirstMember();
                    aDimSel.DimSelectionRules.Clear();
                    //clear the WHEN hint
                    aDimSel.AsHint = null;
                    IADimensionTree.IADimensionTree anOrientation = getDimensionTree(aDimSel.Name);
                    if (anOrientation != null)
                    {
                        anOrientation.redrawSelectionRules = true;
                    }
                }
            }
            else
            {
                // With no rules and reduceToFirst set, the member sets are replaced by one new set
                // holding only the first current member; addDragItems passes true only when the
                // member set is non-empty.
                if (reduceToFirst == true)
                {
                    IAMember aMember = aDimSel.MemberSet[0];
                    IAMemberSet aMemberSet = aDimSel.Session.CreateMemberSet();
                    aMemberSet.Add(aMember);
                    aDimSel.MemberSets.Clear();
                    aDimSel.MemberSet = aMemberSet;
                }
            }
        }

        ///<summary>
        /// highLightDragOver
        ///</summary>
        ///<param name="lv"></param>
        ///<param name="e"></param>
        private void highLightDragOver(ListView lv, DragEventArgs e)
        {
            int x, y;

            Point mousePosition = lv.PointToClient(new Point(e.X, e.Y));
            x = mousePosition.X;
            y = lv.PointToClient(new Point(e.X, e.Y)).Y;

            if (lv.GetItemAt(x, y) != null)
            {
                lv.SelectedItems.Clear();
                lv.GetItemAt(x, y).Selected = true;
                lv.Focus();
            }
            else
            {
                lv.SelectedItems.Clear();
            }
        }

        private void lstCols_DragOver(object sender, DragEventArgs e)
        {
            highLightDragOver(lstCols, e);
        }

        private void lstRows_DragOver(object sender, DragEventArgs e)
        {
            highLightDragOver(lstRows, e);
        }

        /// <summary>
        /// Builds dragItems from the Tags of all selected filter nodes and adds the dragged node's
        /// Tag unless a selected node has the same text. For example, with A and B selected,
        /// dragging C gives A, B, C, while dragging B gives A, B. Folder and root nodes contribute
        /// null entries.
        /// </summary>
        private void bravoRoFilter_ItemDrag(object sender, ItemDragEventArgs e)
        {
            bool dup = false;
            TreeNode aNode = (TreeNode)e.Item;
            if (p_canDragDrop)
            {
                dragItems = new ArrayList();
                for (int i = 0; i < bravoRoFilter.SelectedNodes.Count; i++)
                {
                    dragItems.Add(((TreeNode)bravoRoFilter.SelectedNodes[i]).Tag);
                    TreeNode tn = (TreeNode)bravoRoFilter.SelectedNodes[i];
                    if (aNode.Tag != null)
                    {
                        if (tn.Text == aNode.Text)
                        {
                            dup = true;
                        }
                    }
                }
                if (!dup && aNode.Tag != null)
                {
                    dragItems.Add(aNode.Tag);
                }
                bravoRoFilter.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move);
            }
        }


        private void bravoRoFilter_DragEnter(object sender, DragEventArgs e)
        {
            e.Effect = DragDropEffects.Copy;
        }

        /// <summary>
        /// Selects the filter node under the cursor as drop feedback; over empty space the
        /// selection is left unchanged.
        /// </summary>
        private void bravoRoFilter_DragOver(object sender, DragEventArgs e)
        {
            int x, y;

            Point mousePosition = bravoRoFilter.PointToClient(new Point(e.X, e.Y));
            x = mousePosition.X;
            y = bravoRoFilter.PointToClient(new Point(e.X, e.Y)).Y;

            if (bravoRoFilter.GetNodeAt(x, y) != null)
            {

                bravoRoFilter.SelectedNode = bravoRoFilter.GetNodeAt(x, y);
                bravoRoFilter.Focus();
            }
        }

        /// <summary>
        /// A drop on the filter tree first removes the items from the source list and from their
        /// existing filter nodes, then re-adds them under their dimension node.
        /// </summary>
        private void bravoRoFilter_DragDrop(object sender, DragEventArgs e)
        {
            removeDragItems();
            addDragItems(bravoRoFilter, e);
        }

        /// <summary>
        /// Adds each non-null selection as a checked leaf under the root node named after its
        /// dimension, inside its hierarchy's display folder. Each is then moved to the filter axis.
        /// A selection whose dimension has no root node is skipped and stays where it is in the
        /// command.
        /// </summary>
        private void addDragItems(BravoRo.BravoRo lv, DragEventArgs e)
        {
            for (int i = 0; i < dragItems.Count; i++)
            {
                IADimSelection aDimSel = (IADimSelection)dragItems[i];
                if (aDimSel == null) continue;
                string hierarchyName = aDimSel.Dimension.Name;
                TreeNode[] tn = bravoRoFilter.Nodes.Find(hierarchyName, false);
                if (tn.Length != 0)
                {
                    TriStateTreeNode aNode = new TriStateTreeNode(aDimSel.Name, aDimSel.Caption);
                    aNode.CheckState = CheckState.Checked;
                    aNode.Tag = aDimSel;
                    string hierarchyFolder = aDimSel.Hierarchy.DisplayFolder;
                    // The folder is looked up or created by addNode, so repeated drops into the
                    // same folder reuse one folder node.
                    addNode((TriStateTreeNode)tn[0], aNode, hierarchyFolder);
                    if (aDimSel.MemberSet.Count > 0)
                    {
                        checkDimSelRules(aDimSel, true);
                    }
                    // The new node's index within its parent (folder or dimension node) is used as
                    // the filter axis position.
                    p_command.MoveDimSelection(aDimSel, IAAxisConstants.AXIS_FILTER, aNode.Index, null);
                    changeAxisForDimension(aDimSel.Name, p_command.Axes[IAAxisConstants.AXIS_FILTER]);
                }
            }
            if (lstRows.Items.Count > 0 && lstCols.Items.Count > 0)
            {
                if (OnOrientationChanged != null)
                {
                    OnOrientationChanged();
                }
            }
        }


        ///<summary>
        /// pumMainPivot_Click
        ///</summary>
        ///<param name="sender"></param>
        ///<param name="e"></param>
        private void pumMainPivot_Click(object sender, EventArgs e)
        {
            IADimSelection aDimSel;
            ArrayList fred = new ArrayList();

            IAAxis anAxis = p_command.Axes[IAAxisConstants.AXIS_COLUMNS];
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                aDimSel = anAxis.DimSelections[i];
                fred.Add(aDimSel);
            }
            anAxis = p_command.Axes[IAAxisConstants.AXIS_ROWS];
            int numb = anAxis.DimSelections.Count;
            for (int i = numb - 1; i >= 0; i--)
            {
                aDimSel = anAxis.DimSelections[i];
                // The tree is rebound before the command moves the dimension, so the tree already
                // points at the new axis when the moved callback runs.
                this.changeAxisForDimension(aDimSel.Name, p_command.Axes[IAAxisConstants.AXIS_COLUMNS]);
                p_command.MoveDimension(aDimSel.Name, IAAxisConstants.AXIS_COLUMNS, 0, null);
            }
            anAxis = p_command.Axes[IAAxisConstants.AXIS_COLUMNS];
            for (int i = 0; i < fred.Count; i++)
            {
                aDimSel = (IADimSelection)fred[i];
                this.changeAxisForDimension(aDimSel.Name, p_command.Axes[IAAxisConstants.AXIS_ROWS]);
                p_command.MoveDimension(aDimSel.Name, IAAxisConstants.AXIS_ROWS, i, null);
            }
            // Both lists are rebuilt from the command's axes, so their items and Tags match the
            // new layout.
            lstRows.Items.Clear();
            anAxis = p_command.Axes[IAAxisConstants.AXIS_ROWS];
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                ListViewItem listViewItem = lstRows.Items.Add(DimSelectionDisplayName(anAxis.DimSelections[i]));
                listViewItem.Tag = anAxis.DimSelections[i];
            }
            lstCols.Items.Clear();
            anAxis = p_command.Axes[IAAxisConstants.AXIS_COLUMNS];
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                ListViewItem listViewItem = lstCols.Items.Add(DimSelectionDisplayName(anAxis.DimSelections[i]));
                listViewItem.Tag = anAxis.DimSelections[i];
            }
            if (OnOrientationChanged != null)
            {
                OnOrientationChanged();
            }
        }

        ///<summary>
        /// handler for when a dimension is moved
        ///</summary>
        ///<param name="aCommand"></param>
        ///<param name="aDimName"></param>
        ///<param name="srcAxis"></param>
        ///<param name="dstAxis"></param>
        ///<param name="hint"></param>
        private void aCommand_OnDimensionMoved(IAEngine.IAUserCommand.IACommand aCommand, string aDimName, IAAxisConstants srcAxis, IAAxisConstants dstAxis, object hint)
        {
            // The getter's current names plus the moved name form the new string, so a dimension
            // just moved onto the filter axis ends up checked; the getter also updates isInQuery
            // on every selection it visits.
            p_includeDims = includedDimensions + aDimName + '\x0001';
            lstRows.Items.Clear();
            IAAxis anAxis = p_command.Axes[IAAxisConstants.AXIS_ROWS];
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                ListViewItem listViewItem = lstRows.Items.Add(DimSelectionDisplayName(anAxis.DimSelections[i]));
                listViewItem.Tag = anAxis.DimSelections[i];
                IADimensionTree.IADimensionTree oriTree = this.getDimensionTree(anAxis.DimSelections[i].Name);
                if (oriTree != null)
                {
                    oriTree.theAxis = anAxis;
                }
            }
            lstCols.Items.Clear();
            anAxis = p_command.Axes[IAAxisConstants.AXIS_COLUMNS];
            for (int i = 0; i < anAxis.DimSelections.Count; i++)
            {
                ListViewItem listViewItem = lstCols.Items.Add(DimSelectionDisplayName(anAxis.DimSelections[i]));
                listViewItem.Tag = anAxis.DimSelections[i];
                IADimensionTree.IADimensionTree oriTree = this.getDimensionTree(anAxis.DimSelections[i].Name);
                if (oriTree != null)
                {
                    oriTree.theAxis = anAxis;
                }
            }
            if (p_includeDims != null)
            {
                this.includedDimensions = p_includeDims;
            }
        }

        ///<summary>
        /// context menu handler - select all in the slice tree
        ///</summary>
        ///<param name="sender"></param>
        ///<param name="e"></param>
        private void pumSliceAll_Click(object sender, EventArgs e)
        {
            foreach (TreeNode tn in bravoRoFilter.Nodes)
            {
                selectNode(tn, true, false);
            }
        }

        ///<summary>
        /// selectNode
        ///</summary>
        private void selectNode(TreeNode tn, bool select, bool invert)
        {
            TriStateTreeNode triStateTreeNode = (TriStateTreeNode)tn;
            if (tn.Nodes.Count == 0 && tn.Tag != null)
            {
                if (invert == true)
                {
                    if (triStateTreeNode.CheckState == CheckState.Checked)
                    {
                        bravoRoFilter.SetNodeState(triStateTreeNode, CheckState.Unchecked);
                        return;
                    }
                    else
                    {
                        bravoRoFilter.SetNodeState(triStateTreeNode, CheckState.Checked);
                        return;
                    }
                }
                else
                {
                    if (select == true)
                    {
                        bravoRoFilter.SetNodeState(triStateTreeNode, CheckState.Checked);
                        return;
                    }
                    bravoRoFilter.SetNodeState(triStateTreeNode, CheckState.Unchecked);
                    return;
                }
            }
            foreach (TreeNode tn1 in tn.Nodes)
            {
                selectNode(tn1, select, invert);
            }
        }

        /// <summary>
        /// Walks every root node and unchecks each leaf under it.
        /// </summary>
        private void pumSliceNone_Click(object sender, EventArgs e)
        {
            foreach (TreeNode tn in bravoRoFilter.Nodes)
            {
                selectNode(tn, false, false);
            }
        }

        /// <summary>
        /// Walks every root node and flips each leaf's check state.
        /// </summary>
        private void pumSliceInvert_Click(object sender, EventArgs e)
        {
            foreach (TreeNode tn in bravoRoFilter.Nodes)
            {
                selectNode(tn, false, true);
            }
        }


        /// <summary>
        /// Returns the names of the row selections, then the column selections, then every checked
        /// filter leaf, each followed by '\x0001'. It returns "" without a command. Reading it has
        /// side effects: listed selections get isInQuery true, an empty checked filter selection is
        /// reduced to its first member, and unchecked filter selections get isInQuery false.
        /// </summary>
        public string includedDimensions
        {
            get
            {
                if (p_command == null)
                    return "";
                IAAxis anAxis;
                string returnString = "";
                anAxis = p_command.Axes[IAAxisConstants.AXIS_ROWS];
                for (int i = 0; i < anAxis.DimSelections.Count; i++)
                {
                    returnString += anAxis.DimSelections[i].Name + '\x0001';
                    anAxis.DimSelections[i].isInQuery = true;
                }
                anAxis = p_command.Axes[IAAxisConstants.AXIS_COLUMNS];
                for (int i = 0; i < anAxis.DimSelections.Count; i++)
                {
                    returnString += anAxis.DimSelections[i].Name + '\x0001';
                    anAxis.DimSelections[i].isInQuery = true;
                }
                IADimSelection aDimSel;
                List<TriStateTreeNode> list = bravoRoFilter.AllLeafNodes;
                foreach (TriStateTreeNode tn in list)
                {
                    aDimSel = (IADimSelection)tn.Tag;
                    if (aDimSel == null) continue;
                    // The comparison evaluates to the node's Checked test; any other state,
                    // including an indeterminate one, counts as not included.
                    if (tn.CheckState == CheckState.Checked == true)
                    {
                        returnString += aDimSel.Name + '\x0001';
                        aDimSel.isInQuery = true;
                        if (aDimSel.MemberSet == null || !aDimSel.MemberSet.HasContent)
                        {
                            aDimSel.ReduceToFirstMember();
                        }
                    }
                    else
                    {
                        aDimSel.isInQuery = false;
                    }
                }
                return returnString;
            }

            // Checks each filter leaf whose name followed by '\x0001' occurs in the value and
            // unchecks all the others. A null value throws at IndexOf.
            set
            {
                this.stopCheckEvent = true;
                p_includeDims = value;
                List<TriStateTreeNode> list = bravoRoFilter.AllLeafNodes;
                foreach (TriStateTreeNode tn in list)
                {
                    if (p_includeDims.IndexOf(tn.Name + '\x0001') != -1)
                    {
                        bravoRoFilter.SetNodeState(tn, CheckState.Checked);
                    }
                    else
                    {
                        bravoRoFilter.SetNodeState(tn, CheckState.Unchecked);
                    }
                }
                this.stopCheckEvent = false;
            }
        }

        ///<summary>
        /// getDimensionTree
        ///</summary>
        private IADimensionTree.IADimensionTree getDimensionTree(string name)
        {
            foreach (IADimensionTree.IADimensionTree aDimTree in theDimTreeList)
            {
                if (aDimTree.theDimensionName == name)
                {
                    return aDimTree;
                }
            }
            return null;
        }

        ///<summary>
        /// reDrawCurrentDimension
        ///</summary>
        ///<param name="theCommand"></param>
        public void reDrawCurrentDimension(IACommand theCommand)
        {
            IADimSelection aDimSel;
            int i;

            IADimensionTree.IADimensionTree oriTree = theDimTreeList.Find(dimTreeFound);
            if (oriTree != null)
            {
                aDimSel = null;
                for (i = 0; i < theCommand.Axes[IAAxisConstants.AXIS_FILTER].DimSelections.Count; i++)
                {
                    if (theCommand.Axes[IAAxisConstants.AXIS_FILTER].DimSelections[i].Name == oriTree.theDimensionName)
                    {
                        aDimSel = theCommand.Axes[IAAxisConstants.AXIS_FILTER].DimSelections[i];
                    }
                }
                for (i = 0; i < theCommand.Axes[IAAxisConstants.AXIS_ROWS].DimSelections.Count; i++)
                {
                    if (theCommand.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[i].Name == oriTree.theDimensionName)
                    {
                        aDimSel = theCommand.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[i];
                    }
                }
                for (i = 0; i < theCommand.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections.Count; i++)
                {
                    if (theCommand.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[i].Name == oriTree.theDimensionName)
                    {
                        aDimSel = theCommand.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[i];
                    }
                }
                if (aDimSel != null) showDimension(aDimSel, true, true);
            }
        }

        public bool canDoOrientation { get { return p_canDoOrientation; } set { p_canDoOrientation = value; } }

        /// <summary>
        /// Asks every tree to refresh its asymmetric status display.
        /// </summary>
        public void showAsymetricStatus()
        {
            foreach (IADimensionTree.IADimensionTree aDimTree in this.theDimTreeList)
            {
                aDimTree.showAsymetricStatus();
            }
        }

        ///<summary>
        /// can drag and drop
        ///</summary>
        public bool canDragDrop
        {
            get { return p_canDragDrop; }
            set { p_canDragDrop = value; }
        }

        ///<summary>
        /// Selection Rules changed
        ///</summary>
        ///<param name="theDimensionSelection"></param>
        void aDimTree_OnSelectionRulesChanged(IADimSelection theDimensionSelection)
        {
            if (OnSelectionRulesChanged != null)
            {
                OnSelectionRulesChanged(theDimensionSelection);
            }
        }

        /// <summary>
        /// Keeps the list headers fitted to the list width after the control is resized.
        /// </summary>
        private void IADimensionSelector_Resize(object sender, EventArgs e)
        {
            resizeColumns();
        }

        /// <summary>
        /// Adds a root node named after the dimension and, for each hierarchy with a selection on
        /// the given axis, a leaf named after that selection. The root's name is what addDragItems
        /// searches for, and the leaf's name is what removeDragItems and the includedDimensions
        /// setter match. A dimension whose hierarchies have no selection on the axis still gets an
        /// empty root node.
        /// </summary>
        private void addDiemnsionToTree(IADimension adim, IAAxis axis)
        {
            if (adim == null)
                return;
            string displayFolder;
            TriStateTreeNode triStateTreeNode = new TriStateTreeNode(adim.Name, adim.Caption);
            triStateTreeNode.CheckState = CheckState.Unchecked;
            bravoRoFilter.Nodes.Add(triStateTreeNode);
            IAHierarchies hierarchies = adim.Hierarchies;
            foreach (IAHierarchy hierarchy in hierarchies)
            {
                displayFolder = hierarchy.DisplayFolder;
                IADimSelection dimSel = axis.DimSelections[hierarchy.Name];
                if (dimSel != null)
                {
                    TriStateTreeNode treeNode = new TriStateTreeNode(dimSel.Name, dimSel.Caption);
                    treeNode.CheckState = CheckState.Unchecked;
                    addNode(triStateTreeNode, treeNode, displayFolder);
                    treeNode.Tag = dimSel;
                }
            }
        }

        /// <summary>
        /// Adds node directly under parentNode when the folder is null or empty. Otherwise it adds
        /// node under a child folder node named after the folder text, creating that folder once
        /// per parent, unchecked and with the closed-folder image.
        /// </summary>
        private void addNode(TriStateTreeNode parentNode, TriStateTreeNode node, string hierarchyFolder)
        {
            if (String.IsNullOrEmpty(hierarchyFolder))
            {
                parentNode.Nodes.Add(node);
            }
            else
            {
                TriStateTreeNode folderNode;
                TreeNode[] tn = parentNode.Nodes.Find(hierarchyFolder, false);
                if (tn.Length == 0)
                {
                    folderNode = new TriStateTreeNode(hierarchyFolder, hierarchyFolder);
                    folderNode.CheckState = CheckState.Unchecked;
                    folderNode.ImageIndex = 1;
                    parentNode.Nodes.Add(folderNode);
                }
                else
                {
                    folderNode = (TriStateTreeNode)tn[0];
                }
                folderNode.Nodes.Add(node);
            }
        }

        /// <summary>
        /// Shows the given selection and raises OnDimensionSelected; null is ignored, which covers
        /// folder and root nodes.
        /// </summary>
        private void dimensionClick(IADimSelection aDimSel)
        {
            if (aDimSel != null)
            {
                showDimension(aDimSel, false, true);
                if (OnDimensionSelected != null)
                {
                    OnDimensionSelected(aDimSel);
                }
            }
        }

        /// <summary>
        /// Shows the dimension of a clicked leaf. For a folder node it sets the selected-state
        /// image to match whether the node is expanded, since the expand and collapse handlers set
        /// only the normal image.
        /// </summary>
        private void bravoRoFilter_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            IADimSelection aDimSel = (IADimSelection)e.Node.Tag;
            if (aDimSel != null)
            {
                dimensionClick(aDimSel);
            }
            TreeNode node = e.Node;
            if (node.Parent != null && node.Nodes.Count > 0)
            {
                if (node.IsExpanded)
                    node.SelectedImageIndex = 2;
                else
                    node.SelectedImageIndex = 1;
            }
        }

        /// <summary>
        /// A user check or uncheck shows the node's dimension and reports an orientation change;
        /// the event is suppressed while stopCheckEvent is set by the includedDimensions setter.
        /// </summary>
        private void bravoRoFilter_AfterCheck(object sender, TreeViewEventArgs e)
        {
            if (!stopCheckEvent)
            {
                IADimSelection dimSel = (IADimSelection)e.Node.Tag;
                dimensionClick(dimSel);
                if (OnOrientationChanged != null)
                {
                    OnOrientationChanged();
                }
            }
        }

        ///<summary>
        /// does the dimension tree have the current dimension
        ///</summary>
        private bool dimTreeFound(IADimensionTree.IADimensionTree tree)
        {
            if (tree.theDimensionName == currentDimension) return true;
            return false;
        }

        private void pumMain_Popup(object sender, EventArgs e)
        {
        }



        /// <summary>
        /// Builds the caption shown in the lists. A caption without a dot gets its dimension
        /// caption as a prefix, so "Year" in dimension "Time" becomes "Time.Year", and every
        /// "Measures" substring is replaced with "Value", so "Measures.Profit" becomes
        /// "Value.Profit".
        /// </summary>
        private string DimSelectionDisplayName(IADimSelection dimSel)
        {
            string dimName = dimSel.Caption;

            // prefix the dimension caption when the caption contains no dot
            string[] splitArray = dimName.Split('.');
            if (splitArray.Length == 1)
            {
                dimName = dimSel.Dimension.Caption + '.' + dimSel.Caption;
            }
            if (dimName.Contains("Measures"))
            {
                dimName = dimName.Replace("Measures", "Value");
            }
            return dimName;
        }

        /// <summary>
        /// Giving a list focus shows its selected dimension, the same as a click; this includes the
        /// focus taken in highLightDragOver.
        /// </summary>
        private void lstCols_Enter(object sender, EventArgs e)
        {
            dimensionClick(lstCols);
        }

        private void lstRows_Enter(object sender, EventArgs e)
        {
            dimensionClick(lstRows);
        }
        #endregion
    }
}
