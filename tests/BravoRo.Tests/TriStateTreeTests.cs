using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace BravoRo.Tests
{
    public class TriStateTreeTests
    {
        private class KeyedTree : TriStateTreeView
        {
            public void PressSpace() { OnKeyDown(new KeyEventArgs(Keys.Space)); }
        }

        private static TriStateTreeNode Branch(string name, params string[] leaves)
        {
            TriStateTreeNode node = new TriStateTreeNode(name);
            foreach (string leaf in leaves)
                node.Nodes.Add(new TriStateTreeNode(leaf));
            return node;
        }

        [Fact]
        public void CheckingANodeSetsItsChildrenAndItsParentsState()
        {
            using (Form form = new Form())
            {
                KeyedTree tree = new KeyedTree();
                form.Controls.Add(tree);
                TriStateTreeNode root = new TriStateTreeNode("All");
                TriStateTreeNode north = Branch("North", "Leeds", "York");
                TriStateTreeNode south = Branch("South", "Bath", "Kent");
                root.Nodes.Add(north);
                root.Nodes.Add(south);
                tree.Nodes.Add(root);
                form.Show();

                tree.SetNodeState(north, CheckState.Checked);
                Assert.True(((TriStateTreeNode)north.Nodes[0]).Checked);
                Assert.Equal(CheckState.Checked, ((TriStateTreeNode)north.Nodes[1]).CheckState);
                Assert.Equal(CheckState.Indeterminate, root.CheckState);
                Assert.Equal(2, tree.CheckedLeafNodes.Count);

                tree.SelectedNode = south;
                tree.PressSpace();
                Assert.Equal(CheckState.Checked, ((TriStateTreeNode)south.Nodes[1]).CheckState);
                Assert.Equal(CheckState.Checked, root.CheckState);
                Assert.Equal(4, tree.CheckedLeafNodes.Count);

                tree.SetNodeState(root, CheckState.Unchecked);
                Assert.Empty(tree.CheckedLeafNodes);
                Assert.Equal(4, tree.AllLeafNodes.Count);
            }
        }

        [Fact]
        public void TheThreeCheckStatesHaveTheirOwnPictures()
        {
            using (Form form = new Form())
            {
                TriStateTreeView tree = new TriStateTreeView();
                form.Controls.Add(tree);
                form.Show();
                string[] pictures = tree.StateImageList.Images.Cast<Image>().Select(i => new Bitmap(i)).Select(b =>
                    string.Join(",", Enumerable.Range(0, b.Width * b.Height).Select(k => b.GetPixel(k % b.Width, k / b.Width).ToArgb()))).ToArray();
                Assert.Equal(3, pictures.Distinct().Count());
            }
        }

        [Fact]
        public void SelectedNodesAreListedByName()
        {
            using (Form form = new Form())
            {
                BravoRo tree = new BravoRo();
                form.Controls.Add(tree);
                TriStateTreeNode leeds = new TriStateTreeNode("Leeds") { Tag = "[City].[Leeds]" };
                TriStateTreeNode york = new TriStateTreeNode("York") { Tag = "[City].[York]" };
                tree.Nodes.Add(leeds);
                tree.Nodes.Add(york);
                form.Show();

                tree.multiSelect = true;
                tree.SelectedNodes = new System.Collections.ArrayList { leeds, york };
                Assert.Equal("Leeds\rYork\r", tree.getSelectedNodesString());

                tree.multiSelect = false;
                Assert.Equal("Leeds\r", tree.getSelectedNodesString());
                tree.clearSelections();
                Assert.Equal("", tree.getSelectedNodesString());
            }
        }
    }
}
