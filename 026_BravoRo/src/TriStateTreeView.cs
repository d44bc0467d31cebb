/*
 * Provides a tree view that draws and toggles three-state checkboxes itself instead of using the
 * built-in CheckBoxes option, which the designer hides along with StateImageList. When the handle
 * is created it builds a fresh state image list. A click on a node's state image, or Space on the
 * selected node, routes through OnCustomCheck, which raises BeforeCheck, lets the node update
 * itself and its relatives, then raises AfterCheck. Two properties walk the tree to report leaf
 * nodes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace BravoRo
{
	public class TriStateTreeViewDesigner : System.Windows.Forms.Design.ControlDesigner
	{
		protected override void PreFilterProperties(IDictionary properties)
		{
			// Removing these keeps them out of the designer's property grid, so the native
			// checkboxes and the state images can't be set there.
			properties.Remove("CheckBoxes");
			properties.Remove("StateImageList");
		}
	}

    [Designer(typeof(TriStateTreeViewDesigner))]
	public class TriStateTreeView : TreeView
	{
		private bool stateupdated;
		private List<TriStateTreeNode> checkedLeafNodes=new List<TriStateTreeNode>();
		private List<TriStateTreeNode> leafNodes = new List<TriStateTreeNode>();

		/// <summary>
		/// Adds three images in the order unchecked, checked, mixed, so each lands at the index
		/// equal to its CheckState value. Uses visual-style checkbox parts when supported,
		/// otherwise ControlPaint's mixed checkbox drawn as Normal, Checked and Pushed.
		/// </summary>
		protected virtual void CreateStateImages()
		{
			VisualStyleRenderer renderer = null;
			if (VisualStyleRenderer.IsSupported)
				renderer = new VisualStyleRenderer(VisualStyleElement.Button.CheckBox.UncheckedNormal);

			// Sized from the image list, so StateImageList must already be assigned, as
			// OnHandleCreated does.
			Rectangle bounds = new Rectangle(0, 0, StateImageList.ImageSize.Width, StateImageList.ImageSize.Height);

			Bitmap bitmap = new Bitmap(StateImageList.ImageSize.Width, StateImageList.ImageSize.Height);
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				if (renderer == null)
					ControlPaint.DrawMixedCheckBox(g, bounds, ButtonState.Normal);
				else
				{
					renderer.SetParameters(VisualStyleElement.Button.CheckBox.UncheckedNormal);
					renderer.DrawBackground(g, bounds);
				}
				// The same bitmap is drawn over for each state, and the image list keeps the image
				// it is given, not a copy: so each state goes in as a bitmap of its own.
				StateImageList.Images.Add((Bitmap)bitmap.Clone(), Color.Transparent);

				if (renderer == null)
					ControlPaint.DrawMixedCheckBox(g, bounds, ButtonState.Checked);
				else
				{
					renderer.SetParameters(VisualStyleElement.Button.CheckBox.CheckedNormal);
					renderer.DrawBackground(g, bounds);
				}
				StateImageList.Images.Add((Bitmap)bitmap.Clone(), Color.Transparent);

				if (renderer == null)
					ControlPaint.DrawMixedCheckBox(g, bounds, ButtonState.Pushed);
				else
				{
					renderer.SetParameters(VisualStyleElement.Button.CheckBox.MixedNormal);
					renderer.DrawBackground(g, bounds);
				}
				StateImageList.Images.Add((Bitmap)bitmap.Clone(), Color.Transparent);
			}
		}

		private void getSelectedLeaves(TriStateTreeNode node)
		{
			foreach (TreeNode n in node.Nodes)
			{
				// Child nodes that are not TriStateTreeNode are skipped along with their subtrees,
				// though the properties below cast top-level nodes directly.
				TriStateTreeNode ctn = n as TriStateTreeNode;
				if (ctn!=null)
				{
					if (n.Nodes.Count > 0)
						getSelectedLeaves(ctn);
					else
					{
						if(ctn.CheckState==CheckState.Checked)
						  checkedLeafNodes.Add(ctn);
					}
				}
			}
		}

		private void getLeaves(TriStateTreeNode node)
		{
			foreach (TreeNode n in node.Nodes)
			{
				TriStateTreeNode ctn = n as TriStateTreeNode;
				if (ctn != null)
				{
					if (n.Nodes.Count > 0)
						getLeaves(ctn);
					else
					{						
						  leafNodes.Add(ctn);
					}
				}
			}
		}

		/// <summary>
		/// The same list instance is cleared and refilled on each read, so a list kept from an
		/// earlier read changes too.
		/// </summary>
		public List<TriStateTreeNode> CheckedLeafNodes
		{
			get {
				checkedLeafNodes.Clear();
				foreach (TreeNode node in Nodes)
					getSelectedLeaves((TriStateTreeNode)node);
				return checkedLeafNodes;
			}
		}

		public List<TriStateTreeNode> AllLeafNodes
		{
			get
			{
				leafNodes.Clear();
				foreach (TreeNode node in Nodes)
					getLeaves((TriStateTreeNode)node);
				return leafNodes;
			}
		}

		public void SetNodeState(TriStateTreeNode node, CheckState state)
		{
			 
			// The node is first set to the opposite of the target and UpdateState then toggles it
			// back, so Checked ends Checked while Unchecked and Indeterminate both end Unchecked,
			// with children and ancestors updated; no BeforeCheck or AfterCheck event is raised.
			if ( state== CheckState.Unchecked ||
				state == CheckState.Indeterminate)
			{
				 
				 node.CheckState = CheckState.Checked;
			}
			else
			{
				 
				node.CheckState = CheckState.Unchecked;
			}
			TreeViewCancelEventArgs e = new TreeViewCancelEventArgs(node,false,TreeViewAction.Unknown);
			if (node != null)
			 (( IStateTreeNode)node).UpdateState(e);

		}

		// Create state images
		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);

			// A new list on every handle creation means the images are rebuilt whenever the handle
			// is recreated.
			StateImageList = new ImageList();
			CreateStateImages();
		}

		// Implement traditional tri-state checkbox behavior
		protected virtual void OnCustomCheck(TreeNode node, TreeViewAction action)
		{
			TreeViewCancelEventArgs e = new TreeViewCancelEventArgs(node, false, action);
			// A handler that sets Cancel stops the toggle before any state changes.
			OnBeforeCheck(e);

			if (e.Cancel)
				return;

			// Nodes not implementing IStateTreeNode still raise both events but keep their state.
			if (node is IStateTreeNode)
				((IStateTreeNode)node).UpdateState(e);

			// Raise AfterCheck event
			OnAfterCheck(new TreeViewEventArgs(node, action));
		}

		// Toggle node checkbox state

        protected override void OnMouseDown(MouseEventArgs e)
        {
            TreeViewHitTestInfo info = HitTest(e.X, e.Y);
            // The hit-test location enum is compared by name; only clicks on the state image
            // toggle, and the base handler still runs afterwards.
            if (info.Node != null &&
                info.Location.ToString() == "StateImage")
            {
                OnCustomCheck(info.Node, TreeViewAction.ByMouse);
            }
            base.OnMouseDown(e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space)
            {
                // Space is marked handled even when nothing toggles, for example with no node
                // selected.
                if (StateImageList != null && SelectedNode != null)
                    OnCustomCheck(SelectedNode, TreeViewAction.ByKeyboard);
                e.Handled = true;
            }
            base.OnKeyDown(e);
        }
	}
}
