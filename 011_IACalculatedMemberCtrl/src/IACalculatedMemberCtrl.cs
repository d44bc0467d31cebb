/*
 * A user control for entering a calculated member's name, solve order and expression text, which
 * then creates or re-creates that member in the hierarchy's session. Callers set theCommand before
 * theDimension or theHierarchy, since those setters read p_theCommand.Session, and OK reads
 * p_theHierarchy.Session, so a hierarchy must be set before OK is clicked. Setting theCalcMember
 * loads an existing member into the fields for editing. OK drops that member if the session still
 * has it, creates one from the fields, and restores the old member if creation fails. The result
 * reaches the caller through OnResult, and disconnect releases every reference.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ValmeVex.Utility;

namespace IACalculatedMemberCtrl {
	public class IACalculatedMemberCtrl : System.Windows.Forms.UserControl {
		private System.ComponentModel.Container components;
        private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.Button butCancel;
        private TextBox edtName;
        private Label lblSolveOrder;
        private NumericUpDown updnSolve;
        private TalteTo.TalteTo iamdx;

        private IAEngine.IAUserSession.IACalcMember p_theCalcMember = null;
        private IAEngine.IAUserSession.IADimension p_theDimension = null;
        private IAEngine.IAUserSession.IAHierarchy p_theHierarchy = null;
        private IAEngine.IAUserCommand.IACommand p_theCommand = null;
        /// <summary>
        /// Raised with true after OK creates a member and with false on Cancel; with no handler
        /// attached, neither button does anything beyond OK's cursor change.
        /// </summary>
        public delegate void resultHandler(bool result);
        public event resultHandler OnResult;
        public bool forEdit = false;

        public IACalculatedMemberCtrl() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
            // Runs after InitializeComponent because it reads the designer texts and uses them as
            // lookup keys.
            TranslateTexts();
		}

        public IAEngine.IAUserSession.IADimension theDimension {
            get {
                return p_theHierarchy.Dimension;
            }
            set {
                // Null is ignored; a non-null value clears the expression and reconnects iamdx to
                // the command's session, so a null theCommand makes this throw.
                if (value != null) {
                    p_theDimension = value;
                    iamdx.theMDX = "";
                    iamdx.connect(p_theCommand.Session, "");
                }
            }
        }

        public IAEngine.IAUserSession.IAHierarchy theHierarchy {
            get {
                return p_theHierarchy;
            }
            set {
                if (value != null) {
                    p_theHierarchy = value;
                    iamdx.theMDX = "";
                    iamdx.connect(p_theCommand.Session, "");
                }
            }
        }

        public IAEngine.IAUserCommand.IACommand theCommand {
            get {
                return p_theCommand;
            }
            set {
                p_theCommand = value;
            }
        }

        public IAEngine.IAUserSession.IACalcMember theCalcMember {
            get {
                return p_theCalcMember;
            }
            set {
                // A non-null member fills the name, solve order and expression and connects iamdx
                // to that member's own session; null keeps the current member and only puts a
                // translated default name in the box.
                if (value != null) {
                    p_theCalcMember = value;
                    edtName.Text = p_theCalcMember.PersistenceID;
                    // The designer leaves updnSolve at the NumericUpDown default range of 0 to
                    // 100, so a solve order outside that range makes this assignment throw.
                    updnSolve.Value = Convert.ToDecimal(p_theCalcMember.SolveOrder);
                    iamdx.theMDX = p_theCalcMember.ExpressionString;
                    iamdx.connect(p_theCalcMember.Session, "");
                } else {
                    edtName.Text = TerminologyManager._MSG_(TerminologyManager.TextType.realText, "New Calculated Member");
                }
            }
        }
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
            this.lblName = new System.Windows.Forms.Label();
            this.iamdx = new TalteTo.TalteTo();
            this.butOK = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.edtName = new System.Windows.Forms.TextBox();
            this.lblSolveOrder = new System.Windows.Forms.Label();
            this.updnSolve = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.updnSolve)).BeginInit();
            this.SuspendLayout();
            // 
            // lblName
            // 
            this.lblName.Location = new System.Drawing.Point(8, 8);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(112, 23);
            this.lblName.TabIndex = 2;
            this.lblName.Text = "New Member Name";
            // 
            // iamdx
            // 
            this.iamdx.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.iamdx.Location = new System.Drawing.Point(8, 32);
            this.iamdx.Name = "iamdx";
            this.iamdx.Size = new System.Drawing.Size(544, 408);
            this.iamdx.TabIndex = 4;
            this.iamdx.theMDX = "";
            // 
            // butOK
            // 
            this.butOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.butOK.Location = new System.Drawing.Point(384, 448);
            this.butOK.Name = "butOK";
            this.butOK.Size = new System.Drawing.Size(80, 23);
            this.butOK.TabIndex = 8;
            this.butOK.Text = "&OK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // butCancel
            // 
            this.butCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.butCancel.Location = new System.Drawing.Point(472, 448);
            this.butCancel.Name = "butCancel";
            this.butCancel.Size = new System.Drawing.Size(80, 23);
            this.butCancel.TabIndex = 7;
            this.butCancel.Text = "&Cancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // edtName
            // 
            this.edtName.Location = new System.Drawing.Point(120, 8);
            this.edtName.Name = "edtName";
            this.edtName.Size = new System.Drawing.Size(432, 20);
            this.edtName.TabIndex = 9;
            this.edtName.Text = "";
            // 
            // lblSolveOrder
            // 
            this.lblSolveOrder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblSolveOrder.Location = new System.Drawing.Point(8, 450);
            this.lblSolveOrder.Name = "lblSolveOrder";
            this.lblSolveOrder.Size = new System.Drawing.Size(72, 16);
            this.lblSolveOrder.TabIndex = 10;
            this.lblSolveOrder.Text = "Solve Order";
            // 
            // updnSolve
            // 
            this.updnSolve.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.updnSolve.Location = new System.Drawing.Point(80, 448);
            this.updnSolve.Name = "updnSolve";
            this.updnSolve.Size = new System.Drawing.Size(48, 20);
            this.updnSolve.TabIndex = 11;
            // 
            // IACalculatedMemberCtrl
            // 
            this.Controls.Add(this.updnSolve);
            this.Controls.Add(this.lblSolveOrder);
            this.Controls.Add(this.edtName);
            this.Controls.Add(this.butOK);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.iamdx);
            this.Controls.Add(this.lblName);
            this.Name = "IACalculatedMemberCtrl";
            this.Size = new System.Drawing.Size(560, 480);
            ((System.ComponentModel.ISupportInitialize)(this.updnSolve)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Button captions and label texts go through different TerminologyManager text types.
        /// </summary>
        private void TranslateTexts () {
            butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.translatedText, butCancel.Text);
            butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.translatedText, butOK.Text);
            lblName.Text = TerminologyManager._MSG_(TerminologyManager.TextType.realText, lblName.Text);
            lblSolveOrder.Text = TerminologyManager._MSG_(TerminologyManager.TextType.realText, lblSolveOrder.Text);
		}

        #region Event Handlers
        private void butOK_Click(object sender, System.EventArgs e) {
            this.Cursor = Cursors.WaitCursor;

            System.Object tempRes = null;
            IAEngine.IAUserSession.IACalcMembers theCalcMembers = p_theHierarchy.Session.CalcMembers;
            if (OnResult != null) {
                if (p_theCalcMember != null) {
                    // Looks the member up by name, so an edited member that has left the session
                    // is treated as new and is not dropped.
                    tempRes = p_theHierarchy.Session.CalcMembers[p_theCalcMember.Name];
                }
                IAEngine.IAUserSession.IAMember tempMember = null;
                bool dropped = false;
                string oldName = null;
                string oldMDX = null;
                int oldSolve = 0;
                // Saves the old member's values before dropping it so they can be re-created if
                // the new definition fails.
                if (tempRes != null) {
                    tempMember = p_theCalcMember.Member;
                    oldName = p_theCalcMember.PersistenceID;
                    oldMDX = p_theCalcMember.ExpressionString;
                    oldSolve = p_theCalcMember.SolveOrder;
                    p_theHierarchy.Session.CalcMembers.DropCalcMember(p_theCalcMember, null);
                    dropped = true;
                }
                // Example: editing a member shown as "Margin" and renaming it to "Margin2" drops
                // "Margin" and creates "Margin2". If creation returns null, "Margin" is rebuilt
                // from the saved values.
                tempRes = theCalcMembers.CreateCalcMemberFromString(p_theHierarchy, tempMember, edtName.Text, iamdx.theMDX, "", Convert.ToInt32(updnSolve.Value), IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL, true, edtName.Text, null);
                if (tempRes == null) {
                    if (dropped) {
                        // Restore the original member so it is not lost.
                        tempRes = theCalcMembers.CreateCalcMemberFromString(p_theHierarchy, tempMember, oldName, oldMDX, "", oldSolve, IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL, true, oldName, null);
                        // If the restore also fails, p_theCalcMember becomes null.
                        p_theCalcMember = (IAEngine.IAUserSession.IACalcMember)tempRes;
                        tempRes = null;
                    }
                    MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.information, "Unable to create Calculated Member"),
                                    TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Error"),
                                    MessageBoxButtons.OK, 
                                    MessageBoxIcon.Warning);
                } else {
                    p_theCalcMember = (IAEngine.IAUserSession.IACalcMember)tempRes;
                    tempRes = null;
                    OnResult(true);
                }
            }
            theCalcMembers = null;
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// After this call iamdx and the session references are null, so the property setters and
        /// OK must not be used again.
        /// </summary>
        public void disconnect() {
            iamdx.disconnect();
            p_theCalcMember = null;
            p_theDimension = null;
            p_theHierarchy = null;
            p_theCommand = null;
            iamdx = null;
        }

        private void butCancel_Click(object sender, System.EventArgs e) {
            if (OnResult != null) {
                // Clears the member so a caller reading theCalcMember after a cancel gets null.
                p_theCalcMember = null;
                OnResult(false);
            }
        }
        #endregion
	}
}
