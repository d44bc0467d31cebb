using System.Windows.Forms;
using Microsoft.Win32;
using ValmeVex.Utility;

namespace IADimensionTree
{
	/// <summary>
	/// Asks before the tree is opened at the selected members, which can take long in a large
	/// dimension. Yes or No; "Don't ask again" writes the locateWarn value that the tree reads.
	/// </summary>
	public class frmShowWarn : Form
	{
		private Label lblWarn = new Label();
		private CheckBox chkDontAsk = new CheckBox();
		private Button butYes = new Button();
		private Button butNo = new Button();

		public frmShowWarn()
		{
			Text = TerminologyManager._MSG_(TerminologyManager.TextType.TITLE, "Show Selections");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new System.Drawing.Size(320, 110);
			lblWarn.SetBounds(8, 8, 304, 40);
			lblWarn.Text = TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Opening the tree at every selected member may take some time. Continue?");
			chkDontAsk.SetBounds(8, 50, 304, 20);
			chkDontAsk.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Don't ask again");
			butYes.SetBounds(156, 78, 75, 24);
			butYes.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Yes");
			butYes.DialogResult = DialogResult.Yes;
			butNo.SetBounds(237, 78, 75, 24);
			butNo.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "No");
			butNo.DialogResult = DialogResult.No;
			Controls.AddRange(new Control[] { lblWarn, chkDontAsk, butYes, butNo });
			AcceptButton = butYes;
			CancelButton = butNo;
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			if (chkDontAsk.Checked)
			{
				RegistryKey theKey = Registry.CurrentUser.CreateSubKey("Software\\BridaTix\\Excel Edition\\4.0");
				theKey.SetValue("locateWarn", false);
				theKey.Close();
			}
			base.OnClosing(e);
		}
	}
}
