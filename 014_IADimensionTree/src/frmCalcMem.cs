using System.Windows.Forms;
using ValmeVex.Utility;

namespace IADimensionTree
{
	/// <summary>
	/// Creates or edits a calculated member in the calculated member control (011). theCalcMember
	/// holds the member that OK made, and null when the dialog was cancelled.
	/// </summary>
	public class frmCalcMem : Form
	{
		private IACalculatedMemberCtrl.IACalculatedMemberCtrl ctlCalcMem;
		public IAEngine.IAUserSession.IACalcMember theCalcMember = null;

		public frmCalcMem(IAEngine.IAUserSession.IACalcMember aCalcMem, IAEngine.IAUserSession.IAHierarchy aHierarchy, IAEngine.IAUserCommand.IACommand aCommand, bool forEdit)
		{
			ctlCalcMem = new IACalculatedMemberCtrl.IACalculatedMemberCtrl();
			ctlCalcMem.Dock = DockStyle.Fill;
			Text = TerminologyManager._MSG_(TerminologyManager.TextType.TITLE, "Calculated Member");
			ClientSize = new System.Drawing.Size(560, 420);
			StartPosition = FormStartPosition.CenterParent;
			Controls.Add(ctlCalcMem);
			ctlCalcMem.theCommand = aCommand;
			ctlCalcMem.forEdit = forEdit;
			ctlCalcMem.theHierarchy = aHierarchy;
			ctlCalcMem.theCalcMember = aCalcMem;
			ctlCalcMem.OnResult += new IACalculatedMemberCtrl.IACalculatedMemberCtrl.resultHandler(ctlCalcMem_OnResult);
		}

		private void ctlCalcMem_OnResult(bool result)
		{
			theCalcMember = result ? ctlCalcMem.theCalcMember : null;
			DialogResult = result ? DialogResult.OK : DialogResult.Cancel;
			ctlCalcMem.disconnect();
			Close();
		}
	}
}
