/*
 * Lets the user choose members of a hierarchy by matching a user property against a value, either
 * as an explicit checked list or as an MDX filter rule. connect must be called before any search,
 * because it stores the hierarchy and fills the property list. maxDisplay must also be set,
 * because it is the page size for every search. Find and the Get Next button both go through
 * showMembers, which queries each level carrying the chosen property and appends checked items
 * tagged with their members. OK collects the checked members into memberSet, the rule button
 * instead parses a Filter expression into memberSet, and Cancel sets memberSet to null.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using IAEngine.IAUserSession;

namespace IADimensionTree {
	/// <summary>
	/// Summary description for frmPropSel.
	/// </summary>
	public class frmPropSel : System.Windows.Forms.Form {
		private System.Windows.Forms.Button butOK;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		private System.Windows.Forms.ComboBox cmbProperties;
		private System.Windows.Forms.TextBox edtPropVal;
		private System.Windows.Forms.Button butFind;
		private System.Windows.Forms.ListView lstMembers;
		private System.Windows.Forms.Button butCancel;
		/// <summary>
		/// Describes the last search as the property caption, " - ", then the value, for example
		/// "Colour - Red".
		/// </summary>
		public  string		theSelection;
		private System.Windows.Forms.ColumnHeader colMembers;
		/// <summary>
		/// Exposed through memberSet. It is filled by OK or by the rule button, and set to null by
		/// Cancel.
		/// </summary>
		private IAEngine.IAUserSession.IAMemberSet p_theMemberSet;
		private IAEngine.IAUserSession.IADimension theDimension;
		public  IAEngine.IAUserSession.IAHierarchy theHierarchy;
		/// <summary>
		/// Holds only the batch from the most recently queried level in showMembers.
		/// </summary>
		private IAEngine.IAUserSession.IAMemberSet resultMemSet;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button butAll;
		private System.Windows.Forms.Button butNone;
		private System.Windows.Forms.Button butInvert;
		public  IAEngine.IAUserSession.IADimension TheDimension
		{
			get	{ return theDimension;}
		}
		/// <summary>
		/// Passed as the count for every search page and shown in the Get Next caption. The
		/// designer's 999 caption is replaced once a search returns members.
		/// </summary>
		public int maxDisplay;
		public string more;
		private System.Windows.Forms.Button butLookup;
		private System.Windows.Forms.ComboBox cmbValues;
		private System.Windows.Forms.TabControl tabFind;
		private System.Windows.Forms.TabPage tabIndividual;
		private System.Windows.Forms.TabPage tabRule;
		private System.Windows.Forms.GroupBox grpFind;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Button butRule;
		private System.Windows.Forms.Label lblRule;
		private System.Windows.Forms.Button butMore;

		public frmPropSel()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// The captions set by InitializeComponent serve as lookup keys, so translation must
			// follow it.
			TranslateTexts();
		}
		private void TranslateTexts() 
		{
			// TranslateTexts - translate all captions on form.

			this.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Escaped, this.Text);

			butCancel.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped,  butCancel.Text);
			butOK.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butOK.Text);
			butRule.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butRule.Text);
			butNone.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butNone.Text);
			butMore.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butMore.Text);
			butLookup.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butLookup.Text);
			butInvert.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butInvert.Text);
			butFind.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butFind.Text);
			butAll.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.UnEscaped, 	 butAll.Text);
			
			lblRule.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL, 	 lblRule.Text);
			label1.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   label1.Text);
			label2.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   label2.Text);
			label3.Text		= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   label3.Text);
			grpFind.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   grpFind.Text);
			tabFind.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   tabFind.Text);
			tabIndividual.Text=ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   tabIndividual.Text);
			tabRule.Text	=ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   tabRule.Text);
			colMembers.Text	= ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.LABEL,   colMembers.Text);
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
			this.butOK = new System.Windows.Forms.Button();
			this.cmbProperties = new System.Windows.Forms.ComboBox();
			this.edtPropVal = new System.Windows.Forms.TextBox();
			this.butFind = new System.Windows.Forms.Button();
			this.lstMembers = new System.Windows.Forms.ListView();
			this.colMembers = new System.Windows.Forms.ColumnHeader();
			this.butCancel = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.butAll = new System.Windows.Forms.Button();
			this.butNone = new System.Windows.Forms.Button();
			this.butInvert = new System.Windows.Forms.Button();
			this.butLookup = new System.Windows.Forms.Button();
			this.cmbValues = new System.Windows.Forms.ComboBox();
			this.tabFind = new System.Windows.Forms.TabControl();
			this.tabRule = new System.Windows.Forms.TabPage();
			this.lblRule = new System.Windows.Forms.Label();
			this.butRule = new System.Windows.Forms.Button();
			this.tabIndividual = new System.Windows.Forms.TabPage();
			this.butMore = new System.Windows.Forms.Button();
			this.grpFind = new System.Windows.Forms.GroupBox();
			this.label3 = new System.Windows.Forms.Label();
			this.tabFind.SuspendLayout();
			this.tabRule.SuspendLayout();
			this.tabIndividual.SuspendLayout();
			this.grpFind.SuspendLayout();
			this.SuspendLayout();
			// 
			// butOK
			// 
			this.butOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.butOK.Location = new System.Drawing.Point(328, 392);
			this.butOK.Name = "butOK";
			this.butOK.Size = new System.Drawing.Size(75, 23);
			this.butOK.TabIndex = 0;
			this.butOK.Text = "&OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// cmbProperties
			// 
			this.cmbProperties.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.cmbProperties.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbProperties.Location = new System.Drawing.Point(109, 8);
			this.cmbProperties.Name = "cmbProperties";
			this.cmbProperties.Size = new System.Drawing.Size(363, 21);
			this.cmbProperties.TabIndex = 1;
			// 
			// edtPropVal
			// 
			this.edtPropVal.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.edtPropVal.Location = new System.Drawing.Point(151, 17);
			this.edtPropVal.Name = "edtPropVal";
			this.edtPropVal.Size = new System.Drawing.Size(311, 20);
			this.edtPropVal.TabIndex = 2;
			// 
			// butFind
			// 
			this.butFind.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.butFind.Location = new System.Drawing.Point(363, 89);
			this.butFind.Name = "butFind";
			this.butFind.Size = new System.Drawing.Size(101, 23);
			this.butFind.TabIndex = 3;
			this.butFind.Text = "&Find";
			this.butFind.Click += new System.EventHandler(this.butFind_Click);
			// 
			// lstMembers
			// 
			this.lstMembers.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.lstMembers.CheckBoxes = true;
			this.lstMembers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																																									this.colMembers});
			this.lstMembers.Cursor = System.Windows.Forms.Cursors.Default;
			this.lstMembers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstMembers.HideSelection = false;
			this.lstMembers.Location = new System.Drawing.Point(8, 8);
			this.lstMembers.MultiSelect = false;
			this.lstMembers.Name = "lstMembers";
			this.lstMembers.Size = new System.Drawing.Size(448, 151);
			this.lstMembers.TabIndex = 4;
			this.lstMembers.UseCompatibleStateImageBehavior = false;
			this.lstMembers.View = System.Windows.Forms.View.Details;
			// 
			// colMembers
			// 
			this.colMembers.Text = "Members";
			this.colMembers.Width = 420;
			// 
			// butCancel
			// 
			this.butCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.butCancel.Location = new System.Drawing.Point(408, 392);
			this.butCancel.Name = "butCancel";
			this.butCancel.Size = new System.Drawing.Size(75, 23);
			this.butCancel.TabIndex = 5;
			this.butCancel.Text = "&Cancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(18, 13);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(85, 21);
			this.label1.TabIndex = 6;
			this.label1.Text = "Property";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(7, 18);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(120, 27);
			this.label2.TabIndex = 7;
			this.label2.Text = "Enter a property value";
			// 
			// butAll
			// 
			this.butAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.butAll.Location = new System.Drawing.Point(9, 167);
			this.butAll.Name = "butAll";
			this.butAll.Size = new System.Drawing.Size(70, 23);
			this.butAll.TabIndex = 8;
			this.butAll.Text = "&All";
			this.butAll.Click += new System.EventHandler(this.butAll_Click);
			// 
			// butNone
			// 
			this.butNone.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.butNone.Location = new System.Drawing.Point(79, 167);
			this.butNone.Name = "butNone";
			this.butNone.Size = new System.Drawing.Size(70, 23);
			this.butNone.TabIndex = 9;
			this.butNone.Text = "&None";
			this.butNone.Click += new System.EventHandler(this.butNone_Click);
			// 
			// butInvert
			// 
			this.butInvert.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.butInvert.Location = new System.Drawing.Point(149, 167);
			this.butInvert.Name = "butInvert";
			this.butInvert.Size = new System.Drawing.Size(70, 23);
			this.butInvert.TabIndex = 10;
			this.butInvert.Text = "&Invert";
			this.butInvert.Click += new System.EventHandler(this.butInvert_Click);
			// 
			// butLookup
			// 
			this.butLookup.Location = new System.Drawing.Point(149, 48);
			this.butLookup.Name = "butLookup";
			this.butLookup.Size = new System.Drawing.Size(101, 23);
			this.butLookup.TabIndex = 11;
			this.butLookup.Text = "&Populate List";
			this.butLookup.Click += new System.EventHandler(this.butLookup_Click);
			// 
			// cmbValues
			// 
			this.cmbValues.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.cmbValues.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbValues.Location = new System.Drawing.Point(254, 48);
			this.cmbValues.Name = "cmbValues";
			this.cmbValues.Size = new System.Drawing.Size(210, 21);
			this.cmbValues.Sorted = true;
			this.cmbValues.TabIndex = 12;
			this.cmbValues.SelectedIndexChanged += new System.EventHandler(this.cmbValues_SelectedIndexChanged);
			// 
			// tabFind
			// 
			this.tabFind.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.tabFind.Controls.Add(this.tabRule);
			this.tabFind.Controls.Add(this.tabIndividual);
			this.tabFind.Enabled = false;
			this.tabFind.Location = new System.Drawing.Point(8, 161);
			this.tabFind.Name = "tabFind";
			this.tabFind.SelectedIndex = 0;
			this.tabFind.Size = new System.Drawing.Size(472, 223);
			this.tabFind.TabIndex = 13;
			// 
			// tabRule
			// 
			this.tabRule.Controls.Add(this.lblRule);
			this.tabRule.Controls.Add(this.butRule);
			this.tabRule.Location = new System.Drawing.Point(4, 22);
			this.tabRule.Name = "tabRule";
			this.tabRule.Size = new System.Drawing.Size(464, 197);
			this.tabRule.TabIndex = 1;
			this.tabRule.Text = "Rule Based";
			// 
			// lblRule
			// 
			this.lblRule.Location = new System.Drawing.Point(9, 12);
			this.lblRule.Name = "lblRule";
			this.lblRule.Size = new System.Drawing.Size(451, 60);
			this.lblRule.TabIndex = 1;
			this.lblRule.Text = "Select \'Add as rule\' to include ALL members found in this search as a selection" +
				" rule, or click the \'Individual\' tab to make a manual selection of members.";
			// 
			// butRule
			// 
			this.butRule.Location = new System.Drawing.Point(12, 75);
			this.butRule.Name = "butRule";
			this.butRule.Size = new System.Drawing.Size(101, 23);
			this.butRule.TabIndex = 0;
			this.butRule.Text = "&Add as rule";
			this.butRule.Click += new System.EventHandler(this.butRule_Click);
			// 
			// tabIndividual
			// 
			this.tabIndividual.Controls.Add(this.butMore);
			this.tabIndividual.Controls.Add(this.butAll);
			this.tabIndividual.Controls.Add(this.butNone);
			this.tabIndividual.Controls.Add(this.butInvert);
			this.tabIndividual.Controls.Add(this.lstMembers);
			this.tabIndividual.Location = new System.Drawing.Point(4, 22);
			this.tabIndividual.Name = "tabIndividual";
			this.tabIndividual.Size = new System.Drawing.Size(464, 197);
			this.tabIndividual.TabIndex = 0;
			this.tabIndividual.Text = "Individual";
			// 
			// butMore
			// 
			this.butMore.Location = new System.Drawing.Point(219, 167);
			this.butMore.Name = "butMore";
			this.butMore.Size = new System.Drawing.Size(88, 23);
			this.butMore.TabIndex = 11;
			this.butMore.Text = "&Get Next 999";
			this.butMore.Click += new System.EventHandler(this.butMore_Click);
			// 
			// grpFind
			// 
			this.grpFind.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.grpFind.Controls.Add(this.label3);
			this.grpFind.Controls.Add(this.label2);
			this.grpFind.Controls.Add(this.edtPropVal);
			this.grpFind.Controls.Add(this.butLookup);
			this.grpFind.Controls.Add(this.cmbValues);
			this.grpFind.Controls.Add(this.butFind);
			this.grpFind.Location = new System.Drawing.Point(8, 32);
			this.grpFind.Name = "grpFind";
			this.grpFind.Size = new System.Drawing.Size(472, 123);
			this.grpFind.TabIndex = 14;
			this.grpFind.TabStop = false;
			this.grpFind.Text = "Find";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(9, 48);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(134, 72);
			this.label3.TabIndex = 13;
			this.label3.Text = "Or click \'Populate List\' to get a list of all unique values (can be slow)";
			// 
			// frmPropSel
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(490, 424);
			this.Controls.Add(this.grpFind);
			this.Controls.Add(this.tabFind);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.cmbProperties);
			this.Controls.Add(this.butOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.HelpButton = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmPropSel";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Property Selection";
			this.TopMost = true;
			this.Closed += new System.EventHandler(this.frmPropSel_Closed);
			this.Load += new System.EventHandler(this.frmPropSel_Load);
			this.tabFind.ResumeLayout(false);
			this.tabRule.ResumeLayout(false);
			this.tabIndividual.ResumeLayout(false);
			this.grpFind.ResumeLayout(false);
			this.grpFind.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Walks every level and adds each user property caption once. IndexOf skips captions
		/// already added by an earlier level, so a property shared by several levels appears only
		/// once. Selecting the first entry matters because the search, lookup and rule handlers
		/// index Items by SelectedIndex and assume an entry is selected. With no properties,
		/// nothing gets selected.
		/// </summary>
		public void connect(IAEngine.IAUserSession.IAHierarchy aHier)
		{
			theHierarchy = aHier;
			theDimension = theHierarchy.Dimension;
			
			IAEngine.IAUserSession.IALevel aLevel;
			IAEngine.IAUserSession.IAUserProperty aUserProperty;

			int x,y;

			for(x = 0 ; x < theHierarchy.Levels.Count; x++)
			{
				aLevel = theHierarchy.Levels[x];
				for(y=0;y < aLevel.UserProperties.Count; y++)
				{
					aUserProperty = aLevel.UserProperties[y];
					if(cmbProperties.Items.IndexOf(aUserProperty.Caption) == -1)
					{
						cmbProperties.Items.Add(aUserProperty.Caption);
					}
				}
			}
			if(cmbProperties.Items.Count > 0)
			{
				cmbProperties.SelectedIndex = 0;
			}
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			p_theMemberSet = null;
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.saveForm(this);
			this.Close();
		}

		/// <summary>
		/// Enabling tabFind here makes the list and the rule tab usable only after a search.
		/// Clearing the list first makes a new search replace the results, while Get Next appends
		/// to them.
		/// </summary>
		private void butFind_Click(object sender, System.EventArgs e)
		{
			this.tabFind.Enabled = true;
			this.lstMembers.Items.Clear();
			showMembers(0,maxDisplay);
		}
		/// <summary>
		/// Asks each level that has the property for up to count members starting at position from,
		/// so results from several levels are concatenated into one list. Every item starts checked
		/// and carries its IAMember in Tag, which butOK_Click casts back.
		/// </summary>
		private void showMembers(int from,int count)
		{
			this.Cursor = Cursors.WaitCursor;

			IAEngine.IAUserSession.IAMember aMem;
			int x,y;
			IAEngine.IAUserSession.IALevel aLevel;
			ListViewItem anIt ;
			ListViewItem[] itms ;
			
			string propName = cmbProperties.Items[cmbProperties.SelectedIndex].ToString();
			theSelection = propName + " - " + edtPropVal.Text;
			
			lstMembers.BeginUpdate();

			int total=0;
			for(x = 0 ; x < theHierarchy.Levels.Count; x++)
			{
				aLevel = theHierarchy.Levels[x];
				// Levels for which the property lookup yields null are skipped entirely.
				if(aLevel.UserProperties[propName] != null)
				{
					resultMemSet = aLevel.FindMembersByPropertyValue(propName,this.edtPropVal.Text,from,count);
					if(resultMemSet.Count > 0)
					{
						itms = new ListViewItem[resultMemSet.Count];
						total += resultMemSet.Count;
						for(y = 0; y < resultMemSet.Count; y++)
						{
							aMem = resultMemSet[y];
							anIt = new ListViewItem(aMem.Caption);
							anIt.Tag = aMem;
							anIt.Checked = true;
							itms[y] = anIt;
						}
						this.lstMembers.Items.AddRange(itms);
						// Scrolls to the last item so the newly appended page is visible.
						this.lstMembers.Items[this.lstMembers.Items.Count-1].EnsureVisible();
						this.butMore.Text = "&Get Next " + maxDisplay;
						// Tag stores where the next page starts. For example, with from 0 and a
						// batch of 999, Tag becomes 999 and the next click asks for members from
						// position 999 onward. Each level that returns members overwrites Tag, so
						// when several levels match, the last one decides.
						if(itms.Length <= count)
						{
							this.butMore.Enabled = true;
							this.butMore.Tag = itms.Length+from;
						}
						else
						{
							this.butMore.Enabled = false;
							this.butMore.Tag = -1;
						}
					}
				}
			}
			// total is summed across all levels, so the message appears only when no level
			// returned anything.
			if(total == 0)
			{
				MessageBox.Show(ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Message,"No Members Found"),
					ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Escaped,"Find"),MessageBoxButtons.OK,
					MessageBoxIcon.Asterisk);
			}
			lstMembers.EndUpdate();

			this.Cursor = Cursors.Default;
		}
		private void frmPropSel_Load(object sender, System.EventArgs e)
		{
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.loadFormSizeAndPos(this,false);		
		}

		private void frmPropSel_Closed(object sender, System.EventArgs e)
		{
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.saveForm(this);
		}

		private void butAll_Click(object sender, System.EventArgs e)
		{
			int x;
			for(x=0; x < lstMembers.Items.Count;x++)
			{
				lstMembers.Items[x].Checked = true;
			}
		}

		private void butNone_Click(object sender, System.EventArgs e)
		{
			int x;
			for(x=0; x < lstMembers.Items.Count;x++)
			{
				lstMembers.Items[x].Checked = false;
			}		
		}

		private void butInvert_Click(object sender, System.EventArgs e)
		{
			int x;
			for(x=0; x < lstMembers.Items.Count;x++)
			{
				lstMembers.Items[x].Checked = !lstMembers.Items[x].Checked;
			}		
		}

		/// <summary>
		/// Builds a fresh set from the checked items only. An empty or fully unchecked list gives
		/// an empty set rather than null. The designer gives this button DialogResult OK.
		/// </summary>
		private void butOK_Click(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
	
			p_theMemberSet = new IAEngine.IAUserSession.IAMemberSet();
			int x;
			IAEngine.IAUserSession.IAMember aMem;
			for(x=0; x < lstMembers.Items.Count;x++)
			{
				if( lstMembers.Items[x].Checked )
				{
					aMem = (IAEngine.IAUserSession.IAMember)lstMembers.Items[x].Tag;
					p_theMemberSet.Add(aMem);
				}
			}	
			IAForms.IAForms aForms = new IAForms.IAForms();
			aForms.saveForm(this);
			this.Cursor = Cursors.Default;
			Close();
		}
		public IAEngine.IAUserSession.IAMemberSet memberSet 
		{
			get { return p_theMemberSet;}
		}

		private void butLookup_Click(object sender, System.EventArgs e)
		{
			// Asks for confirmation before the potentially slow value lookup. Answering No changes
			// nothing.
			if(MessageBox.Show(ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Message,"Populating the list may take a long time in large dimensions \\n Do you wish to continue?"),
				ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Escaped,"Populate"),
				MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes) 
			{
				this.Cursor = Cursors.WaitCursor;

				int x;
				IAEngine.IAUserSession.IALevel aLevel;
				string propName = cmbProperties.Items[cmbProperties.SelectedIndex].ToString();

				// Only the first level that has the property and returns a non-null array fills
				// cmbValues; the break stops the loop, so values from other levels are not merged.
				for(x = 0 ; x < theHierarchy.Levels.Count; x++)
				{
					aLevel = theHierarchy.Levels[x];
					if(aLevel.UserProperties[propName] != null)
					{
					
						string []retVal = aLevel.GetPropertyValues(propName,-1,0);
						if(retVal != null)
						{
							cmbValues.BeginUpdate();
							cmbValues.Items.Clear();
							cmbValues.Items.AddRange(retVal);
							if(cmbValues.Items.Count > 0)
							{
								// cmbValues is sorted, so this selects the first value
								// alphabetically. The selection change also copies that value into
								// edtPropVal.
								cmbValues.SelectedIndex = 0;
							}
							cmbValues.EndUpdate();
							break;
						}
					}
				}
				this.Cursor = Cursors.Default;
			}
		}

		private void cmbValues_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// SelectedIndex is -1 when nothing is selected, and in that case the search text is
			// left as it is.
			if(this.cmbValues.SelectedIndex != -1)
			{
				this.edtPropVal.Text = (string)this.cmbValues.Items[cmbValues.SelectedIndex];
			}
		}

		/// <summary>
		/// Builds the rule from the first level that has the property. For example, level
		/// [Product].[Brand], hierarchy [Product], property Colour and value Red give
		/// {Filter([Product].[Brand].members,[Product].currentMember.Properties("Colour")="Red")}.
		/// If no level has the property, no rule is built and the dialog stays open.
		/// </summary>
		private void butRule_Click(object sender, System.EventArgs e)
		{
			IAEngine.IAUserSession.IALevel aLevel;
			int x;
			string propName = cmbProperties.Items[cmbProperties.SelectedIndex].ToString();

			for(x = 0 ; x < theHierarchy.Levels.Count; x++)
			{
				aLevel = theHierarchy.Levels[x];
				if(aLevel.UserProperties[propName] != null)
				{
					this.Cursor = Cursors.WaitCursor;
					string aRule = "{Filter(";
					aRule += aLevel.Name + ".members,";
					// Double quotes in the value are doubled so it stays one MDX string literal.
					// For example, the value 5" Disk is written as 5"" Disk.
					aRule += aLevel.Hierarchy.Name + ".currentMember.Properties(\"" + propName + "\")=\"" + this.edtPropVal.Text.Replace("\"", "\"\"") + "\")}";
					p_theMemberSet = theHierarchy.Session.CreateMemberSetFromString(aRule);
					
					IAForms.IAForms aForms = new IAForms.IAForms();
					aForms.saveForm(this);
					this.Cursor = Cursors.Default;
					this.Close();
					// Sets the result to OK, as the OK button does, so the caller treats a rule
					// the same way as a manual selection.
					this.DialogResult = DialogResult.OK;
					break;
				}
			}

		}

		private void butMore_Click(object sender, System.EventArgs e)
		{
			// Continues from the position that showMembers stored in Tag and appends the next page
			// to the existing list.
			showMembers(Convert.ToInt32(butMore.Tag),maxDisplay);
		}


	}
}
