/*
 * Gives a tree node a three-way check state whose value doubles as its state-image index. A toggle
 * cycles the node's own state, pushes that state down to every descendant, then recomputes each
 * ancestor from the count of checked descendants beneath it. Every child and parent reached this
 * way is cast to TriStateTreeNode, so a tree mixing in plain TreeNode objects throws.
 */
using System;
using System.Windows.Forms;

namespace BravoRo
{
	public class TriStateTreeNode : TreeNode, IStateTreeNode
	{
		private CheckState _checkState;
		private bool dontUpdateState;

		public TriStateTreeNode(string text) : base(text)
		{
		}

        /// <summary>
        /// Constructor with params such as key and text.
        /// </summary>
        public TriStateTreeNode(string key, string text) 
            : base (CustomizeText(text))
        {
            Name = key;
        }

		public bool Checked
		{
			// Indeterminate reads as true here, and the setter below leaves StateImageIndex
			// untouched.
			get { return _checkState != CheckState.Unchecked; }
			set { _checkState = value ? CheckState.Checked : CheckState.Unchecked; }
		}

		public virtual CheckState CheckState
		{
			get { return _checkState; }
			set
			{
				_checkState = value;
				// CheckState values 0, 1 and 2 pick the unchecked, checked and mixed images that
				// TriStateTreeView adds in that order.
				StateImageIndex = (int)value;
			}
		}

		 void IStateTreeNode.UpdateState(TreeViewCancelEventArgs e)
		{
			// Checked and Indeterminate both go to Unchecked; only Unchecked goes to Checked.
			switch ( CheckState)
			{
				case CheckState.Checked:CheckState
					= CheckState.Unchecked;
					break;
				case CheckState.Indeterminate:
					CheckState = CheckState.Unchecked;
					break;
				case CheckState.Unchecked:
					CheckState =  CheckState.Checked;
					break;
			}
			SetChildNodeState(this, CheckState);
			SetParentNodeState(this);
			dontUpdateState = false;
		}

		internal void SetChildNodeState(TriStateTreeNode node, CheckState state)
		{
			if (node.Nodes.Count > 0)
			{
				TreeNodeCollection nodes = node.Nodes;
				foreach (TreeNode n in nodes)
				{
					// Grandchildren are set before their parent, all to the same state.
					if (n.Nodes.Count > 0)
						SetChildNodeState((TriStateTreeNode)n, state);
					((TriStateTreeNode)n).CheckState = state;
				}
			}
		}

		internal void SetParentNodeState(TriStateTreeNode node)
		{
			int nodecount, checkedcount;
			TriStateTreeNode parent = (TriStateTreeNode)node.Parent;

			if (parent != null)
			{
				checkedcount = getCheckedNodeCount(parent);
				// GetNodeCount(true) counts every descendant, inner nodes included, matching
				// getCheckedNodeCount. Example: parent P with children A and B, each holding one
				// leaf; checking A's leaf makes A Checked (1 of 1), then P sees 2 of 4 and becomes
				// Indeterminate.
				nodecount = parent.GetNodeCount(true);

				if (checkedcount == 0)
					parent.CheckState = CheckState.Unchecked;
				else if (checkedcount == nodecount)
					parent.CheckState = CheckState.Checked;
				else if (checkedcount < nodecount)
					parent.CheckState = CheckState.Indeterminate;

				if (parent.Parent != null)
					SetParentNodeState(parent);
			}
		}

		private int getCheckedNodeCount(TreeNode node)
		{
			TreeNodeCollection nodes = node.Nodes;
			int count = 0;
			foreach (TreeNode n in node.Nodes)
			{
				if (n.Nodes.Count > 0)
					count += getCheckedNodeCount(n);
				if (((TriStateTreeNode)n).CheckState == CheckState.Checked)
					count++;
			}
			return count;
		}

        /// <summary>
        /// Customize text
        /// </summary>
        private static String CustomizeText(string strText)
        {
            // Compared upper-cased, so any casing of the word is replaced; a null text throws
            // here.
            if (strText.ToUpper().Equals("MEASURES"))
            {
                strText = "Value";
            }

            return strText;
        }
	}
}
