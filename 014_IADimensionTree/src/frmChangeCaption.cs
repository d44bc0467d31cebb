using System.Windows.Forms;
using ValmeVex.Utility;

namespace IADimensionTree
{
	/// <summary>
	/// Changes the caption of a member; OK writes the new caption to the member.
	/// </summary>
	public class frmChangeCaption : Form
	{
		private IAEngine.IAUserSession.IAMember theMember;
		private TextBox edtCaption = new TextBox();
		private Button butOK = new Button();
		private Button butCancel = new Button();

		public frmChangeCaption(IAEngine.IAUserSession.IAMember aMember)
		{
			theMember = aMember;
			Text = TerminologyManager._MSG_(TerminologyManager.TextType.TITLE, "Change Caption");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new System.Drawing.Size(320, 76);
			edtCaption.SetBounds(8, 8, 304, 20);
			edtCaption.Text = aMember.Caption;
			butOK.SetBounds(156, 42, 75, 24);
			butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "OK");
			butOK.DialogResult = DialogResult.OK;
			butCancel.SetBounds(237, 42, 75, 24);
			butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Cancel");
			butCancel.DialogResult = DialogResult.Cancel;
			Controls.AddRange(new Control[] { edtCaption, butOK, butCancel });
			AcceptButton = butOK;
			CancelButton = butCancel;
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			if (DialogResult == DialogResult.OK)
			{
				theMember.Caption = edtCaption.Text;
			}
			base.OnClosing(e);
		}
	}
}
