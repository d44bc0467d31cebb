using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using Xunit;

namespace IADimensionTree.Tests
{
    public class DimensionTreeJobsTests : IDisposable
    {
        readonly ControlHost h = new ControlHost();
        readonly Form form = new Form();
        readonly IADimensionTree tree = new IADimensionTree();
        readonly IATreeView.IATreeView trv;

        public DimensionTreeJobsTests()
        {
            form.Controls.Add(tree);
            tree.Dock = DockStyle.Fill;
            tree.allowMultiSelect = true;
            form.Show();
            Assert.True(tree.connect(h.Command.Axes[IAAxisConstants.AXIS_ROWS], h.Rows.Name));
            trv = ControlHost.Find<IATreeView.IATreeView>(tree);
        }

        public void Dispose()
        {
            form.Close();
            h.Dispose();
        }

        TreeNode Node(params string[] path)
        {
            TreeNodeCollection nodes = trv.Nodes;
            TreeNode n = null;
            foreach (string text in path)
            {
                n = nodes.Cast<TreeNode>().First(x => x.Text == text);
                n.Expand();
                nodes = n.Nodes;
            }
            return n;
        }

        // Selects the nodes and clicks the context-menu item as the user does.
        void Menu(string item, params TreeNode[] selected)
        {
            trv.SelectedNodes = new ArrayList(selected);
            typeof(ContextMenu).GetMethod("OnPopup", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(trv.ContextMenu, new object[] { EventArgs.Empty });
            Find(trv.ContextMenu.MenuItems, item).PerformClick();
        }

        static MenuItem Find(Menu.MenuItemCollection items, string text)
        {
            foreach (MenuItem m in items)
            {
                if (m.Text == text) return m;
                MenuItem sub = Find(m.MenuItems, text);
                if (sub != null) return sub;
            }
            return null;
        }

        // The rows of the grid that the command returns once executed.
        string[] AxisMembers()
        {
            Assert.True(h.Command.Execute(), h.Command.MDXString);
            IAResultCoordinates rows = h.Command.Result.ResultAxes[IAAxisConstants.AXIS_ROWS].ResultCoordinates;
            return Enumerable.Range(0, rows.Count).Select(i => rows[i].Tuple[0].UniqueName).ToArray();
        }

        [Fact]
        public void SelectedMemberChildrenGoOnTheAxis()
        {
            Menu("Children of Bikes", Node("All Product", "Bikes"));
            Assert.Equal(new[] { "[Product].[Bikes].[Road]", "[Product].[Bikes].[Mountain]" }, AxisMembers());
        }

        // A page size of 0 under the key the tree reads (spelt as it does) turns paging off.
        [Fact]
        public void APagingSizeOfNoneListsEveryMember()
        {
            Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\BridaTix\\Excel Edition\\4.0");
            object old = key.GetValue("treePagingSize");
            key.SetValue("treePagingSize", 0);
            IADimensionTree unpaged;
            try { unpaged = new IADimensionTree(); }
            finally { if (old == null) key.DeleteValue("treePagingSize", false); else key.SetValue("treePagingSize", old); }
            form.Controls.Add(unpaged);
            Assert.True(unpaged.connect(h.Command.Axes[IAAxisConstants.AXIS_ROWS], h.Rows.Name));
            TreeNode all = ControlHost.Find<IATreeView.IATreeView>(unpaged).Nodes.Cast<TreeNode>().Single();
            Assert.Equal("All Product", all.Text);
            all.Expand();
            Assert.Equal(new[] { "Bikes", "Parts" }, all.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray());
        }

        [Fact]
        public void MdxEnteredInTheEditorBecomesTheRule()
        {
            ControlHost.OnDialog<frmMDX>(d =>
            {
                d.talteTo1.theMDX = "{[Product].[Parts].Children}";
                ControlHost.Click(d, "OK");
            });
            Menu("MDX Selection", Node("All Product", "Parts"));
            Assert.Equal(new[] { "[Product].[Parts].[Chain]" }, AxisMembers());
        }

        [Fact]
        public void FunctionsAreListedByCategoryAndDropWithTheirParameters()
        {
            string[] categories = null;
            string text = null;
            ControlHost.OnDialog<frmMDX>(d =>
            {
                TreeView functions = (TreeView)d.Controls.Find("trvFunctions", true)[0];
                categories = functions.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray();
                d.talteTo1.theMDX = "";
                ControlHost.Drag(d.talteTo1, "trvFunctions", functions.Nodes.Cast<TreeNode>().First(n => n.Text == "Set").Nodes.Cast<TreeNode>().First(n => n.Text == "TOPCOUNT"), 0);
                text = d.talteTo1.theMDX;
                ControlHost.Click(d, "Cancel");
            });
            Menu("MDX Selection", Node("All Product", "Parts"));
            Assert.Empty(ControlHost.Messages);
            Assert.Equal(new[] { "Set", "Member", "Dimension", "Hierarchy", "Level", "String", "Numeric", "Logical" }, categories);
            Assert.Equal(" TOPCOUNT(Set, Count[, Numeric_Expression]) ", text);
        }

        [Fact]
        public void NewCalculationIsMadeThroughTheCalculatedMemberDialog()
        {
            ControlHost.OnDialog<frmCalcMem>(d =>
            {
                d.Controls.Find("edtName", true)[0].Text = "Cycles";
                ControlHost.Click(d, "OK");
            });
            Menu("New Calculation", Node("All Product", "Bikes", "Road"), Node("All Product", "Bikes", "Mountain"));
            Assert.Empty(ControlHost.Messages);
            IACalcMember made = h.Session.CalcMembers["Cycles"];
            Assert.True(made != null, string.Join(",", Enumerable.Range(0, h.Session.CalcMembers.Count).Select(i => h.Session.CalcMembers[i].Name + "/" + h.Session.CalcMembers[i].Caption)) + string.Join(",", ControlHost.Messages));
            Assert.Equal("SUM({[Product].[Bikes].[Road],[Product].[Bikes].[Mountain]})", made.ExpressionString);
            Assert.Null(h.Session.CalcMembers["New Calculation 1"]);
            Assert.Equal("Cycles", Node("Calculations").Nodes[0].Text);
        }

        [Fact]
        public void ACalculationKeepsItsFormulaWhenAnEditIsRefused()
        {
            ControlHost.OnDialog<frmCalcMem>(d =>
            {
                d.Controls.Find("edtName", true)[0].Text = "Cycles";
                ControlHost.Click(d, "OK");
            });
            Menu("New Calculation", Node("All Product", "Bikes", "Road"), Node("All Product", "Bikes", "Mountain"));
            ControlHost.OnDialog<frmCalcMem>(d =>
            {
                ControlHost.Find<TalteTo.TalteTo>(d).theMDX = "SUM({[Product].[Bikes].[Road],";
                ControlHost.Click(d, "OK");
                ControlHost.Click(d, "Cancel");
            });
            Menu("Edit", Node("Calculations").Nodes[0]);
            Assert.Contains(ControlHost.Messages, m => m.Contains("Unable to create Calculated Member"));
            IACalcMember kept = h.Session.CalcMembers["Cycles"];
            Assert.NotNull(kept);
            Assert.Equal("SUM({[Product].[Bikes].[Road],[Product].[Bikes].[Mountain]})", kept.ExpressionString);
        }

        [Fact]
        public void NamedSetIsMadeFromTheSelectionAndEditedThroughTheNamedSetDialog()
        {
            ControlHost.OnDialog<frmInput>(d =>
            {
                d.Controls.OfType<TextBox>().Single().Text = "Some";
                ControlHost.Click(d, "OK");
            });
            Menu("New Named Set", Node("All Product", "Bikes"));
            TreeNode setNode = trv.Nodes.Cast<TreeNode>().Single(n => n.Tag is IANamedSet);
            Assert.Equal("Some", setNode.Text);
            Assert.Empty(ControlHost.Messages);

            ControlHost.OnDialog<frmNamedSet>(d =>
            {
                d.Controls.Find("edtSetName", true)[0].Text = "Cycles";
                TalteTo.TalteTo editor = ControlHost.Find<TalteTo.TalteTo>(d);
                editor.theMDX = "{.Children}";
                TreeNode product = ((TreeView)d.Controls.Find("trvCube", true)[0]).Nodes[0].Nodes.Cast<TreeNode>().Single();
                Assert.Equal("Product", product.Text);
                TreeNode all = product.Nodes[0].Nodes[0].Nodes[0];
                all.Expand();
                ControlHost.Drag(editor, "trvCube", all.Nodes.Cast<TreeNode>().First(n => n.Text == "Bikes"), 1);
                ControlHost.Click(d, "OK");
            });
            Menu("Edit", setNode);
            Assert.Empty(ControlHost.Messages);
            IANamedSet set = h.Session.NamedSets["Cycles"];
            Assert.Equal("{[Product].[Bikes].Children}", set.ExpressionString);
            Assert.Same(set, setNode.Tag);
            Assert.Null(h.Session.NamedSets["Some"]);
        }
    }
}
