/*
 * Shows a message in a borderless, always-on-top popup at the given screen position, sized to fit
 * the text, with a darker panel offset behind it like a shadow. The popup closes itself when it
 * loses focus.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
namespace IAHelp
{
    public class IAHelp
    {
        public IAHelp()
        {
        }

        public void showHelp(int x, int y, string msg)
        {

            Form f = new Form();
            f.StartPosition = FormStartPosition.Manual;
            f.Left = x;
            f.Top = y;
            f.FormBorderStyle = FormBorderStyle.None;
            // The back color matches the transparency key, so the form itself is invisible and
            // only the label and panel show.
            f.TransparencyKey = Color.FromArgb(123, 12, 1);
            f.BackColor = Color.FromArgb(123, 12, 1);
            f.TopMost = true;
            f.LostFocus += new EventHandler(f_LostFocus);

            Label l;

            Panel p = new Panel();
            p.BorderStyle = BorderStyle.None;
            p.BackColor = Color.FromKnownColor(KnownColor.ControlDark);
            // The panel sits 5 pixels right and down from the label, behind it, so its darker edge
            // shows as a shadow.
            p.Top = 5;
            p.Left = 5;


            l = new Label();

            l.Top = 0;
            l.Left = 0;
            l.BorderStyle = BorderStyle.FixedSingle;
            l.Text = msg;
            l.Parent = f;
            l.Visible = true;
            l.BackColor = Color.FromKnownColor(KnownColor.Info);
            string s = msg;
            int lines;
            string[] sep;
            float w = 0;
            float h = 0;
            int i;
            Graphics g;
            char[] cs = { '\n' };
            sep = s.Split(cs);
            // The line count is one more than the number of '\n' characters; "a\nb" gives 2.
            lines = sep.GetUpperBound(0) + 1;

            string ligne;
            g = l.CreateGraphics();
            w = 0;
            h = 0;
            for (i = 0; i < lines; i++)
            {
                // The added dot makes each measured width one character wider.
                ligne = sep[i] + ".";
                if (g.MeasureString(ligne, l.Font).Width > w)  w = g.MeasureString(ligne, l.Font).Width;
                h += g.MeasureString(ligne, l.Font).Height;
            }

            l.Width = Convert.ToInt32(w + 1);
            // Two pixels more for the label's single border, or the last line has no room and is not drawn.
            l.Height = Convert.ToInt32(h + 3);
            p.Width = l.Width;
            p.Height = l.Height;
            p.Visible = true;
            p.Parent = f;
            l.BringToFront();


            // Six extra pixels leave room for the panel's 5-pixel offset.
            f.Width = l.Width + 6;
            f.Height = l.Height + 6;


            f.Show();
            f.Focus();
        }

        /// <summary>
        /// Closing a form opened with Show also disposes it, so each showHelp call builds a new
        /// popup.
        /// </summary>
        private void f_LostFocus(Object sender, EventArgs e)
        {
            Form f = (Form) sender;
            f.Close();
        }
    }
}
