using System.Collections;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace IATreeView.Tests
{
    public class IATreeViewTests
    {
        [Fact]
        public void ChosenNodesAreShownSelectedAndListedInOrder()
        {
            using (Form form = new Form())
            {
                IATreeView tree = new IATreeView();
                form.Controls.Add(tree);
                tree.Nodes.Add("North").Nodes.AddRange(new[] { new TreeNode("Leeds"), new TreeNode("York") });
                tree.Nodes.Add("South");
                tree.ExpandAll();
                tree.multiSelect = true;
                form.Show();

                TreeNode york = tree.Nodes[0].Nodes[1], south = tree.Nodes[1];
                tree.SelectedNodes = new ArrayList { york, south };
                Assert.Equal("York\rSouth\r", tree.getSelectedNodesString());
                Assert.Same(south, tree.getLastSelected());
                // A selected node is drawn with the tree's colours swapped.
                Assert.Equal(tree.ForeColor, york.BackColor);
                Assert.Equal(tree.BackColor, tree.Nodes[0].Nodes[0].BackColor);

                tree.clearSelections();
                Assert.Equal("", tree.getSelectedNodesString());
                Assert.Null(tree.getLastSelected());
            }
        }

        [Fact]
        public void TheOrderButtonOpensTheDialogOverTheSelection()
        {
            using (Form form = new Form())
            {
                IATreeView tree = new IATreeView();
                form.Controls.Add(tree);
                tree.Nodes.AddRange(new[] { new TreeNode("2023"), new TreeNode("2024") });
                tree.multiSelect = true;
                form.Show();
                tree.SelectedNodes = new ArrayList { tree.Nodes[1], tree.Nodes[0] };

                string[] listed = null;
                Timer timer = new Timer { Interval = 50 };
                timer.Tick += delegate
                {
                    frmOrder order = Application.OpenForms.OfType<frmOrder>().FirstOrDefault();
                    if (order == null) return;
                    timer.Stop();
                    Assert.NotNull(order.Icon);
                    listed = order.Controls.OfType<ListView>().Single().Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
                    order.Controls.OfType<Button>().Single(b => b.Name == "butOK").PerformClick();
                };
                timer.Start();
                tree.Controls.OfType<Button>().Single().PerformClick();

                Assert.Equal(new[] { "2024", "2023" }, listed);
                Assert.Equal("2024\r2023\r", tree.getSelectedNodesString());
            }
        }

        [Fact]
        public void CancellingTheOrderDialogHandsBackNoList()
        {
            using (frmOrder order = new frmOrder())
            {
                order.selectedNodesList = new ArrayList { new TreeNode("2024") };
                order.Show();
                order.Controls.OfType<Button>().Single(b => b.Name == "butCancel").PerformClick();
                Assert.Null(order.selectedNodesList);
            }
        }
    }
}
