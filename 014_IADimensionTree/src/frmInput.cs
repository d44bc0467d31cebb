using System.Windows.Forms;
using ValmeVex.Utility;

namespace IADimensionTree
{
	/// <summary>
	/// Asks for one value. enteredValue is the text typed, or null when the dialog was cancelled;
	/// result tells whether OK was pressed.
	/// </summary>
	public class frmInput : Form
	{
		private Label lblPrompt = new Label();
		private TextBox edtValue = new TextBox();
		private Button butOK = new Button();
		private Button butCancel = new Button();
		public string enteredValue = null;
		public bool result = false;

		public frmInput(string title, string prompt, string defaultValue)
		{
			Text = title;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new System.Drawing.Size(320, 100);
			lblPrompt.SetBounds(8, 8, 304, 20);
			lblPrompt.Text = prompt;
			edtValue.SetBounds(8, 32, 304, 20);
			edtValue.Text = defaultValue;
			butOK.SetBounds(156, 66, 75, 24);
			butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "OK");
			butOK.DialogResult = DialogResult.OK;
			butCancel.SetBounds(237, 66, 75, 24);
			butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Cancel");
			butCancel.DialogResult = DialogResult.Cancel;
			Controls.AddRange(new Control[] { lblPrompt, edtValue, butOK, butCancel });
			AcceptButton = butOK;
			CancelButton = butCancel;
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			result = DialogResult == DialogResult.OK;
			enteredValue = result ? edtValue.Text.Trim() : null;
			base.OnClosing(e);
		}
	}
}
