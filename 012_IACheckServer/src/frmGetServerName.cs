using System;
using System.Windows.Forms;
using ValmeVex.Utility;

namespace IACheckServer
{
    /// <summary>
    /// Asks for the name of the server that runs forService. theServerName holds the typed name
    /// after OK, and "" after Cancel or when the window is closed.
    /// </summary>
    public class frmGetServerName : Form
    {
        public string forService = "";
        public string theServerName = "";
        private Label lblServer;
        public TextBox edtServerName;
        private Button butOK;
        private Button butCancel;

        public frmGetServerName()
        {
            lblServer = new Label();
            edtServerName = new TextBox();
            butOK = new Button();
            butCancel = new Button();
            lblServer.SetBounds(12, 12, 360, 20);
            edtServerName.SetBounds(12, 36, 360, 20);
            butOK.SetBounds(216, 68, 75, 24);
            butCancel.SetBounds(297, 68, 75, 24);
            butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "&OK");
            butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "&Cancel");
            butOK.Click += new EventHandler(butOK_Click);
            butCancel.Click += new EventHandler(butCancel_Click);
            AcceptButton = butOK;
            CancelButton = butCancel;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new System.Drawing.Size(384, 104);
            Name = "frmGetServerName";
            Controls.AddRange(new Control[] { lblServer, edtServerName, butOK, butCancel });
            Load += new EventHandler(frmGetServerName_Load);
        }

        private void frmGetServerName_Load(object sender, EventArgs e)
        {
            Text = TerminologyManager._MSG_(TerminologyManager.TextType.FORMCAPTION, "Server Required");
            lblServer.Text = string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Name of the server running the {0}:"), forService);
            theServerName = "";
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            theServerName = edtServerName.Text.Trim();
            Close();
        }

        private void butCancel_Click(object sender, EventArgs e)
        {
            theServerName = "";
            Close();
        }
    }
}
