/*
 * Edits one named set: a text box holds its caption and the embedded TalteTo editor holds its
 * expression. The caller assigns TheHierarchy, then theSet (which loads both fields and connects
 * the editor), and theDimension, which is read only when saving. OK rebuilds the set in the
 * session's named-set collection from the edited name and expression and raises OnResult(true).
 * Cancel raises OnResult(false). disconnect releases the editor and clears all three stored
 * references.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using IAEngine;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;
using TalteTo;

using ValmeVex.Utility;

namespace IANamedSetCtrl
{
	public class IANamedSetCtrl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label lblName;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private TalteTo.TalteTo iamdx;
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.TextBox edtSetName;
		private IANamedSet p_theSet;
		/// <summary>
		/// Written only by the theDimension setter and read only by butOK_Click, where its name
		/// becomes the new set's DimensionNames.
		/// </summary>
		private IADimension p_theDimension;
		private IAHierarchy p_theHierarchy;

		public event resultHandler OnResult;

		public IANamedSetCtrl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		#region Component Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblName = new System.Windows.Forms.Label();
			this.iamdx = new TalteTo.TalteTo();
			this.butOK = new System.Windows.Forms.Button();
			this.butCancel = new System.Windows.Forms.Button();
			this.edtSetName = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(8, 8);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(56, 16);
			this.lblName.TabIndex = 2;
			this.lblName.Text = "Set Name";
			// 
			// iamdx
			// 
			this.iamdx.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.iamdx.Location = new System.Drawing.Point(8, 32);
			this.iamdx.Name = "iamdx";
			this.iamdx.Size = new System.Drawing.Size(472, 328);
			this.iamdx.TabIndex = 4;
			this.iamdx.theMDX = "";
			// 
			// butOK
			// 
			this.butOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butOK.Location = new System.Drawing.Point(312, 368);
			this.butOK.Name = "butOK";
			this.butOK.Size = new System.Drawing.Size(80, 23);
			this.butOK.TabIndex = 6;
			this.butOK.Text = "&OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// butCancel
			// 
			this.butCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butCancel.Location = new System.Drawing.Point(400, 368);
			this.butCancel.Name = "butCancel";
			this.butCancel.Size = new System.Drawing.Size(80, 23);
			this.butCancel.TabIndex = 5;
			this.butCancel.Text = "&Cancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// edtSetName
			// 
			this.edtSetName.Location = new System.Drawing.Point(64, 8);
			this.edtSetName.Name = "edtSetName";
			this.edtSetName.Size = new System.Drawing.Size(416, 20);
			this.edtSetName.TabIndex = 7;
			this.edtSetName.Text = "";
			// 
			// IANamedSetCtrl
			// 
			this.Controls.Add(this.edtSetName);
			this.Controls.Add(this.butOK);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.iamdx);
			this.Controls.Add(this.lblName);
			this.Name = "IANamedSetCtrl";
			this.Size = new System.Drawing.Size(488, 400);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Replaces each design-time text with the one TerminologyManager returns for it, looked up
		/// by its text type (button or label).
		/// </summary>
		private void TranslateTexts()
		{
			butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, butCancel.Text);
			butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, butOK.Text);
			lblName.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, lblName.Text);
		}

		/// <summary>
		/// Assigning null is ignored. TheHierarchy must be set first, because the editor is connected
		/// to its dimension alone.
		/// </summary>
		public IANamedSet theSet
		{
			get
			{
				return p_theSet;
			}
			set
			{
				if (value != null)
				{
					p_theSet = value;
					edtSetName.Text = p_theSet.Caption;
					iamdx.theMDX = p_theSet.ExpressionString;
					iamdx.connect(p_theSet.Session, p_theHierarchy.Dimension.Name);
				}
			}
		}

		/// <summary>
		/// The getter reads the hierarchy's dimension, not the stored field, so it needs
		/// TheHierarchy set first. A value passed to the setter is used only when saving.
		/// </summary>
		public IADimension theDimension
		{
			get
			{
				return p_theHierarchy.Dimension;
			}
			set
			{
				p_theDimension = value;
			}
		}

		public IAHierarchy TheHierarchy
		{
			get
			{
				return p_theHierarchy;
			}
			set
			{
				if (value != null)
				{
					p_theHierarchy = value;
				}
			}
		}

		private void butOK_Click(object sender, System.EventArgs e)
		{
			// Blank or whitespace-only names are rejected before the cursor or the session is
			// touched.
			if (edtSetName.Text.Trim() == "")
			{
				MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Please enter a name") ,
					TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			this.Cursor = Cursors.WaitCursor;
			IANamedSet ns = null;
			try
			{
				if (p_theSet != null)
				{
					// The current set is fetched again from the session by its name, so the drop
					// below acts on the session's own instance.
					ns = p_theSet.Session.NamedSets[p_theSet.Name];
				}
				else
				{
					ns = null;
				}
				// Names are compared in bracketed form. For example, typing Sales for a set named
				// [Sales] counts as unchanged and takes the else branch.
				if (ns != null && "["+edtSetName.Text+"]" != ns.Name)
				{
					// On a rename, the new set is created first and the old one is dropped only
					// after that succeeds. A failed creation therefore leaves the old set in
					// place.
					IANamedSet newNS = p_theSet.Session.NamedSets.CreateNamedSetFromString(edtSetName.Text, iamdx.theMDX, IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL, edtSetName.Text, null);
					if (newNS != null)
					{
						p_theSet = newNS;
						if (ns != null)
						{
							p_theSet.Session.NamedSets.DropNamedSet(ns, null);
						}
						p_theSet.DimensionNames = p_theDimension.Name;
						p_theSet.HierarchyName = p_theHierarchy.Name;
						ns = null;
						if (OnResult != null)
						{
							OnResult(true);
						}
					}
					else
					{
						MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to create Named Set") ,
							TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					}
				}
				else
				{
					// The same name is reused, so the old set has to be dropped before the new one
					// can be created.
					if (ns != null)
					{
						p_theSet.Session.NamedSets.DropNamedSet(ns, null);
					}
					IANamedSet newNS = p_theSet.Session.NamedSets.CreateNamedSetFromString(edtSetName.Text, iamdx.theMDX, IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL, edtSetName.Text, null);
					if (newNS != null)
					{
						p_theSet = newNS;
						p_theSet.DimensionNames = p_theDimension.Name;
						p_theSet.HierarchyName = p_theHierarchy.Name;
						ns = null;
						if (OnResult != null)
						{
							OnResult(true);
						}
					}
					else
					{
						// Creation returned null after the drop, so the old set is added back to
						// keep the session unchanged.
						if (ns != null)
						{
							ns.Session.NamedSets.Add(ns);
						}
						ns = null;
						MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to create Named Set") ,
							TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					}
				}
			}
			catch
			{
				// Creation that throws after the drop loses the old set too, so it is added back
				// as when creation fails.
				if (ns != null && ns.Session.NamedSets[ns.Name] == null)
				{
					ns.Session.NamedSets.Add(ns);
				}
				ns = null;
				MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Unable to create Named Set") ,
					TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
			// Reached after success and after a caught failure alike. The early return above never
			// changed the cursor.
			this.Cursor = Cursors.Default;
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			if (OnResult != null)
			{
				OnResult(false);
			}
		}
		/// <summary>
		/// After this call the editor is null, so the control must not be given a set or saved
		/// again.
		/// </summary>
		public void disconnect()
		{
			iamdx.disconnect();
			iamdx = null;
			p_theSet = null;
			p_theDimension = null;
			p_theHierarchy = null;
		}

		/// <summary>
		/// Receives true after a successful save and false on Cancel.
		/// </summary>
		public delegate void resultHandler(bool result);
	}
}
