using System;
using System.Windows.Forms;
using IAEngine.IAUserSession;
using ValmeVex.AdomdProxy;

namespace BelreTec
{
	/// <summary>
	/// Upgrades one saved calculated member (MIDENIAUpgradeObjects): its expression in the editor and the
	/// hierarchy of its dimension it now belongs to. The caller reads newMDX and TheHierarchy however the
	/// dialog closed, so both start as they came in; OK takes the edited expression and the chosen hierarchy.
	/// </summary>
	public class UpgradeCalcMember : System.Windows.Forms.Form
	{
		public string newMDX;
		public string TheHierarchy;

		private System.Windows.Forms.Label lblHierarchy;
		private System.Windows.Forms.ComboBox cboHierarchy;
		private TalteTo talteTo1;
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.Button butCancel;

		public UpgradeCalcMember()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Lists the unique names of the dimension's hierarchies (the first one chosen) and shows the
		/// expression in the editor connected to the session.
		/// </summary>
		public void Connect(IASession aSession, string dimensionName, string mdx)
		{
			newMDX = mdx;

			BIHierarchyCollection hierarchies = aSession.Cubedef.Dimensions[dimensionName].Hierarchies;
			cboHierarchy.Items.Clear();
			for (int i=0; i<hierarchies.Count; i++)
			{
				cboHierarchy.Items.Add(hierarchies[i].UniqueName);
			}
			if (cboHierarchy.Items.Count > 0)
			{
				cboHierarchy.SelectedIndex = 0;
				TheHierarchy = (string)cboHierarchy.SelectedItem;
			}

			talteTo1.connect(aSession, dimensionName);
			talteTo1.theMDX = mdx;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblHierarchy = new System.Windows.Forms.Label();
			this.cboHierarchy = new System.Windows.Forms.ComboBox();
			this.talteTo1 = new TalteTo();
			this.butOK = new System.Windows.Forms.Button();
			this.butCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblHierarchy
			// 
			this.lblHierarchy.Location = new System.Drawing.Point(8, 11);
			this.lblHierarchy.Name = "lblHierarchy";
			this.lblHierarchy.Size = new System.Drawing.Size(64, 16);
			this.lblHierarchy.Text = "Hierarchy:";
			// 
			// cboHierarchy
			// 
			this.cboHierarchy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboHierarchy.Location = new System.Drawing.Point(80, 8);
			this.cboHierarchy.Name = "cboHierarchy";
			this.cboHierarchy.Size = new System.Drawing.Size(512, 21);
			this.cboHierarchy.TabIndex = 0;
			// 
			// talteTo1
			// 
			this.talteTo1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.talteTo1.Location = new System.Drawing.Point(0, 40);
			this.talteTo1.Name = "talteTo1";
			this.talteTo1.Size = new System.Drawing.Size(600, 368);
			this.talteTo1.TabIndex = 1;
			// 
			// butOK
			// 
			this.butOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butOK.Location = new System.Drawing.Point(440, 416);
			this.butOK.Name = "butOK";
			this.butOK.TabIndex = 2;
			this.butOK.Text = "&OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// butCancel
			// 
			this.butCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.butCancel.Location = new System.Drawing.Point(520, 416);
			this.butCancel.Name = "butCancel";
			this.butCancel.TabIndex = 3;
			this.butCancel.Text = "&Cancel";
			// 
			// UpgradeCalcMember
			// 
			this.AcceptButton = this.butOK;
			this.CancelButton = this.butCancel;
			this.ClientSize = new System.Drawing.Size(600, 445);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butOK);
			this.Controls.Add(this.talteTo1);
			this.Controls.Add(this.cboHierarchy);
			this.Controls.Add(this.lblHierarchy);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UpgradeCalcMember";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Closed += new System.EventHandler(this.UpgradeCalcMember_Closed);
			this.ResumeLayout(false);
		}
		#endregion

		private void butOK_Click(object sender, System.EventArgs e)
		{
			newMDX = talteTo1.theMDX;
			TheHierarchy = (string)cboHierarchy.SelectedItem;
			DialogResult = DialogResult.OK;
		}

		private void UpgradeCalcMember_Closed(object sender, System.EventArgs e)
		{
			talteTo1.disconnect();
		}
	}
}
