/*
 * Declares the single hook a node uses to change its check state.
 */
using System.Windows.Forms;

namespace BravoRo
{
	public interface IStateTreeNode
	{
		void UpdateState(TreeViewCancelEventArgs e);
	}
}
