using System;
using System.Drawing;
using System.Windows.Forms;
using ValmeVex.Branding;
using ValmeVex.Utility;

namespace ValmeVex.Client.UI
{
    /// <summary>
    /// The Help About dialog of the add-ins: the branded product name, the loaded add-ins with their
    /// versions, the licence state the add-in passes in, the product id, the install folder read
    /// from the add-in's HKLM key, and the copyright.
    /// </summary>
    public class HelpAboutForm : Form
    {
        private IAForms.IAForms _forms;
        private Label lblAbout;
        private Button butOK;

        public HelpAboutForm(bool full, bool eval, bool extended, string regKey, string hguid, IAForms.IAForms forms)
        {
            _forms = forms;

            string licence;
            if (full)
                licence = "Full licence";
            else if (extended)
                licence = "Evaluation licence (extended period)";
            else if (eval)
                licence = "Evaluation licence";
            else
                licence = "No licence";

            object installedProduct = "";
            WinRegistryHelper.fReadValue("HKLM", regKey, "InstalledProduct", "", ref installedProduct);

            string text = BrandingManager.IAProductName + "\n";
            foreach (AddInBase oAddIn in AddIns.LoadedAddIns)
                text += oAddIn.AddInName + " " + oAddIn.AddInVersion + "\n";
            text += "\n" + TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, licence) + "\n";
            text += TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Product ID") + ": " + hguid + "\n";
            text += TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Installed in") + ": " + installedProduct + "\n\n";
            text += BrandingManager.copyRight;

            lblAbout = new Label();
            lblAbout.Name = "lblAbout";
            lblAbout.Location = new Point(12, 12);
            lblAbout.Size = new Size(360, 160);
            lblAbout.Text = text;

            butOK = new Button();
            butOK.Name = "butOK";
            butOK.Location = new Point(297, 180);
            butOK.Size = new Size(75, 23);
            butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "OK");
            butOK.DialogResult = DialogResult.OK;

            Name = "HelpAboutForm";
            Text = TerminologyManager._MSG_(TerminologyManager.TextType.FORMCAPTION, "About " + BrandingManager.IAProductName);
            ClientSize = new Size(384, 215);
            Controls.Add(lblAbout);
            Controls.Add(butOK);
            AcceptButton = butOK;
            CancelButton = butOK;
            ShowInTaskbar = false;

            _forms.setUpForm(this, Text, false);
            FormClosed += new FormClosedEventHandler(HelpAboutForm_FormClosed);
        }

        private void HelpAboutForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            _forms.saveForm(this);
        }
    }
}
