/*
 * Shows an editor dialog that hosts a TalteTo control for typing an MDX expression, and turns that
 * text into a member set when OK is pressed. butOK_Click asks the control's session to parse the
 * text into aMemSet and closes the dialog only if parsing succeeds. Any exception keeps the dialog
 * open and shows an error message. The window's size and position are restored through IAForms on
 * load and saved on each closing path.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace IADimensionTree {
	/// <summary>
	/// Summary description for frmMDX.
	/// </summary>
	public class frmMDX : System.Windows.Forms.Form {

		public TalteTo.TalteTo talteTo1;
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.Button butCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		/// <summary>
		/// The caller reads this after the dialog closes. Only OK with a parsable expression
		/// assigns it; Cancel leaves whatever it already held.
		/// </summary>
		public  IAEngine.IAUserSession.IAMemberSet	aMemSet;
		public frmMDX()
		{
			// Required for Windows Form Designer support
			
			InitializeComponent();

			// TranslateTexts uses the captions the designer assigned as lookup keys, so it must
			// run after InitializeComponent.
			TranslateTexts();
		}
		private void TranslateTexts() 
		{
			// TranslateTexts - translate all captions on form.

			this.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Escaped, this.Text);

			butCancel.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped,  butCancel.Text);
			butOK.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butOK.Text);
		}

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

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.talteTo1 = new TalteTo.TalteTo();
			this.butOK = new System.Windows.Forms.Button();
			this.butCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// talteTo1
			// 
			this.talteTo1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.talteTo1.Location = new System.Drawing.Point(0, 0);
			this.talteTo1.Name = "talteTo1";
			this.talteTo1.Size = new System.Drawing.Size(600, 368);
			this.talteTo1.TabIndex = 0;
			this.talteTo1.theMDX = "";
			// 
			// butOK
			// 
			this.butOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butOK.Location = new System.Drawing.Point(440, 376);
			this.butOK.Name = "butOK";
			this.butOK.TabIndex = 1;
			this.butOK.Text = "&OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// butCancel
			// 
			this.butCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butCancel.Location = new System.Drawing.Point(520, 376);
			this.butCancel.Name = "butCancel";
			this.butCancel.TabIndex = 2;
			this.butCancel.Text = "&Cancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// frmMDX
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(600, 405);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butOK);
			this.Controls.Add(this.talteTo1);
			this.HelpButton = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmMDX";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "MDX Editor";
			this.TopMost = true;
			this.Load += new System.EventHandler(this.frmMDX_Load);
			this.Closed += new System.EventHandler(this.frmMDX_Closed);
			this.ResumeLayout(false);

		}
		#endregion

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.saveForm(this);
			Close();		
		}

		private void butOK_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Parsing comes before the layout is saved and the form is closed. An invalid
				// expression throws here and skips both steps, so the user's text stays in the
				// editor for correction.
				aMemSet = talteTo1.theSession.CreateMemberSetFromString(talteTo1.theMDX);	
				IAForms.IAForms aForms = new IAForms.IAForms();
				aForms.saveForm(this);
				Close();			
			}
			catch
			{
				MessageBox.Show(ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Message,"Invalid MDX Expression"),
					ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Escaped,"Error"),MessageBoxButtons.OK,
					MessageBoxIcon.Stop);
			}
		}

		private void frmMDX_Load(object sender, System.EventArgs e)
		{
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.loadFormSizeAndPos(this,false);		
		}

		/// <summary>
		/// The button handlers also call saveForm before Close, so the layout is saved again here
		/// on the way out.
		/// </summary>
		private void frmMDX_Closed(object sender, System.EventArgs e)
		{
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.saveForm(this);
		}
}
}
