namespace Sage.CrmOtlPlugin
{
    partial class CrmSOSF_ViewConflictsForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private bool DetailsVisible;  //Sets the view Details vizible/invizible at the beggining of the application

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            fButtons = new System.Windows.Forms.Panel();
            this.fButtonClose = new System.Windows.Forms.Button();
            this.fButtonHelp = new System.Windows.Forms.Button();
            this.fButtonCopyDetails = new System.Windows.Forms.Button();
            this.fButtonDeleteSelected = new System.Windows.Forms.Button();
            this.fBottomBorderPanel = new System.Windows.Forms.Panel();
            this.fButtonClearLog = new System.Windows.Forms.Button();
            this.fHeader = new System.Windows.Forms.Label();
            this.fConflicstHeadersPanel = new System.Windows.Forms.Panel();
            this.fConflictsHeaderGrid = new System.Windows.Forms.DataGridView();
            this.fConflictHeadersHeader = new System.Windows.Forms.Label();
            this.fConflictDetailContainerPanel = new System.Windows.Forms.Panel();
            this.fConflictDetailsPanel = new System.Windows.Forms.Panel();
            this.fConflictDetailsSplitter = new System.Windows.Forms.SplitContainer();
            this.fConflictDetailsGrid = new System.Windows.Forms.DataGridView();
            this.fConflictFNCol_TrafficLight = new System.Windows.Forms.DataGridViewImageColumn();
            this.fConflictFNCol_FieldName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.FConflictFieldsSettingsPanel = new System.Windows.Forms.Panel();
            this.fOnlyDifferentCheckbox = new System.Windows.Forms.CheckBox();
            this.fHideEpmtyCheckbox = new System.Windows.Forms.CheckBox();
            this.fConflictFieldsHeader = new System.Windows.Forms.Label();
            this.fConflictValuesSplitter = new System.Windows.Forms.SplitContainer();
            this.fCrmValEdit = new System.Windows.Forms.TextBox();
            this.fCrmValHeader = new System.Windows.Forms.Label();
            this.fOtlValEdit = new System.Windows.Forms.TextBox();
            this.fOtlValHeader = new System.Windows.Forms.Label();
            this.fConflictDetailsHeaderPanel = new System.Windows.Forms.Panel();
            this.fButtonShowDetails = new System.Windows.Forms.Button();
            this.fConflictDetailsHelplabel = new System.Windows.Forms.Label();
            this.fConflictDetailsLabel = new System.Windows.Forms.Label();
            this.prireRen = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fHeaderCol_LogDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fHeaderCol_ModifiedBy = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fHeaderCol_TypeOfObject = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fHeaderCol_Description = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fHeaderCol_WhoWon = new System.Windows.Forms.DataGridViewTextBoxColumn();
            fButtons.SuspendLayout();
            this.fConflicstHeadersPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fConflictsHeaderGrid)).BeginInit();
            this.fConflictDetailContainerPanel.SuspendLayout();
            this.fConflictDetailsPanel.SuspendLayout();
            this.fConflictDetailsSplitter.Panel1.SuspendLayout();
            this.fConflictDetailsSplitter.Panel2.SuspendLayout();
            this.fConflictDetailsSplitter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fConflictDetailsGrid)).BeginInit();
            this.FConflictFieldsSettingsPanel.SuspendLayout();
            this.fConflictValuesSplitter.Panel1.SuspendLayout();
            this.fConflictValuesSplitter.Panel2.SuspendLayout();
            this.fConflictValuesSplitter.SuspendLayout();
            this.fConflictDetailsHeaderPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // fButtons
            //
            fButtons.CausesValidation = false;
            fButtons.Controls.Add(this.fButtonClose);
            fButtons.Controls.Add(this.fButtonHelp);
            fButtons.Controls.Add(this.fButtonCopyDetails);
            fButtons.Controls.Add(this.fButtonDeleteSelected);
            fButtons.Controls.Add(this.fBottomBorderPanel);
            fButtons.Controls.Add(this.fButtonClearLog);
            fButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            fButtons.ForeColor = System.Drawing.SystemColors.ControlText;
            fButtons.Location = new System.Drawing.Point(0, 527);
            fButtons.Name = "fButtons";
            fButtons.Size = new System.Drawing.Size(792, 46);
            fButtons.TabIndex = 1;
            // 
            // fButtonClose
            // 
            this.fButtonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.fButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.fButtonClose.Location = new System.Drawing.Point(684, 14);
            this.fButtonClose.Name = "fButtonClose";
            this.fButtonClose.Size = new System.Drawing.Size(100, 25);
            this.fButtonClose.TabIndex = 9;
            this.fButtonClose.Text = "fButtonClose";
            this.fButtonClose.UseVisualStyleBackColor = true;
            this.fButtonClose.Click += new System.EventHandler(this.fButtonClose_Click);
            // 
            // fButtonHelp
            // 
            this.fButtonHelp.Location = new System.Drawing.Point(407, 14);
            this.fButtonHelp.Name = "fButtonHelp";
            this.fButtonHelp.Size = new System.Drawing.Size(125, 25);
            this.fButtonHelp.TabIndex = 8;
            this.fButtonHelp.Text = "fButtonHelp";
            this.fButtonHelp.UseVisualStyleBackColor = true;
            this.fButtonHelp.Click += new System.EventHandler(this.fButtonHelp_Click);
            // 
            // fButtonCopyDetails
            // 
            this.fButtonCopyDetails.Location = new System.Drawing.Point(274, 14);
            this.fButtonCopyDetails.Name = "fButtonCopyDetails";
            this.fButtonCopyDetails.Size = new System.Drawing.Size(125, 25);
            this.fButtonCopyDetails.TabIndex = 7;
            this.fButtonCopyDetails.Text = "fButtonCopyDetails";
            this.fButtonCopyDetails.UseVisualStyleBackColor = true;
            this.fButtonCopyDetails.Click += new System.EventHandler(this.fButtonCopyDetails_Click);
            // 
            // fButtonDeleteSelected
            // 
            this.fButtonDeleteSelected.Location = new System.Drawing.Point(141, 14);
            this.fButtonDeleteSelected.Name = "fButtonDeleteSelected";
            this.fButtonDeleteSelected.Size = new System.Drawing.Size(125, 25);
            this.fButtonDeleteSelected.TabIndex = 6;
            this.fButtonDeleteSelected.Text = "fButtonDeleteSelected";
            this.fButtonDeleteSelected.UseVisualStyleBackColor = true;
            this.fButtonDeleteSelected.Click += new System.EventHandler(this.fButtonDeleteSelected_Click);
            // 
            // fBottomBorderPanel
            // 
            this.fBottomBorderPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.fBottomBorderPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.fBottomBorderPanel.Location = new System.Drawing.Point(16, 5);
            this.fBottomBorderPanel.Name = "fBottomBorderPanel";
            this.fBottomBorderPanel.Size = new System.Drawing.Size(760, 4);
            this.fBottomBorderPanel.TabIndex = 5;
            // 
            // fButtonClearLog
            // 
            this.fButtonClearLog.Location = new System.Drawing.Point(8, 14);
            this.fButtonClearLog.Name = "fButtonClearLog";
            this.fButtonClearLog.Size = new System.Drawing.Size(125, 25);
            this.fButtonClearLog.TabIndex = 4;
            this.fButtonClearLog.Text = "fButtonClearLog";
            this.fButtonClearLog.UseVisualStyleBackColor = true;
            this.fButtonClearLog.Click += new System.EventHandler(this.fButtonClearLog_Click);
            // 
            // fHeader
            // 
            this.fHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.fHeader.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fHeader.Location = new System.Drawing.Point(0, 0);
            this.fHeader.Name = "fHeader";
            this.fHeader.Size = new System.Drawing.Size(792, 41);
            this.fHeader.TabIndex = 2;
            this.fHeader.Text = "fHeader";
            this.fHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // fConflicstHeadersPanel
            // 
            this.fConflicstHeadersPanel.Controls.Add(this.fConflictsHeaderGrid);
            this.fConflicstHeadersPanel.Controls.Add(this.fConflictHeadersHeader);
            this.fConflicstHeadersPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fConflicstHeadersPanel.Location = new System.Drawing.Point(0, 41);
            this.fConflicstHeadersPanel.Name = "fConflicstHeadersPanel";
            this.fConflicstHeadersPanel.Size = new System.Drawing.Size(792, 128);
            this.fConflicstHeadersPanel.TabIndex = 11;
            // 
            // fConflictsHeaderGrid
            // 
            this.fConflictsHeaderGrid.AllowUserToAddRows = false;
            this.fConflictsHeaderGrid.AllowUserToDeleteRows = false;
            this.fConflictsHeaderGrid.AllowUserToResizeColumns = false;
            this.fConflictsHeaderGrid.AllowUserToResizeRows = false;
            this.fConflictsHeaderGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.fConflictsHeaderGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
            this.fConflictsHeaderGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.fConflictsHeaderGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.fHeaderCol_LogDate,
            this.fHeaderCol_ModifiedBy,
            this.fHeaderCol_TypeOfObject,
            this.fHeaderCol_Description,
            this.fHeaderCol_WhoWon});
            this.fConflictsHeaderGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fConflictsHeaderGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.fConflictsHeaderGrid.Location = new System.Drawing.Point(0, 20);
            this.fConflictsHeaderGrid.MultiSelect = false;
            this.fConflictsHeaderGrid.Name = "fConflictsHeaderGrid";
            this.fConflictsHeaderGrid.ReadOnly = true;
            this.fConflictsHeaderGrid.RowHeadersVisible = false;
            this.fConflictsHeaderGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.fConflictsHeaderGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.fConflictsHeaderGrid.Size = new System.Drawing.Size(792, 108);
            this.fConflictsHeaderGrid.TabIndex = 5;
            this.fConflictsHeaderGrid.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.fConflictsHeaderGrid_RowEnter);
            this.fConflictsHeaderGrid.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.fConflictsHeaderGrid_DataBindingComplete);
            // 
            // fConflictHeadersHeader
            // 
            this.fConflictHeadersHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.fConflictHeadersHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fConflictHeadersHeader.Location = new System.Drawing.Point(0, 0);
            this.fConflictHeadersHeader.Name = "fConflictHeadersHeader";
            this.fConflictHeadersHeader.Size = new System.Drawing.Size(792, 20);
            this.fConflictHeadersHeader.TabIndex = 4;
            this.fConflictHeadersHeader.Text = "fConflictHeadersHeader";
            this.fConflictHeadersHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // fConflictDetailContainerPanel
            // 
            this.fConflictDetailContainerPanel.AutoSize = true;
            this.fConflictDetailContainerPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.fConflictDetailContainerPanel.Controls.Add(this.fConflictDetailsPanel);
            this.fConflictDetailContainerPanel.Controls.Add(this.fConflictDetailsHeaderPanel);
            this.fConflictDetailContainerPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.fConflictDetailContainerPanel.Location = new System.Drawing.Point(0, 169);
            this.fConflictDetailContainerPanel.Name = "fConflictDetailContainerPanel";
            this.fConflictDetailContainerPanel.Size = new System.Drawing.Size(792, 358);
            this.fConflictDetailContainerPanel.TabIndex = 14;
            // 
            // fConflictDetailsPanel
            // 
            this.fConflictDetailsPanel.Controls.Add(this.fConflictDetailsSplitter);
            this.fConflictDetailsPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.fConflictDetailsPanel.Location = new System.Drawing.Point(0, 66);
            this.fConflictDetailsPanel.Name = "fConflictDetailsPanel";
            this.fConflictDetailsPanel.Size = new System.Drawing.Size(792, 292);
            this.fConflictDetailsPanel.TabIndex = 11;
            // 
            // fConflictDetailsSplitter
            // 
            this.fConflictDetailsSplitter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fConflictDetailsSplitter.Location = new System.Drawing.Point(0, 0);
            this.fConflictDetailsSplitter.Margin = new System.Windows.Forms.Padding(0);
            this.fConflictDetailsSplitter.Name = "fConflictDetailsSplitter";
            // 
            // fConflictDetailsSplitter.Panel1
            // 
            this.fConflictDetailsSplitter.Panel1.Controls.Add(this.fConflictDetailsGrid);
            this.fConflictDetailsSplitter.Panel1.Controls.Add(this.FConflictFieldsSettingsPanel);
            this.fConflictDetailsSplitter.Panel1.Controls.Add(this.fConflictFieldsHeader);
            this.fConflictDetailsSplitter.Panel1MinSize = 150;
            // 
            // fConflictDetailsSplitter.Panel2
            // 
            this.fConflictDetailsSplitter.Panel2.Controls.Add(this.fConflictValuesSplitter);
            this.fConflictDetailsSplitter.Size = new System.Drawing.Size(792, 292);
            this.fConflictDetailsSplitter.SplitterDistance = 291;
            this.fConflictDetailsSplitter.TabIndex = 0;
            // 
            // fConflictDetailsGrid
            // 
            this.fConflictDetailsGrid.AllowUserToAddRows = false;
            this.fConflictDetailsGrid.AllowUserToDeleteRows = false;
            this.fConflictDetailsGrid.AllowUserToResizeColumns = false;
            this.fConflictDetailsGrid.AllowUserToResizeRows = false;
            this.fConflictDetailsGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
            this.fConflictDetailsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.fConflictDetailsGrid.ColumnHeadersVisible = false;
            this.fConflictDetailsGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.fConflictFNCol_TrafficLight,
            this.fConflictFNCol_FieldName});
            this.fConflictDetailsGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fConflictDetailsGrid.Location = new System.Drawing.Point(0, 20);
            this.fConflictDetailsGrid.MultiSelect = false;
            this.fConflictDetailsGrid.Name = "fConflictDetailsGrid";
            this.fConflictDetailsGrid.ReadOnly = true;
            this.fConflictDetailsGrid.RowHeadersVisible = false;
            this.fConflictDetailsGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.fConflictDetailsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.fConflictDetailsGrid.Size = new System.Drawing.Size(291, 223);
            this.fConflictDetailsGrid.TabIndex = 6;
            this.fConflictDetailsGrid.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.fConflictDetailsGrid_RowEnter);
            this.fConflictDetailsGrid.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.fConflictDetailsGrid_DataBindingComplete);
            // 
            // fConflictFNCol_TrafficLight
            // 
            this.fConflictFNCol_TrafficLight.HeaderText = "fConflictColsCol_TrafficLight";
            this.fConflictFNCol_TrafficLight.MinimumWidth = 15;
            this.fConflictFNCol_TrafficLight.Name = "fConflictFNCol_TrafficLight";
            this.fConflictFNCol_TrafficLight.ReadOnly = true;
            this.fConflictFNCol_TrafficLight.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.fConflictFNCol_TrafficLight.Width = 15;
            // 
            // fConflictFNCol_FieldName
            // 
            this.fConflictFNCol_FieldName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.fConflictFNCol_FieldName.DataPropertyName = "FieldName";
            this.fConflictFNCol_FieldName.HeaderText = "fConflictFNCol_FIELDNAME";
            this.fConflictFNCol_FieldName.Name = "fConflictFNCol_FieldName";
            this.fConflictFNCol_FieldName.ReadOnly = true;
            // 
            // FConflictFieldsSettingsPanel
            // 
            this.FConflictFieldsSettingsPanel.Controls.Add(this.fOnlyDifferentCheckbox);
            this.FConflictFieldsSettingsPanel.Controls.Add(this.fHideEpmtyCheckbox);
            this.FConflictFieldsSettingsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.FConflictFieldsSettingsPanel.Location = new System.Drawing.Point(0, 243);
            this.FConflictFieldsSettingsPanel.Name = "FConflictFieldsSettingsPanel";
            this.FConflictFieldsSettingsPanel.Size = new System.Drawing.Size(291, 49);
            this.FConflictFieldsSettingsPanel.TabIndex = 7;
            // 
            // fOnlyDifferentCheckbox
            // 
            this.fOnlyDifferentCheckbox.AutoSize = true;
            this.fOnlyDifferentCheckbox.Location = new System.Drawing.Point(8, 29);
            this.fOnlyDifferentCheckbox.Name = "fOnlyDifferentCheckbox";
            this.fOnlyDifferentCheckbox.Size = new System.Drawing.Size(138, 17);
            this.fOnlyDifferentCheckbox.TabIndex = 1;
            this.fOnlyDifferentCheckbox.Text = "fOnlyDifferentCheckbox";
            this.fOnlyDifferentCheckbox.UseVisualStyleBackColor = true;
            this.fOnlyDifferentCheckbox.CheckedChanged += new System.EventHandler(this.onFilterChanged);
            // 
            // fHideEpmtyCheckbox
            // 
            this.fHideEpmtyCheckbox.AutoSize = true;
            this.fHideEpmtyCheckbox.Location = new System.Drawing.Point(8, 6);
            this.fHideEpmtyCheckbox.Name = "fHideEpmtyCheckbox";
            this.fHideEpmtyCheckbox.Size = new System.Drawing.Size(128, 17);
            this.fHideEpmtyCheckbox.TabIndex = 0;
            this.fHideEpmtyCheckbox.Text = "fHideEpmtyCheckbox";
            this.fHideEpmtyCheckbox.UseVisualStyleBackColor = true;
            this.fHideEpmtyCheckbox.CheckedChanged += new System.EventHandler(this.onFilterChanged);
            // 
            // fConflictFieldsHeader
            // 
            this.fConflictFieldsHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.fConflictFieldsHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fConflictFieldsHeader.Location = new System.Drawing.Point(0, 0);
            this.fConflictFieldsHeader.Name = "fConflictFieldsHeader";
            this.fConflictFieldsHeader.Size = new System.Drawing.Size(291, 20);
            this.fConflictFieldsHeader.TabIndex = 5;
            this.fConflictFieldsHeader.Text = "fConflictFieldsHeader";
            this.fConflictFieldsHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // fConflictValuesSplitter
            // 
            this.fConflictValuesSplitter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fConflictValuesSplitter.Location = new System.Drawing.Point(0, 0);
            this.fConflictValuesSplitter.Name = "fConflictValuesSplitter";
            this.fConflictValuesSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // fConflictValuesSplitter.Panel1
            // 
            this.fConflictValuesSplitter.Panel1.Controls.Add(this.fCrmValEdit);
            this.fConflictValuesSplitter.Panel1.Controls.Add(this.fCrmValHeader);
            this.fConflictValuesSplitter.Panel1MinSize = 50;
            // 
            // fConflictValuesSplitter.Panel2
            // 
            this.fConflictValuesSplitter.Panel2.Controls.Add(this.fOtlValEdit);
            this.fConflictValuesSplitter.Panel2.Controls.Add(this.fOtlValHeader);
            this.fConflictValuesSplitter.Size = new System.Drawing.Size(497, 292);
            this.fConflictValuesSplitter.SplitterDistance = 144;
            this.fConflictValuesSplitter.TabIndex = 0;
            // 
            // fCrmValEdit
            // 
            this.fCrmValEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.fCrmValEdit.Location = new System.Drawing.Point(0, 20);
            this.fCrmValEdit.Multiline = true;
            this.fCrmValEdit.Name = "fCrmValEdit";
            this.fCrmValEdit.ReadOnly = true;
            this.fCrmValEdit.Size = new System.Drawing.Size(497, 124);
            this.fCrmValEdit.TabIndex = 7;
            // 
            // fCrmValHeader
            // 
            this.fCrmValHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.fCrmValHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fCrmValHeader.Location = new System.Drawing.Point(0, 0);
            this.fCrmValHeader.Name = "fCrmValHeader";
            this.fCrmValHeader.Size = new System.Drawing.Size(497, 20);
            this.fCrmValHeader.TabIndex = 6;
            this.fCrmValHeader.Text = "fCrmValHeader";
            this.fCrmValHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // fOtlValEdit
            // 
            this.fOtlValEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.fOtlValEdit.Location = new System.Drawing.Point(0, 20);
            this.fOtlValEdit.Multiline = true;
            this.fOtlValEdit.Name = "fOtlValEdit";
            this.fOtlValEdit.ReadOnly = true;
            this.fOtlValEdit.Size = new System.Drawing.Size(497, 124);
            this.fOtlValEdit.TabIndex = 8;
            // 
            // fOtlValHeader
            // 
            this.fOtlValHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.fOtlValHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fOtlValHeader.Location = new System.Drawing.Point(0, 0);
            this.fOtlValHeader.Name = "fOtlValHeader";
            this.fOtlValHeader.Size = new System.Drawing.Size(497, 20);
            this.fOtlValHeader.TabIndex = 6;
            this.fOtlValHeader.Text = "fOtlValHeader";
            this.fOtlValHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // fConflictDetailsHeaderPanel
            // 
            this.fConflictDetailsHeaderPanel.Controls.Add(this.fButtonShowDetails);
            this.fConflictDetailsHeaderPanel.Controls.Add(this.fConflictDetailsHelplabel);
            this.fConflictDetailsHeaderPanel.Controls.Add(this.fConflictDetailsLabel);
            this.fConflictDetailsHeaderPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.fConflictDetailsHeaderPanel.Location = new System.Drawing.Point(0, 0);
            this.fConflictDetailsHeaderPanel.Name = "fConflictDetailsHeaderPanel";
            this.fConflictDetailsHeaderPanel.Size = new System.Drawing.Size(792, 66);
            this.fConflictDetailsHeaderPanel.TabIndex = 9;
            // 
            // fButtonShowDetails
            // 
            this.fButtonShowDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.fButtonShowDetails.Location = new System.Drawing.Point(684, 4);
            this.fButtonShowDetails.Name = "fButtonShowDetails";
            this.fButtonShowDetails.Size = new System.Drawing.Size(100, 25);
            this.fButtonShowDetails.TabIndex = 10;
            this.fButtonShowDetails.Text = "fButtonShowDetails";
            this.fButtonShowDetails.UseVisualStyleBackColor = true;
            this.fButtonShowDetails.Click += new System.EventHandler(this.fButtonShowDetails_Click);
            // 
            // fConflictDetailsHelplabel
            // 
            this.fConflictDetailsHelplabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.fConflictDetailsHelplabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fConflictDetailsHelplabel.Location = new System.Drawing.Point(0, 29);
            this.fConflictDetailsHelplabel.Name = "fConflictDetailsHelplabel";
            this.fConflictDetailsHelplabel.Size = new System.Drawing.Size(792, 29);
            this.fConflictDetailsHelplabel.TabIndex = 11;
            this.fConflictDetailsHelplabel.Text = "fConflictDetailsHelplabel";
            this.fConflictDetailsHelplabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // fConflictDetailsLabel
            // 
            this.fConflictDetailsLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.fConflictDetailsLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.fConflictDetailsLabel.Location = new System.Drawing.Point(0, 0);
            this.fConflictDetailsLabel.Name = "fConflictDetailsLabel";
            this.fConflictDetailsLabel.Size = new System.Drawing.Size(792, 29);
            this.fConflictDetailsLabel.TabIndex = 5;
            this.fConflictDetailsLabel.Text = "fConflictDetailsLabel";
            this.fConflictDetailsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // prireRen
            // 
            this.prireRen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.prireRen.DataPropertyName = "TypeOfObject";
            this.prireRen.FillWeight = 16.12903F;
            this.prireRen.HeaderText = "TypeOfObject";
            this.prireRen.Name = "prireRen";
            // 
            // fHeaderCol_LogDate
            // 
            this.fHeaderCol_LogDate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.fHeaderCol_LogDate.DataPropertyName = "LogDate";
            this.fHeaderCol_LogDate.HeaderText = "LogDate";
            this.fHeaderCol_LogDate.Name = "fHeaderCol_LogDate";
            this.fHeaderCol_LogDate.ReadOnly = true;
            this.fHeaderCol_LogDate.Width = 73;
            // 
            // fHeaderCol_ModifiedBy
            // 
            this.fHeaderCol_ModifiedBy.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.fHeaderCol_ModifiedBy.DataPropertyName = "ModifiedBy";
            this.fHeaderCol_ModifiedBy.FillWeight = 351.6129F;
            this.fHeaderCol_ModifiedBy.HeaderText = "ModifiedBy";
            this.fHeaderCol_ModifiedBy.Name = "fHeaderCol_ModifiedBy";
            this.fHeaderCol_ModifiedBy.ReadOnly = true;
            this.fHeaderCol_ModifiedBy.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.fHeaderCol_ModifiedBy.Width = 150;
            // 
            // fHeaderCol_TypeOfObject
            // 
            this.fHeaderCol_TypeOfObject.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.fHeaderCol_TypeOfObject.FillWeight = 16.12903F;
            this.fHeaderCol_TypeOfObject.HeaderText = "TypeOfObject";
            this.fHeaderCol_TypeOfObject.Name = "fHeaderCol_TypeOfObject";
            this.fHeaderCol_TypeOfObject.ReadOnly = true;
            this.fHeaderCol_TypeOfObject.Width = 98;
            // 
            // fHeaderCol_Description
            // 
            this.fHeaderCol_Description.DataPropertyName = "Description";
            this.fHeaderCol_Description.FillWeight = 16.12903F;
            this.fHeaderCol_Description.HeaderText = "Description";
            this.fHeaderCol_Description.Name = "fHeaderCol_Description";
            this.fHeaderCol_Description.ReadOnly = true;
            // 
            // fHeaderCol_WhoWon
            // 
            this.fHeaderCol_WhoWon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.fHeaderCol_WhoWon.FillWeight = 16.12903F;
            this.fHeaderCol_WhoWon.HeaderText = "WhoWon";
            this.fHeaderCol_WhoWon.Name = "fHeaderCol_WhoWon";
            this.fHeaderCol_WhoWon.ReadOnly = true;
            this.fHeaderCol_WhoWon.Width = 78;
            // 
            // CrmSOSF_ViewConflictsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.fButtonClose;
            this.ClientSize = new System.Drawing.Size(792, 573);
            this.Controls.Add(this.fConflicstHeadersPanel);
            this.Controls.Add(this.fConflictDetailContainerPanel);
            this.Controls.Add(this.fHeader);
            this.Controls.Add(fButtons);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(800, 600);
            this.Name = "CrmSOSF_ViewConflictsForm";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "CrmSOSF_ViewConflictsForm";
            this.Shown += new System.EventHandler(this.CrmSOSF_ViewConflictsForm_Shown);
            fButtons.ResumeLayout(false);
            this.fConflicstHeadersPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.fConflictsHeaderGrid)).EndInit();
            this.fConflictDetailContainerPanel.ResumeLayout(false);
            this.fConflictDetailsPanel.ResumeLayout(false);
            this.fConflictDetailsSplitter.Panel1.ResumeLayout(false);
            this.fConflictDetailsSplitter.Panel2.ResumeLayout(false);
            this.fConflictDetailsSplitter.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.fConflictDetailsGrid)).EndInit();
            this.FConflictFieldsSettingsPanel.ResumeLayout(false);
            this.FConflictFieldsSettingsPanel.PerformLayout();
            this.fConflictValuesSplitter.Panel1.ResumeLayout(false);
            this.fConflictValuesSplitter.Panel1.PerformLayout();
            this.fConflictValuesSplitter.Panel2.ResumeLayout(false);
            this.fConflictValuesSplitter.Panel2.PerformLayout();
            this.fConflictValuesSplitter.ResumeLayout(false);
            this.fConflictDetailsHeaderPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Panel fButtons;
        private System.Windows.Forms.Button fButtonClose;
        private System.Windows.Forms.Panel fBottomBorderPanel;
        private System.Windows.Forms.Button fButtonClearLog;
        private System.Windows.Forms.Label fHeader;
        private System.Windows.Forms.Panel fConflicstHeadersPanel;
        private System.Windows.Forms.DataGridView fConflictsHeaderGrid;
        private System.Windows.Forms.Label fConflictHeadersHeader;
        private System.Windows.Forms.Panel fConflictDetailContainerPanel;
        private System.Windows.Forms.Panel fConflictDetailsPanel;
        private System.Windows.Forms.SplitContainer fConflictDetailsSplitter;
        private System.Windows.Forms.DataGridViewImageColumn fConflictFNCol_TrafficLight;
        private System.Windows.Forms.DataGridViewTextBoxColumn fConflictFNCol_FieldName;
        private System.Windows.Forms.DataGridViewTextBoxColumn prireRen;
        private System.Windows.Forms.DataGridViewTextBoxColumn fHeaderCol_LogDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn fHeaderCol_ModifiedBy;
        private System.Windows.Forms.DataGridViewTextBoxColumn fHeaderCol_TypeOfObject;
        private System.Windows.Forms.DataGridViewTextBoxColumn fHeaderCol_Description;
        private System.Windows.Forms.DataGridViewTextBoxColumn fHeaderCol_WhoWon;
        private System.Windows.Forms.Label fConflictFieldsHeader;
        private System.Windows.Forms.CheckBox fOnlyDifferentCheckbox;
        private System.Windows.Forms.CheckBox fHideEpmtyCheckbox;
        private System.Windows.Forms.Button fButtonHelp;
        private System.Windows.Forms.Button fButtonCopyDetails;
        private System.Windows.Forms.Button fButtonDeleteSelected;
        private System.Windows.Forms.DataGridView fConflictDetailsGrid;
        private System.Windows.Forms.SplitContainer fConflictValuesSplitter;
        private System.Windows.Forms.TextBox fCrmValEdit;
        private System.Windows.Forms.Label fCrmValHeader;
        private System.Windows.Forms.TextBox fOtlValEdit;
        private System.Windows.Forms.Label fOtlValHeader;
        private System.Windows.Forms.Panel fConflictDetailsHeaderPanel;
        private System.Windows.Forms.Panel FConflictFieldsSettingsPanel;
        private System.Windows.Forms.Button fButtonShowDetails;
        private System.Windows.Forms.Label fConflictDetailsLabel;
        private System.Windows.Forms.Label fConflictDetailsHelplabel;
    }
}
