using System.Windows.Forms;
using ValmeVex.Utility;

namespace IADimensionTree
{
	/// <summary>
	/// Edits a named set in the named set control (021). theSet holds the set that OK made, and
	/// null when the dialog was cancelled.
	/// </summary>
	public class frmNamedSet : Form
	{
		private IANamedSetCtrl.IANamedSetCtrl ctlNamedSet;
		public IAEngine.IAUserSession.IANamedSet theSet = null;

		public frmNamedSet(IAEngine.IAUserSession.IAHierarchy aHierarchy, IAEngine.IAUserSession.IANamedSet aSet)
		{
			ctlNamedSet = new IANamedSetCtrl.IANamedSetCtrl();
			ctlNamedSet.Dock = DockStyle.Fill;
			Text = TerminologyManager._MSG_(TerminologyManager.TextType.TITLE, "Named Set");
			ClientSize = new System.Drawing.Size(560, 420);
			StartPosition = FormStartPosition.CenterParent;
			Controls.Add(ctlNamedSet);
			ctlNamedSet.TheHierarchy = aHierarchy;
			ctlNamedSet.theDimension = aHierarchy.Dimension;
			ctlNamedSet.theSet = aSet;
			ctlNamedSet.OnResult += new IANamedSetCtrl.IANamedSetCtrl.resultHandler(ctlNamedSet_OnResult);
		}

		private void ctlNamedSet_OnResult(bool result)
		{
			theSet = result ? ctlNamedSet.theSet : null;
			DialogResult = result ? DialogResult.OK : DialogResult.Cancel;
			ctlNamedSet.disconnect();
			Close();
		}
	}
}
