/*
 * Extends the WinForms TreeView with an optional multi-node selection. The native selection is
 * cleared after every select, and selected nodes are drawn with their back and fore colours
 * swapped. Mouse and BeforeSelect handlers keep the selected nodes in one shared list. A
 * last-selected node anchors Shift ranges, and a mouse-down node anchors drag ranges.
 * selectBetween walks the visible nodes between two anchors, and IsNodeBeforeNode picks the
 * direction of that walk. In multi-select mode a corner button opens frmOrder, which lets the user
 * reorder the list by drag and drop and, on OK, rewrites the same list in the new order.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.IO;
using System.Collections;
using System.Runtime.InteropServices;
using ValmeVex.Utility;

namespace IATreeView
{
    public class IATreeView : System.Windows.Forms.TreeView
    {
        /// <summary>
        /// SendMessage is declared twice so the same Win32 call can take either an integer lParam
        /// or a window-handle lParam; the handle form is used when the SelectedNodes setter selects
        /// a node by its handle.
        /// </summary>
        [DllImport("user32.dll", EntryPoint="SendMessage")]
        private static extern int SendMessage(IntPtr hwnd, int wMsg, int wParam, int lParam);
        [DllImport("user32.dll", EntryPoint="SendMessage")]
        private static extern int SendMessage(IntPtr hwnd, int wMsg, int wParam, IntPtr lParam);
        /// <summary>
        /// The selected nodes in selection order. The same ArrayList object is handed out by
        /// SelectedNodes and passed to frmOrder, so changes made through either of them reach this
        /// control.
        /// </summary>
        private ArrayList p_sel;
        /// <summary>
        /// Anchor for Shift ranges, and the node passed to AfterSelect after ordering. It is set by
        /// selectBetween, by OnAfterSelect in multi-select mode and by the SelectedNodes setter.
        /// </summary>
        private TreeNode p_lastSelected;
        /// <summary>
        /// Node under the cursor at mouse-down in multi-select mode, or the last plainly clicked
        /// node; mouse drags select from here to the node under the cursor.
        /// </summary>
        private TreeNode p_firstMouseDrag;
        /// <summary>
        /// Range built by the current drag. It is merged into p_sel while dragging and again on
        /// mouse-up, and then cleared.
        /// </summary>
        private ArrayList temp;
        private Button butOrder;
        /// <summary>
        /// Mouse-down position; OnMouseMove uses it to ignore moves of 5 pixels or less before a
        /// drag selection starts.
        /// </summary>
        private int p_downX;
        private int p_downY;
     
        private bool p_multiSelect;
        private ToolTip tt;
        public IATreeView()
        {   
            tt = new ToolTip();
            butOrder = new Button();
            butOrder.Width = 24;
            butOrder.Height = 24;
            // Anchoring to the top and right keeps the button in the corner when the tree is
            // resized; the Left value set here only places it against the width at construction.
            butOrder.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            butOrder.Left = Width-butOrder.Width-4;
            butOrder.Top = 0;
            butOrder.ForeColor = System.Drawing.Color.Black;
            butOrder.BackColor = System.Drawing.SystemColors.Control;
            Controls.Add(butOrder);
            butOrder.Click += new EventHandler(butOrder_Click);
            butOrder.ImageAlign = ContentAlignment.MiddleCenter;


            // The button image comes from an embedded resource. If the stream is missing or empty,
            // or the bitmap cannot be built from it, the button simply has no image.
            Assembly myAssembly = this.GetType().Assembly;
            System.IO.Stream resStream = myAssembly.GetManifestResourceStream("IATreeView.sortTree.gif");
            if(resStream != null && resStream.Length > 0)
            {
                try
                {
                    butOrder.Image = new Bitmap(resStream);
                }
                catch
                {
                }
            }

            tt.SetToolTip(butOrder, TerminologyManager._MSG_(TerminologyManager.TextType.TOOLTIP,"Click to order members"));

            p_sel = new ArrayList();
            // With HideSelection set, the native highlight is not shown when focus leaves, so the
            // visible selection is the colour swap done by showSelectedNodes.
            HideSelection = true;
            this.OnCreateControl();
        }

        /// <summary>
        /// May return null when nothing has been selected yet or after clearSelections.
        /// </summary>
        public TreeNode getLastSelected()
        {
            return p_lastSelected;
        }

        /// <summary>
        /// Setting the anchor directly changes where the next Shift-click range starts.
        /// </summary>
        public void setLastSelected(TreeNode selNode)
        {
            p_lastSelected = selNode;
        }

        /// <summary>
        /// Enables or disables the order button without changing its visibility, which is set by
        /// multiSelect.
        /// </summary>
        public bool orderEnabled
        {
            get{return butOrder.Enabled;}
            set{butOrder.Enabled = value;}
        }

        protected override void OnGotFocus(EventArgs e) 
        {
            base.OnGotFocus(e);
            // Regaining focus redraws the colour-swapped selection in multi-select mode.
            if(p_multiSelect)
            {
         
                showSelectedNodes(p_sel, true);
            }
		} 
 	    protected override void OnMouseDown (MouseEventArgs e) 
		{
            base.OnMouseDown(e);
            if(p_multiSelect)
            {
                // Records the drag anchor and the press position for OnMouseMove, and then redraws
                // the current selection.
                p_firstMouseDrag = this.GetNodeAt(e.X, e.Y);
            }
            p_downX = e.X;
            p_downY = e.Y;
			showSelectedNodes(p_sel, true);
 
		}

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp (e);

            // In multi-select mode a finished drag merges its range into p_sel without duplicates.
            // In single-select mode the click is passed to OnBeforeSelect as a mouse action, so
            // p_sel follows the node under the cursor.
            if (p_multiSelect)
            {
               if (temp != null)
                {
                    for (int i = 0; i < temp.Count; i++)
                    {
                        TreeNode t = (TreeNode) temp[i];
                        if (p_sel.IndexOf(t) == -1)
                        {
                            p_sel.Add(t);
                        }
                        showSelectedNodes(p_sel, true);
                    }
                    // Clearing temp stops a later mouse-up without a drag from merging the same
                    // range again.
                    temp.Clear();
                    return;
                }
            }
            else
            {
                TreeNode node = this.GetNodeAt(e.X, e.Y);
                if (node != null)
                {
                    this.OnBeforeSelect(new TreeViewCancelEventArgs(node, false, TreeViewAction.ByMouse));
                }
            }                        
        }

        protected override void OnMouseMove (MouseEventArgs e) 
		{
         
            base.OnMouseMove (e);

            if (p_multiSelect)
            {
                if (e.Button==MouseButtons.Left)
                {
                    // A drag selection starts only when the pointer has moved more than 5 pixels
                    // on either axis from the press point. For example, a press at (10,10) and a
                    // move to (14,16) starts one, since 6 > 5.
                    if ((Math.Abs(e.X - p_downX) > 5) || (Math.Abs(e.Y - p_downY) > 5))
                    {
                        int i;
                        TreeNode testNode = this.GetNodeAt (e.X, e.Y);
                        if (testNode != null)
                        {
                            // A fresh list on each move lets the range follow the cursor, so temp
                            // holds only the nodes between the drag anchor and the current node.
                            // selectBetween does not add the anchor itself.
                            temp = new ArrayList();
                            selectBetween (p_firstMouseDrag, testNode, ref temp);
                        }
                        // The stored selection is redrawn first, and the drag range is then
                        // painted over it without clearing, so both show while dragging.
                        showSelectedNodes(p_sel, true);
                        showSelectedNodes(temp, false);
                        // Nodes in the range are added to p_sel during the move, so moving back
                        // over them later does not deselect them.
                        if (temp != null)
                        {
                            for (i = 0; i < temp.Count; i++)
                            {
                                if (p_sel.IndexOf(temp[i]) == -1)
                                {
                                    p_sel.Add(temp[i]);
                                }
                            }
               
                        }
                    }
                }
            }

            // Auto-scroll runs in either selection mode while the left button is held. It triggers
            // within 40 pixels of an edge, with wParam 1 sent near the bottom and 0 near the top.
            if (e.Button==MouseButtons.Left)
            {
                // This will scroll the list
                if (e.Y + 40 >= this.Height)
                {
                    SendMessage(this.Handle, 0x115, 1,0);
                }
                if (e.Y < 40)
                {
                    SendMessage(this.Handle, 0x115, 0,0);
                }
            }

		} 
        public override void Refresh()
        {
            base.Refresh ();
            // Re-applies the selection colours after the base refresh.
            showSelectedNodes(p_sel, true);
        }

        protected override void OnBeforeSelect (TreeViewCancelEventArgs e) 
        {
            // base.OnBeforeSelect runs first so BeforeSelect handlers can set Cancel. Only
            // uncancelled selections with a known action are handled.
            base.OnBeforeSelect (e);

            
            if (e.Action != TreeViewAction.Unknown && e.Cancel == false)
            {
                if (p_multiSelect)
                {


			        // The keys are compared for equality, so Ctrl+Shift counts as neither modifier
			        // and falls through to the plain-click branch.
			        bool bCntrl = (Control.ModifierKeys == Keys.Control);
			        bool bShift = (Control.ModifierKeys == Keys.Shift);

			        // Without an anchor, a Shift-click behaves as a plain click.
			        if (p_lastSelected == null)
			        {
				        bShift = false;
			        }

			        TreeNode node = e.Node;

			        if (node != null)
			        {
				        // Ctrl toggles the node: a new node is added, and a selected node is
				        // removed after all colours are reset, so it loses its swapped colours.
				        if (bCntrl)
				        {
					        if (p_sel.IndexOf(node) == -1)
                            {
						        p_sel.Add(node);
                            }
					        else
					        {
						        clearSelectedNodes();
						        p_sel.Remove(node);
					        }
				        }
                        else if (bShift)
				        {
					        if (p_lastSelected != null)
					        {
						        // Shift adds the visible nodes between the anchor and the clicked
						        // node to the existing selection without clearing it.
						        selectBetween (p_lastSelected, node, ref p_sel);
					        }	
				        }
				        else
				        {
					        clearSelectedNodes();
					        p_sel.Clear();
                            p_sel.Add(node);
                            p_firstMouseDrag = node;
				        }
			        }	

                    showSelectedNodes(p_sel, true);

                }
                else
                {
                    // In single-select mode, p_sel ends up holding just the clicked node.
                    clearSelectedNodes();
                    p_sel.Clear();
                    p_sel.Add(e.Node);
                    p_firstMouseDrag = e.Node;
                }
            }
        }



        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect (e);
            // Records the anchor for multi-select. SelectedNode is then always set to null, so the
            // native selection never stays set and only the colour swap shows what is selected.
            if (e.Action != TreeViewAction.Unknown)
            {
                if (p_multiSelect)
                {
                    p_lastSelected = e.Node;			
                }
            }
            SelectedNode = null;
        }

        /// <summary>
        /// Walks the visible nodes in display order from the first root node, restoring the
        /// control's colours. Nodes under collapsed parents are not reached and keep their colours.
        /// The walk also stops at a node whose non-null Tag equals the previous node's non-null
        /// Tag.
        /// </summary>
        private void clearSelectedNodes()
        {            
            if (this.Nodes.Count > 0)
            {
                this.BeginUpdate();
                this.SuspendLayout();
                TreeNode node = this.Nodes[0];

                while (node != null)
                {
                    TreeNode lastNode = node;
                    node.BackColor = this.BackColor;
                    node.ForeColor = this.ForeColor;
                    node=node.NextVisibleNode;                 
                    if (node != null)
                    {
                        if (node.Tag != null  && lastNode.Tag != null)
                        {
                            if (node.Tag.Equals(lastNode.Tag)) break;
                        }
                    }
                }

                this.ResumeLayout();
                this.EndUpdate();
            }
        }
        /// <summary>
        /// Paints the nodes of theList with inverted colours: each node's back colour becomes the
        /// control's fore colour, and its fore colour becomes the control's back colour. clearFirst
        /// resets the visible nodes first; passing false layers a list over what is already shown,
        /// as dragging does.
        /// </summary>
        private void showSelectedNodes(ArrayList theList, bool clearFirst)
        {
            this.BeginUpdate();
            this.SuspendLayout();
          
            this.SelectedNode = null;
            if(clearFirst) clearSelectedNodes();
                
            if (theList != null)
            {
                for (int i = 0; i < theList.Count; i++)
                {
                    TreeNode node = (TreeNode)theList[i];
                    node.BackColor = this.ForeColor;
                    node.ForeColor = this.BackColor;
                }
            }
 
            this.ResumeLayout();
            this.EndUpdate();
        }
        /// <summary>
        /// Joins the Text of each node, each one followed by a carriage return, so nodes A and B
        /// give "A\rB\r". In single-select mode, reading SelectedNodes here trims the list to its
        /// first node.
        /// </summary>
        public string getSelectedNodesString()
        {
            TreeNode node;
            string retVal = "";

            for(int i = 0; i < SelectedNodes.Count;i++)
            {
                node = (TreeNode)SelectedNodes[i];
                retVal = retVal + node.Text + '\r';
            }			
            return retVal;
        }

        /// <summary>
        /// Adds to theList, without duplicates, the visible nodes after startNode up to and
        /// including endNode, walking upward when endNode comes earlier. With visible order A, B,
        /// C, D, start B and end D adds C then D, while start D and end B adds C then B. If the
        /// walk runs past the last visible node, endNode is still added. When both nodes are the
        /// same, endNode is added without a duplicate check and the anchor is left alone.
        /// </summary>
        private void selectBetween(TreeNode startNode, TreeNode endNode, ref ArrayList theList)
        {
            TreeNode lastNode = startNode;

            if(startNode == null)
                return;
            if(endNode == null)
                return;

            if(startNode == endNode)
            {
                theList.Add(endNode);
                return;
            }

            bool up = IsNodeBeforeNode(endNode, startNode);

            do
            {
                if (up)
                {
                    try
                    {
                        lastNode=lastNode.PrevVisibleNode;
                    }
                    catch
                    {
                        break;
                    }
                }
                else
                {
                    try
                    {
                        lastNode=lastNode.NextVisibleNode;
                    }
                    catch
                    {
                        break;
                    }
                }

                if (lastNode == null) break;
                if (theList.IndexOf(lastNode) == -1)
                {
                    theList.Add(lastNode);
                } 
            } while (lastNode != endNode);

            if (theList.IndexOf(endNode) == -1)
            {
                theList.Add(endNode);
            } 
            p_lastSelected = endNode;

        }

        /// <summary>
        /// Returns true when node1 comes before node2 in tree order. Each node's path of sibling
        /// indexes from the root is built and compared element by element, and an ancestor comes
        /// before its descendants. For example, [0,2] against [1] gives true since 0 &lt; 1, [1]
        /// against [1,0] gives true, and equal paths give false.
        /// </summary>
        private bool IsNodeBeforeNode(TreeNode node1, TreeNode node2)
        {
            TreeNode tn;
            ArrayList v1 = new ArrayList();
            ArrayList v2 = new ArrayList();

            v1.Insert(0, node1.Index);
            for (tn = node1.Parent; tn != null; tn = tn.Parent)
            {
                v1.Insert(0, tn.Index);
            }
  
            v2.Insert (0, node2.Index);
            for (tn = node2.Parent; tn != null; tn = tn.Parent)
            {
                v2.Insert (0, tn.Index);
            }

            int max;
            if (v1.Count < v2.Count)
            {
                max = v1.Count;
            }
            else
            {
                max = v2.Count;
            }
            for (int i = 0; i < max; ++i)
            {
                if ((int) v1[i] < (int) v2[i])
                {
                   return true;
                }
                if ((int) v1[i] > (int) v2[i])
                {
                    return false;
                }
                
            }

            if (v1.Count < v2.Count)
            {
                return true;
            }

            return false;
        }

        private void butOrder_Click(object sender, EventArgs e)
        {
            // The dialog gets the live p_sel list. On OK it refills that same list in the new
            // order; on Cancel it reports null, and p_sel is kept.
            frmOrder tmpOrder = new frmOrder();
            tmpOrder.selectedNodesList = p_sel;
            tmpOrder.ShowDialog();
            if(tmpOrder.selectedNodesList != null)
            {
                p_sel = tmpOrder.selectedNodesList;
            }
            // AfterSelect is raised after OK or Cancel, with the current anchor node. In
            // multi-select mode this keeps the anchor on that node.
            OnAfterSelect(new TreeViewEventArgs(p_lastSelected, TreeViewAction.ByMouse));
        }   
        
        public bool multiSelect
        {
            get { return p_multiSelect; }
            set 
            { 
                // Switching mode also shows or hides the order button. An existing multi-node
                // p_sel is not trimmed until SelectedNodes is read in single-select mode.
                p_multiSelect = value;
                butOrder.Visible = value;
            }
        }

        /// <summary>
        /// Both accessors share the list object itself: callers that change the returned list
        /// change the selection, and the setter keeps the list it is given.
        /// </summary>
        public ArrayList SelectedNodes
        {
            get 
            { 
                if(p_multiSelect)
                {
                    return p_sel;
                }
                else
                {
                    
                    // In single-select mode, reading trims the list to its first node and redraws
                    // it, so the result holds at most one node.
                    if(p_sel.Count > 0)
                    {
                        TreeNode node = (TreeNode)p_sel[0];
                        p_sel.Clear();
                        p_sel.Add(node);
                        showSelectedNodes(p_sel, true);
                    }
                    return p_sel;
                }
            }
            set 
            { 
                p_sel = value; 
                if(p_sel.Count >0)
                {	
                    // The last node of the new list becomes the Shift anchor.
                    p_lastSelected = (TreeNode)p_sel[p_sel.Count-1];
                }
                if(p_multiSelect)
                {
                    showSelectedNodes(p_sel, true);
                }
                else
                {
                    // In single-select mode only the first node is shown. It becomes SelectedNode,
                    // gets swapped colours, and message 4363 with wParam 0x9 is sent with its
                    // handle. Any extra nodes stay in p_sel until the getter trims them.
                    clearSelectedNodes();
                    if(p_sel.Count > 0)
                    {
                        TreeNode node = (TreeNode)p_sel[0];
                        SelectedNode = node;
                        node.BackColor = this.ForeColor;
                        node.ForeColor = this.BackColor;

                        IntPtr nodeH = (node == null) ? IntPtr.Zero : node.Handle;
                        SendMessage(this.Handle, 4363, 0x9, nodeH);                    
                    }
                }
            }
        }
  
        /// <summary>
        /// The list object is emptied in place, so callers holding it from SelectedNodes also see
        /// it empty.
        /// </summary>
        public void clearSelections()
        {
            clearSelectedNodes();
            p_lastSelected = null;
            p_sel.Clear();
        }



        private void InitializeComponent()
        {
            this.SuspendLayout();
             
            this.ResumeLayout(false);

        }
    }

    /// <summary>
    /// Modal dialog opened by the order button. Each ListView item carries its TreeNode in Tag, and
    /// OK writes the on-screen order back into the list it was given.
    /// </summary>
    public class frmOrder : System.Windows.Forms.Form
    {
        private System.Windows.Forms.ListView lstOrder;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ColumnHeader colHeader;
        /// <summary>
        /// The caller's list object; Cancel sets this to null to report that nothing changed.
        /// </summary>
        private System.Collections.ArrayList p_selNodes;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Nodes taken from the selected items when a drag starts. lstOrder_DragDrop reads this
        /// list instead of the dropped data.
        /// </summary>
        private ArrayList dragItems;

        
        public frmOrder()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // TranslateTexts reads the texts set by InitializeComponent, so it must run after it.
            TranslateTexts();
        }

        
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        public System.Collections.ArrayList selectedNodesList
        {
            get { return p_selNodes; }
            set 
            { 
                // Must be set before the dialog is shown; the items are rebuilt from the list, in
                // list order, on each set.
                p_selNodes = value; 

                lstOrder.Items.Clear();
                for(int i = 0; i < p_selNodes.Count;i++)
                {
                    TreeNode node = (TreeNode)p_selNodes[i];
                    ListViewItem lvi = lstOrder.Items.Add(node.Text);
                    lvi.Tag=node;
                }

            }
        }        

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmOrder));
            this.lstOrder = new System.Windows.Forms.ListView();
            this.colHeader = new System.Windows.Forms.ColumnHeader();
            this.butOK = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lstOrder
            // 
            this.lstOrder.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstOrder.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                        this.colHeader});
            this.lstOrder.FullRowSelect = true;
            this.lstOrder.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstOrder.Location = new System.Drawing.Point(0, 16);
            this.lstOrder.Name = "lstOrder";
            this.lstOrder.Size = new System.Drawing.Size(208, 296);
            this.lstOrder.TabIndex = 0;
            this.lstOrder.UseCompatibleStateImageBehavior = false;
            this.lstOrder.View = System.Windows.Forms.View.Details;
            this.lstOrder.AllowDrop = true;
            this.lstOrder.DragEnter += new System.Windows.Forms.DragEventHandler(this.lstOrder_DragEnter);
            this.lstOrder.DragDrop += new System.Windows.Forms.DragEventHandler(this.lstOrder_DragDrop);
            this.lstOrder.Resize += new System.EventHandler(this.lstOrder_Resize);
            this.lstOrder.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lstOrder_ItemDrag);
            // 
            // colHeader
            // 
            this.colHeader.Text = "Drag and Drop to order items";
            this.colHeader.Width = 186;
            // 
            // butOK
            // 
            this.butOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.butOK.Location = new System.Drawing.Point(84, 317);
            this.butOK.Name = "butOK";
            this.butOK.Size = new System.Drawing.Size(60, 23);
            this.butOK.TabIndex = 1;
            this.butOK.Text = "&OK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // butCancel
            // 
            this.butCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.butCancel.Location = new System.Drawing.Point(145, 317);
            this.butCancel.Name = "butCancel";
            this.butCancel.Size = new System.Drawing.Size(60, 23);
            this.butCancel.TabIndex = 2;
            this.butCancel.Text = "&Cancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(208, 16);
            this.label1.TabIndex = 3;
            this.label1.Text = "Drag and Drop to order items";
            // 
            // frmOrder
            // 
            this.AcceptButton = this.butOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.butCancel;
            this.ClientSize = new System.Drawing.Size(208, 344);
            this.ControlBox = false;
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.label1,
                                                                          this.butCancel,
                                                                          this.butOK,
                                                                          this.lstOrder});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmOrder";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Order Selected Items";
            this.TopMost = true;
            this.ResumeLayout(false);

        }
        #endregion

        #region translation
 
        private void TranslateTexts()
        {

            // Each visible text is passed through TerminologyManager._MSG_ together with a text
            // type; the column header uses the BUTTON type.
            this.Text = TerminologyManager._MSG_(TerminologyManager.TextType.TITLE, this.Text); 		

            this.label1.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, this.label1.Text); 		
            this.butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, this.butCancel.Text); 		
            this.butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, this.butOK.Text); 		
            this.colHeader.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, this.colHeader.Text); 
		}

        #endregion

        private void lstOrder_Resize(object sender, System.EventArgs e)
        {
            // The column width follows the form's width, not the list's, minus 24; a form 232 wide
            // gives a column 208 wide.
            this.colHeader.Width = this.Width-24;
        }

        private void lstOrder_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            // Collects the nodes of the selected items and starts a drag that allows Copy or Move.
            dragItems = new ArrayList();
            for(int i=0;i < lstOrder.SelectedItems.Count; i++)
            {
                dragItems.Add(lstOrder.SelectedItems[i].Tag);
            }
            
            lstOrder.DoDragDrop(dragItems, DragDropEffects.Copy | DragDropEffects.Move );
        }

        private void lstOrder_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // A drag is accepted once an item drag has started. The drop handler uses dragItems
            // from the last ItemDrag, not the dropped data.
            e.Effect = (dragItems != null) ? DragDropEffects.Copy : DragDropEffects.None;
        }

        private void lstOrder_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            int i = 0;

            // Each dragged item is first removed by matching Tag. The item under the drop point is
            // then found in the shortened list, and the nodes are inserted there, so they land
            // before that item. With A, B, C, D and B dropped on D, removing B leaves A, C, D; D
            // is at index 2, giving A, C, B, D. Dropping where there is no item appends the nodes.
            for(i = 0; i < dragItems.Count;i++)
            {
                for(int j = 0; j < lstOrder.Items.Count; j++)
                {
                    if(lstOrder.Items[j].Tag.Equals(dragItems[i]))
                    {
                        lstOrder.Items[j].Remove();
                        break;
                    }
                }
            }

            int dragIdx;
            int index;
            int dropY;
            ListViewItem lvi;
            // e.X and e.Y are screen coordinates; they are converted to list client coordinates,
            // with the X kept in index and the Y in dropY.
            System.Drawing.Point point1 = this.lstOrder.PointToClient (new System.Drawing.Point (e.X, e.Y));
            index   = point1.X;
            dropY = this.lstOrder.PointToClient (new System.Drawing.Point (e.X, e.Y)).Y;
            dragIdx = -1;
            if(this.lstOrder.GetItemAt(index,dropY)!=null)
            {
                dragIdx = this.lstOrder.GetItemAt(index,dropY).Index;
            }
            this.lstOrder.SelectedItems.Clear();
            if(dragIdx == -1)
            {
                for(i = 0; i < dragItems.Count;i++)
                {
                    TreeNode node = (TreeNode)dragItems[i];
                    lvi = lstOrder.Items.Add(node.Text);
                    lvi.Tag = node;
                }
            }
            else
            {
                for(i = 0; i < dragItems.Count;i++)
                {
                    TreeNode node = (TreeNode)dragItems[i];


                    lvi = lstOrder.Items.Insert(dragIdx, node.Text);
                    lvi.Tag = node;
                    // Advancing the insert position keeps several dragged nodes in their drag
                    // order.
                    dragIdx = dragIdx + 1;
                }
            }

            lstOrder.Items[0].Selected = true;
        }

        private void butOK_Click(object sender, System.EventArgs e)
        {
            // Rewrites the caller's list in place in the on-screen order, so the tree control
            // holds the new order as soon as this runs.
            p_selNodes.Clear();
            for(int i = 0; i < lstOrder.Items.Count;i++)
            {
                TreeNode node = (TreeNode)lstOrder.Items[i].Tag;
                p_selNodes.Add(node);
            }
            Close();
        }

        private void butCancel_Click(object sender, System.EventArgs e)
        {
            // Null tells the caller the ordering was cancelled. Pressing Esc also comes here,
            // because butCancel is the form's CancelButton.
            p_selNodes = null;
            Close();
        }
    }
}
