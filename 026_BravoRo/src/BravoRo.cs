using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace BravoRo
{
	/// <summary>
	/// this is an extension to the standard tree that will let the user click and drag themselves through the nodes
	/// it will also let the user mvoe the nodes if the user provides the cues for the interface
	/// </summary>
	public class BravoRo : TriStateTreeView
	{
		/// <summary>
		/// a tempory arraylist holder for use in various places.
		/// </summary>
        private ArrayList p_sel;
		/// <summary>
		/// the tree node that was last being selected
		/// </summary>
        private TreeNode p_lastSelected;
		/// <summary>
		/// variable that will recod the first node hovered over for use with the drag and drops
		/// </summary>
        private TreeNode p_firstMouseDrag;
		/// <summary>
		/// temporary arraylist
		/// </summary>
        private ArrayList temp;
		/// <summary>
		/// records the x coord when the mouse down even happens, use for figuring out dropping
		/// </summary>
        private int p_downX;
		/// <summary>
		/// records the Y cordinate when the mouse when down so the user can drop on the tree
		/// </summary>
        private int p_downY;

        /// <summary>
        /// bool variable that tells us if this is a multi or single selection tree
        /// </summary>
        private bool p_multiSelect;

        private ToolTip tt;//creates the tool tips that appear on hover events for the tree nodes


        /// <summary>
        /// Nodes start with no highlighted selection; HideSelection hides the built-in highlight
        /// while this class paints its own.
        /// </summary>
        public BravoRo()
            : base()
        {
            tt = new ToolTip();
            p_sel = new ArrayList();
            this.HideSelection = true;
            base.OnCreateControl();
        }

        /// <summary>
        /// this function will set the tree back to how it should look.
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();
            showSelectedNodes(p_sel, true);
        }

        /// <summary>
        /// this function handles the callbacks for the select events.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnBeforeSelect(System.Windows.Forms.TreeViewCancelEventArgs e)
        {
            if (e.Node.Nodes.Count > 0)
            {
                return;
            }
            if (e.Node.Tag == null)
            {
                return;
            }
            base.OnBeforeSelect(e);
            // Action Unknown comes from code, such as setting SelectedNode inside
            // showSelectedNodes, so those calls leave the selection list alone.
            if (e.Action != System.Windows.Forms.TreeViewAction.Unknown)//this function gets called when initializiang
            {
                if (p_multiSelect)
                {
                    // Exact comparison: Ctrl+Shift together counts as neither modifier and acts as
                    // a plain click.
                    bool ctrl = (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Control);
                    bool shift = (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift);

                    //we want to prevent the shift command from doing anything until the mouse goes down once.
                    if (p_lastSelected == null)
                    {
                        shift = false;
                    }

                    System.Windows.Forms.TreeNode selNode = e.Node;

                    if (selNode != null)
                    {
                        if (ctrl)
                        {
                            if (p_sel.IndexOf(selNode) == -1)
                            {    // ctrl & not in list
                                p_sel.Add(selNode);
                            }
                            else
                            {
                                // Removing a node with Ctrl clears all colours first;
                                // showSelectedNodes below repaints the ones that remain.
                                clearSelectedNodes();
                                p_sel.Remove(selNode);    // ctrl & in list
                            }
                        }
                        else
                        {
                            if (shift)
                            {
                                if (p_lastSelected != null)
                                {
                                    // Shift range selection adds to the current list and resets
                                    // the anchor to the clicked node.
                                    selectBetween(p_lastSelected, selNode, ref p_sel);
                                }            // shift
                            }
                            else
                            {
                                clearSelectedNodes();
                                p_sel.Clear();
                                p_sel.Add(selNode);//no modifiers
                                p_firstMouseDrag = selNode;
                            }
                        }
                    }
                    // Called on every user selection; it also sets SelectedNode to null, which
                    // raises the select events again with Action Unknown.
                    showSelectedNodes(p_sel, true);
                }
                else
                {
                    clearSelectedNodes();
                    p_sel.Clear();
                    p_sel.Add(e.Node);
                    p_firstMouseDrag = e.Node;
                }
            }
        }

        /// <summary>
        /// this function handles the select events and colors things properly
        /// </summary>
        /// <param name="e"></param>
        protected override void OnAfterSelect(System.Windows.Forms.TreeViewEventArgs e)
        {
            if (e.Node.Nodes.Count > 0)
            {
                return;
            }
            if (e.Node.Tag == null)
            {
                return;
            }
            base.OnAfterSelect(e);
            // The Shift anchor moves only on user selections in multi-select mode.
            if (e.Action != System.Windows.Forms.TreeViewAction.Unknown && p_multiSelect)
            {
                p_lastSelected = e.Node;
            }
        }

        /// <summary>
        /// is recursive functiom that gets called when a drag and drop event happens.
        /// if the user has selected a number of nodes that are parants then make sure that the sub children
        /// nodes go away as well.
        /// </summary>
        /// <param name="oDragNode"></param>
        private bool CanDrag(TreeNode oDragNode)
        {
            bool ret = (null != oDragNode.Tag);
            if (oDragNode.Nodes == null)
                return ret;

            foreach (TreeNode oChildNode in oDragNode.Nodes)
            {
                if (oChildNode.Tag != null)
                {
                    p_sel.Add(oChildNode);
                    if (!ret)
                    {
                        ret = true;
                    }
                }
                // Recurses into every child even after ret is true, so all tagged descendants are
                // added.
                ret = (CanDrag(oChildNode) || ret);
            }
            return ret;
        }

        /// <summary>
        /// handles dragging items to the dropping point
        /// </summary>
        /// <param name="e"></param>
        protected override void OnItemDrag(System.Windows.Forms.ItemDragEventArgs e)
        {
            TreeNode theNode = (TreeNode)e.Item;
            // for that node, retrieve all of the levels/leaf nodes
            bool ok = CanDrag(theNode);
            if (ok)
            {
                // The drag event is raised only when something under the node carries a Tag.
                base.OnItemDrag(e);
            }
        }

        /// <summary>
        /// clears the selected node array for this object
        /// </summary>
        private void clearSelectedNodes()
        {
            if (Nodes.Count > 0)
            {
                this.BeginUpdate();
                this.SuspendLayout();
                TreeNode tnNext = Nodes[0];
                while (tnNext != null)
                {
                    TreeNode currNode = tnNext;
                    clearSelectedNodes(tnNext);
                    tnNext = tnNext.NextNode;
                    // Walks root siblings and stops early if two neighbouring roots have equal
                    // Tags.
                    if (tnNext != null && tnNext.Tag != null && currNode.Tag != null
                        && tnNext.Tag.Equals(currNode.Tag))
                    {
                        break;//there is something strange, but it could be an infinit loop
                    }
                }
                this.ResumeLayout();
                this.EndUpdate();
            }
        }

        /// <summary>
        /// recurses the inputted tree node -- the highlighted nodes are set back to standard colors
        /// </summary>
        /// <param name="tn"></param>
        private void clearSelectedNodes(TreeNode tn)
        {
            if (tn != null)
            {//colors the tree node's back to default colors
                tn.BackColor = this.BackColor;
                tn.ForeColor = this.ForeColor;
                if (tn.Nodes.Count > 0)
                {
                    for (int i = 0; i < tn.Nodes.Count; i++)
                    {
                        clearSelectedNodes(tn.Nodes[i]);
                    }
                }
            }
        }

        /// <summary>
        /// this function high lights the selected nodes that are being selected through the arraylist in the control
        /// </summary>
        /// <param name="theList"></param> theList the arrayList that hodlds the nodes
        /// <param name="clearFirst"></param> clearFirst turns on and off the feature that clears the colors in the box,
        /// set it to true if you want them cleared
        private void showSelectedNodes(ArrayList theList, bool clearFirst)
        {
            this.BeginUpdate();
            this.SuspendLayout();
            // Clearing SelectedNode keeps the built-in highlight from covering the swapped
            // colours.
            this.SelectedNode = null;
            if (clearFirst)
            {
                clearSelectedNodes();
            }
            if (theList != null)
            {
                for (int count = 0; count < theList.Count; count++)
                {
                    TreeNode tnm = (TreeNode)theList[count];
                    // Selected nodes show inverted colours: the back colour takes the control's
                    // fore colour and the other way round.
                    tnm.BackColor = this.ForeColor;
                    tnm.ForeColor = this.BackColor;
                }
            }
            this.ResumeLayout();
            this.EndUpdate();
        }

        /// <summary>
        /// converts the array list into a string using the names of the nodes
        /// </summary>
        /// <returns></returns>
        public string getSelectedNodesString()
        {

            TreeNode tn;
            string ret = "";
            for (int count = 0; count < this.SelectedNodes.Count; count++)
            {
                tn = (TreeNode)this.SelectedNodes[count];
                ret += (tn.Text + '\r');
            }
            return ret;
        }
        /// <summary>
        /// This function selects all the  nodes between these two nodes which are also higlighted
        /// </summary>
        /// <param name="node1"></param> the first node that needs to be selected -- the tree is iterated from node1
        /// <param name="node2"></param> the last node selected -- the iteration goes to into this node finding all the nodes between this node and node 1
        /// <param name="theList"></param> arrayList is the arrayList that the nodes will be stored into 
        private void selectBetween(TreeNode node1, TreeNode node2, ref ArrayList theList)
        {
            TreeNode curr = node1;
            if (node1 == null)
            {
                return;
            }
            if (node2 == null)
            {
                return;
            }
            // Direction comes from tree position, so the walk goes up when node2 lies above node1.
            bool back = isNodeBeforeNode(node2, node1);

            //while the iterator hasn't reached the end yet	
            while (curr != null && curr != node2)
            {
                //if node.selected==false if the node isn't already in this list -- dont want any duplicates
                if (theList.IndexOf(curr) == -1)
                {
                    theList.Add(curr);
                }
                if (back)
                {
                    try
                    {
                        curr = curr.PrevVisibleNode;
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
                        curr = curr.NextVisibleNode;
                    }
                    catch
                    {
                        break;
                    }
                }
            }
            if (curr != null && theList.IndexOf(curr) == -1)
            {
                theList.Add(curr);
            }
            p_lastSelected = node2;
        }

        /// <summary>
        /// Compares index paths from the root; for paths [0,2] and [0,3,1] the second index 2 &lt;
        /// 3 gives true. When one path is a prefix of the other, the shorter one, the ancestor,
        /// comes first; equal paths give false.
        /// </summary>
        private bool isNodeBeforeNode(TreeNode node1, TreeNode node2)
        {
            ArrayList al1 = new ArrayList();
            ArrayList al2 = new ArrayList();

            al1.Insert(0, node1.Index);
            TreeNode tempNode = node1.Parent;
            while (tempNode != null)
            {
                al1.Insert(0, tempNode.Index);
                tempNode = tempNode.Parent;
            }
            al2.Insert(0, node2.Index);
            tempNode = node2.Parent;
            while (tempNode != null)
            {
                al2.Insert(0, tempNode.Index);
                tempNode = tempNode.Parent;
            }
            int i;
            int j;
            if (al1.Count < al2.Count)
            {
                j = al1.Count;
            }
            else
            {
                j = al2.Count;
            }
            //iterate through the indexes from top level to lower level
            for (i = 0; i < j; i++)
            {
                if ((int)al1[i] < (int)al2[i])
                {
                    return true;
                }
                else if ((int)al1[i] > (int)al2[i])
                {
                    return false;
                }
            }
            //if the parents are the same then move down
            if (al1.Count < al2.Count)
            {
                return true;
            }
            else
            {
                return false;
            }


        }

		/// <summary>
		/// bool variable that will turn on and off the strange key drag events
		/// </summary>
        public bool multiSelect
        {
            get { return p_multiSelect; }
            set { p_multiSelect = value; }
        }

		/// <summary>
		/// this is the array list property, again it is the array list for the selected nodes
		/// </summary>
		
		public ArrayList SelectedNodes
        {
            // With multi-select off, reading this trims the list to its first node and repaints,
            // so a read changes state.
            get
            {//the get property will make sure that there is only one selected node if that is all that is wanted
                if (!p_multiSelect)
                {
                    if ((p_sel.Count > 0))
                    {
                        TreeNode tn = (TreeNode)p_sel[0];
                        p_sel.Clear();
                        p_sel.Add(tn);
                        this.showSelectedNodes(p_sel, true);
                    }
                    return p_sel;
                }
                else
                {
                    return p_sel;
                }
            }
            set
            {
                // The caller's list is kept by reference, so later changes to it affect this
                // control's selection.
                p_sel = value;
                if (p_multiSelect)
                {
                    this.showSelectedNodes(p_sel, true);
                }
                else
                {
                    clearSelectedNodes();
                    if ((p_sel.Count > 0))
                    {
                        TreeNode tn = (TreeNode)p_sel[0];
                        this.SelectedNode = tn;
                        tn.BackColor = this.ForeColor;
                        tn.ForeColor = this.BackColor;
                    }
                }
            }
        }

        /// <summary>
        /// Public method to clearSelections.
        /// </summary>
        public void clearSelections()
        {
            clearSelectedNodes();

            p_sel.Clear();
        }
	}
}
