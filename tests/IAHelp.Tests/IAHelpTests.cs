using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace IAHelp.Tests
{
    public class IAHelpTests
    {
        [Fact]
        public void TheMessageShowsAsLinesAtThePlaceGiven()
        {
            new IAHelp().showHelp(120, 80, "Pick a member.\nDouble-click to drill down.\nRight-click for options.");

            Form popup = Application.OpenForms.Cast<Form>().Last();
            Label label = popup.Controls.OfType<Label>().Single();
            Assert.Equal(120, popup.Left);
            Assert.Equal(80, popup.Top);
            Assert.Equal(FormBorderStyle.None, popup.FormBorderStyle);
            Assert.StartsWith("Pick a member.\n", label.Text);
            // The label's inside has room for all three lines.
            using (Graphics g = label.CreateGraphics())
                Assert.True(label.ClientSize.Height >= 3 * g.MeasureString("Pick a member.", label.Font).Height, label.ClientSize.Height + " for font " + label.Font.Height);
            Assert.Equal(label.Width + 6, popup.Width);

            // The popup closes itself once another window takes the focus.
            using (Form other = new Form())
            {
                other.Show();
                other.Activate();
                other.Focus();
                Application.DoEvents();
                Assert.True(popup.IsDisposed);
            }
        }
    }
}
