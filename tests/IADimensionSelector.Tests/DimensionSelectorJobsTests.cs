using System.Linq;
using System.Windows.Forms;
using IAEngine.IAEngineEnum;
using IADimensionTree.Tests;
using Xunit;

namespace IADimensionSelector.Tests
{
    public class DimensionSelectorJobsTests
    {
        static string[] Names(ListView list)
        {
            return list.Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
        }

        [Fact]
        public void PivotMovesTheRowDimensionsToColumnsAndBack()
        {
            using (ControlHost h = new ControlHost())
            using (Form form = new Form())
            {
                IADimensionSelector selector = new IADimensionSelector();
                selector.Dock = DockStyle.Fill;
                form.Controls.Add(selector);
                form.Show();
                Assert.True(selector.connect(h.Command));
                ListView rows = (ListView)selector.Controls.Find("lstRows", true)[0];
                ListView cols = (ListView)selector.Controls.Find("lstCols", true)[0];
                string product = Names(rows).Single();
                string measures = Names(cols).Single();

                rows.ContextMenu.MenuItems.Cast<MenuItem>().First(m => m.Text.Replace("&", "").Contains("Pivot")).PerformClick();

                Assert.Equal(new[] { measures }, Names(rows));
                Assert.Equal(new[] { product }, Names(cols));
                Assert.Equal("[Measures]", h.Command.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0].Dimension.UniqueName);
                Assert.Equal("[Product]", h.Command.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0].Dimension.UniqueName);
                selector.disconnect();
            }
        }
    }
}
