using System.Windows.Forms;

namespace IADimensionTree
{
    public partial class IADimensionTree
    {
        /// <summary>
        /// The tag of a node in the member tree: the tree node it is on.
        /// </summary>
        public class IANode
        {
            public TreeNode theNode;
        }

        /// <summary>The tag of a measure group node, which groups the measures under it.</summary>
        public class IAMeasureGroupNode : IANode
        {
        }

        /// <summary>The tag of a display folder node, under a measure group.</summary>
        public class IADisplayFolderNode : IANode
        {
        }
    }
}
