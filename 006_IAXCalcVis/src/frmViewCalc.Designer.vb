Partial Class frmViewCalc
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents trvTuple As System.Windows.Forms.TreeView
    Friend WithEvents butCopy As System.Windows.Forms.Button
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents txtValues As IARichText.IARichText
    Friend WithEvents imgIcons As System.Windows.Forms.ImageList
    Friend WithEvents colMember As System.Data.DataColumn
    Friend WithEvents colOldValue As System.Data.DataColumn
    Friend WithEvents colNewValue As System.Data.DataColumn
    Friend WithEvents txtFormula As IARichText.IARichText
    Friend WithEvents butStep As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabFormula As System.Windows.Forms.TabPage
    Friend WithEvents tabAuditing As System.Windows.Forms.TabPage
    Friend WithEvents lblCurrentView As System.Windows.Forms.Label
    Friend WithEvents lblFormula As System.Windows.Forms.Label
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents pnlStack As System.Windows.Forms.Panel
    Friend WithEvents pnlMembers As System.Windows.Forms.Panel
    Friend WithEvents pnlFormula As System.Windows.Forms.Panel
    Friend WithEvents pnlValues As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents butNext As System.Windows.Forms.Button
    Friend WithEvents tmrWait As System.Windows.Forms.Timer
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents setEditable As System.Data.DataSet
    Friend WithEvents dvwEditable As System.Data.DataView
    Friend WithEvents grdStatic As System.Windows.Forms.DataGrid
    Friend WithEvents dvwStatic As System.Data.DataView
    Friend WithEvents setStatic As System.Data.DataSet
    Friend WithEvents DataColumn1 As System.Data.DataColumn
    Friend WithEvents DataColumn3 As System.Data.DataColumn
    Friend WithEvents tableValuesE As System.Data.DataTable
    Friend WithEvents tableValuesS As System.Data.DataTable
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter4 As System.Windows.Forms.Splitter
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents grdEditable As System.Windows.Forms.DataGrid
    Friend WithEvents butSubmit As System.Windows.Forms.Button
    Friend WithEvents butReset As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkDebug As System.Windows.Forms.CheckBox
    Friend WithEvents tipInfo As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewCalc))
        Me.trvTuple = New System.Windows.Forms.TreeView
        Me.imgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.butCopy = New System.Windows.Forms.Button
        Me.butClose = New System.Windows.Forms.Button
        Me.lblCurrentView = New System.Windows.Forms.Label
        Me.lblFormula = New System.Windows.Forms.Label
        Me.lblValue = New System.Windows.Forms.Label
        Me.txtValues = New IARichText.IARichText
        Me.setEditable = New System.Data.DataSet
        Me.tableValuesE = New System.Data.DataTable
        Me.colMember = New System.Data.DataColumn
        Me.colOldValue = New System.Data.DataColumn
        Me.colNewValue = New System.Data.DataColumn
        Me.dvwEditable = New System.Data.DataView
        Me.txtFormula = New IARichText.IARichText
        Me.butStep = New System.Windows.Forms.Button
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabFormula = New System.Windows.Forms.TabPage
        Me.pnlMembers = New System.Windows.Forms.Panel
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.pnlFormula = New System.Windows.Forms.Panel
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.pnlValues = New System.Windows.Forms.Panel
        Me.tabAuditing = New System.Windows.Forms.TabPage
        Me.chkDebug = New System.Windows.Forms.CheckBox
        Me.butCancel = New System.Windows.Forms.Button
        Me.butNext = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Splitter3 = New System.Windows.Forms.Splitter
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.grdStatic = New System.Windows.Forms.DataGrid
        Me.dvwStatic = New System.Data.DataView
        Me.tableValuesS = New System.Data.DataTable
        Me.DataColumn1 = New System.Data.DataColumn
        Me.DataColumn3 = New System.Data.DataColumn
        Me.Splitter4 = New System.Windows.Forms.Splitter
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.grdEditable = New System.Windows.Forms.DataGrid
        Me.butSubmit = New System.Windows.Forms.Button
        Me.butReset = New System.Windows.Forms.Button
        Me.pnlStack = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.tmrWait = New System.Windows.Forms.Timer(Me.components)
        Me.setStatic = New System.Data.DataSet
        Me.tipInfo = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.setEditable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tableValuesE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvwEditable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.tabFormula.SuspendLayout()
        Me.pnlMembers.SuspendLayout()
        Me.pnlFormula.SuspendLayout()
        Me.pnlValues.SuspendLayout()
        Me.tabAuditing.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.grdStatic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvwStatic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tableValuesS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.grdEditable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStack.SuspendLayout()
        CType(Me.setStatic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'trvTuple
        '
        Me.trvTuple.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trvTuple.HideSelection = False
        Me.trvTuple.ImageIndex = 0
        Me.trvTuple.ImageList = Me.imgIcons
        Me.trvTuple.Location = New System.Drawing.Point(0, 16)
        Me.trvTuple.Name = "trvTuple"
        Me.trvTuple.SelectedImageIndex = 0
        Me.trvTuple.Size = New System.Drawing.Size(776, 237)
        Me.trvTuple.TabIndex = 0
        '
        'imgIcons
        '
        Me.imgIcons.ImageStream = CType(resources.GetObject("imgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIcons.Images.SetKeyName(0, "")
        Me.imgIcons.Images.SetKeyName(1, "")
        '
        'butCopy
        '
        Me.butCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCopy.Location = New System.Drawing.Point(630, 531)
        Me.butCopy.Name = "butCopy"
        Me.butCopy.Size = New System.Drawing.Size(80, 23)
        Me.butCopy.TabIndex = 3
        Me.butCopy.Text = "Copy &Values"
        '
        'butClose
        '
        Me.butClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butClose.Location = New System.Drawing.Point(718, 531)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(75, 23)
        Me.butClose.TabIndex = 4
        Me.butClose.Text = "&Close"
        '
        'lblCurrentView
        '
        Me.lblCurrentView.Location = New System.Drawing.Point(0, 0)
        Me.lblCurrentView.Name = "lblCurrentView"
        Me.lblCurrentView.Size = New System.Drawing.Size(100, 16)
        Me.lblCurrentView.TabIndex = 5
        Me.lblCurrentView.Text = "Current View"
        '
        'lblFormula
        '
        Me.lblFormula.Location = New System.Drawing.Point(0, 0)
        Me.lblFormula.Name = "lblFormula"
        Me.lblFormula.Size = New System.Drawing.Size(832, 16)
        Me.lblFormula.TabIndex = 6
        Me.lblFormula.Text = "Formula"
        '
        'lblValue
        '
        Me.lblValue.Location = New System.Drawing.Point(0, 0)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(832, 16)
        Me.lblValue.TabIndex = 9
        Me.lblValue.Text = "Values"
        '
        'txtValues
        '
        Me.txtValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValues.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.txtValues.DetectUrls = False
        Me.txtValues.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValues.Location = New System.Drawing.Point(0, 16)
        Me.txtValues.Name = "txtValues"
        Me.txtValues.ReadOnly = True
        Me.txtValues.Size = New System.Drawing.Size(776, 96)
        Me.txtValues.TabIndex = 11
        Me.txtValues.Text = ""
        '
        'setEditable
        '
        Me.setEditable.DataSetName = "NewDataSet"
        Me.setEditable.Locale = New System.Globalization.CultureInfo("en-GB")
        Me.setEditable.Tables.AddRange(New System.Data.DataTable() {Me.tableValuesE})
        '
        'tableValuesE
        '
        Me.tableValuesE.Columns.AddRange(New System.Data.DataColumn() {Me.colMember, Me.colOldValue, Me.colNewValue})
        Me.tableValuesE.TableName = "tableValuesE"
        '
        'colMember
        '
        Me.colMember.Caption = "Member"
        Me.colMember.ColumnName = "Member"
        Me.colMember.ReadOnly = True
        '
        'colOldValue
        '
        Me.colOldValue.Caption = "Old Value"
        Me.colOldValue.ColumnName = "Old Value"
        Me.colOldValue.ReadOnly = True
        '
        'colNewValue
        '
        Me.colNewValue.Caption = "New Value"
        Me.colNewValue.ColumnName = "New Value"
        '
        'dvwEditable
        '
        Me.dvwEditable.AllowDelete = False
        Me.dvwEditable.AllowNew = False
        Me.dvwEditable.Table = Me.tableValuesE
        '
        'txtFormula
        '
        Me.txtFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFormula.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.txtFormula.DetectUrls = False
        Me.txtFormula.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFormula.Location = New System.Drawing.Point(0, 16)
        Me.txtFormula.Name = "txtFormula"
        Me.txtFormula.ReadOnly = True
        Me.txtFormula.Size = New System.Drawing.Size(776, 96)
        Me.txtFormula.TabIndex = 10
        Me.txtFormula.Text = ""
        '
        'butStep
        '
        Me.butStep.Location = New System.Drawing.Point(8, 8)
        Me.butStep.Name = "butStep"
        Me.butStep.Size = New System.Drawing.Size(88, 23)
        Me.butStep.TabIndex = 16
        Me.butStep.Text = "Step Through"
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabFormula)
        Me.tabMain.Controls.Add(Me.tabAuditing)
        Me.tabMain.Location = New System.Drawing.Point(8, 7)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(784, 517)
        Me.tabMain.TabIndex = 19
        '
        'tabFormula
        '
        Me.tabFormula.Controls.Add(Me.pnlMembers)
        Me.tabFormula.Controls.Add(Me.Splitter1)
        Me.tabFormula.Controls.Add(Me.pnlFormula)
        Me.tabFormula.Controls.Add(Me.Splitter2)
        Me.tabFormula.Controls.Add(Me.pnlValues)
        Me.tabFormula.Location = New System.Drawing.Point(4, 22)
        Me.tabFormula.Name = "tabFormula"
        Me.tabFormula.Size = New System.Drawing.Size(776, 491)
        Me.tabFormula.TabIndex = 0
        Me.tabFormula.Text = "Formula"
        '
        'pnlMembers
        '
        Me.pnlMembers.Controls.Add(Me.trvTuple)
        Me.pnlMembers.Controls.Add(Me.lblCurrentView)
        Me.pnlMembers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMembers.Location = New System.Drawing.Point(0, 0)
        Me.pnlMembers.Name = "pnlMembers"
        Me.pnlMembers.Size = New System.Drawing.Size(776, 251)
        Me.pnlMembers.TabIndex = 20
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 251)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(776, 8)
        Me.Splitter1.TabIndex = 21
        Me.Splitter1.TabStop = False
        '
        'pnlFormula
        '
        Me.pnlFormula.Controls.Add(Me.lblFormula)
        Me.pnlFormula.Controls.Add(Me.txtFormula)
        Me.pnlFormula.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFormula.Location = New System.Drawing.Point(0, 259)
        Me.pnlFormula.Name = "pnlFormula"
        Me.pnlFormula.Size = New System.Drawing.Size(776, 112)
        Me.pnlFormula.TabIndex = 20
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter2.Location = New System.Drawing.Point(0, 371)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(776, 8)
        Me.Splitter2.TabIndex = 22
        Me.Splitter2.TabStop = False
        '
        'pnlValues
        '
        Me.pnlValues.Controls.Add(Me.txtValues)
        Me.pnlValues.Controls.Add(Me.lblValue)
        Me.pnlValues.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlValues.Location = New System.Drawing.Point(0, 379)
        Me.pnlValues.Name = "pnlValues"
        Me.pnlValues.Size = New System.Drawing.Size(776, 112)
        Me.pnlValues.TabIndex = 20
        '
        'tabAuditing
        '
        Me.tabAuditing.BackColor = System.Drawing.SystemColors.Control
        Me.tabAuditing.Controls.Add(Me.chkDebug)
        Me.tabAuditing.Controls.Add(Me.butCancel)
        Me.tabAuditing.Controls.Add(Me.butNext)
        Me.tabAuditing.Controls.Add(Me.butStep)
        Me.tabAuditing.Controls.Add(Me.Panel1)
        Me.tabAuditing.Location = New System.Drawing.Point(4, 22)
        Me.tabAuditing.Name = "tabAuditing"
        Me.tabAuditing.Size = New System.Drawing.Size(776, 494)
        Me.tabAuditing.TabIndex = 2
        Me.tabAuditing.Text = "Auditing"
        '
        'chkDebug
        '
        Me.chkDebug.Location = New System.Drawing.Point(272, 8)
        Me.chkDebug.Name = "chkDebug"
        Me.chkDebug.Size = New System.Drawing.Size(200, 24)
        Me.chkDebug.TabIndex = 25
        Me.chkDebug.Text = "Show Debug Window"
        '
        'butCancel
        '
        Me.butCancel.Enabled = False
        Me.butCancel.Location = New System.Drawing.Point(184, 8)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 22
        Me.butCancel.Text = "Cancel"
        '
        'butNext
        '
        Me.butNext.Enabled = False
        Me.butNext.Location = New System.Drawing.Point(104, 8)
        Me.butNext.Name = "butNext"
        Me.butNext.Size = New System.Drawing.Size(75, 23)
        Me.butNext.TabIndex = 21
        Me.butNext.Text = "Next"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.Splitter3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.pnlStack)
        Me.Panel1.Location = New System.Drawing.Point(8, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(760, 448)
        Me.Panel1.TabIndex = 24
        '
        'Splitter3
        '
        Me.Splitter3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter3.Location = New System.Drawing.Point(0, 224)
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(760, 5)
        Me.Splitter3.TabIndex = 22
        Me.Splitter3.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.grdStatic)
        Me.Panel2.Controls.Add(Me.Splitter4)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 224)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(760, 224)
        Me.Panel2.TabIndex = 21
        '
        'grdStatic
        '
        Me.grdStatic.CaptionVisible = False
        Me.grdStatic.DataMember = ""
        Me.grdStatic.DataSource = Me.dvwStatic
        Me.grdStatic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdStatic.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdStatic.Location = New System.Drawing.Point(0, 117)
        Me.grdStatic.Name = "grdStatic"
        Me.grdStatic.PreferredColumnWidth = 100
        Me.grdStatic.RowHeadersVisible = False
        Me.grdStatic.Size = New System.Drawing.Size(760, 107)
        Me.grdStatic.TabIndex = 23
        Me.tipInfo.SetToolTip(Me.grdStatic, "These values cannot be changed")
        '
        'dvwStatic
        '
        Me.dvwStatic.AllowDelete = False
        Me.dvwStatic.AllowNew = False
        Me.dvwStatic.Table = Me.tableValuesS
        '
        'tableValuesS
        '
        Me.tableValuesS.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn3})
        Me.tableValuesS.TableName = "tableValuesS"
        '
        'DataColumn1
        '
        Me.DataColumn1.Caption = "Member"
        Me.DataColumn1.ColumnName = "Member"
        Me.DataColumn1.ReadOnly = True
        '
        'DataColumn3
        '
        Me.DataColumn3.Caption = "Value"
        Me.DataColumn3.ColumnName = "Value"
        Me.DataColumn3.ReadOnly = True
        '
        'Splitter4
        '
        Me.Splitter4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter4.Location = New System.Drawing.Point(0, 112)
        Me.Splitter4.Name = "Splitter4"
        Me.Splitter4.Size = New System.Drawing.Size(760, 5)
        Me.Splitter4.TabIndex = 25
        Me.Splitter4.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.grdEditable)
        Me.Panel3.Controls.Add(Me.butSubmit)
        Me.Panel3.Controls.Add(Me.butReset)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(760, 112)
        Me.Panel3.TabIndex = 24
        '
        'grdEditable
        '
        Me.grdEditable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdEditable.CaptionVisible = False
        Me.grdEditable.DataMember = ""
        Me.grdEditable.DataSource = Me.dvwEditable
        Me.grdEditable.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdEditable.Location = New System.Drawing.Point(0, 8)
        Me.grdEditable.Name = "grdEditable"
        Me.grdEditable.PreferredColumnWidth = 100
        Me.grdEditable.RowHeadersVisible = False
        Me.grdEditable.Size = New System.Drawing.Size(648, 104)
        Me.grdEditable.TabIndex = 13
        Me.tipInfo.SetToolTip(Me.grdEditable, "These values can be edited and submitted for what-if analysis")
        '
        'butSubmit
        '
        Me.butSubmit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butSubmit.Location = New System.Drawing.Point(656, 8)
        Me.butSubmit.Name = "butSubmit"
        Me.butSubmit.Size = New System.Drawing.Size(96, 23)
        Me.butSubmit.TabIndex = 14
        Me.butSubmit.Text = "Submit Values"
        '
        'butReset
        '
        Me.butReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butReset.Location = New System.Drawing.Point(656, 40)
        Me.butReset.Name = "butReset"
        Me.butReset.Size = New System.Drawing.Size(96, 23)
        Me.butReset.TabIndex = 15
        Me.butReset.Text = "Reset Values"
        '
        'pnlStack
        '
        Me.pnlStack.AutoScroll = True
        Me.pnlStack.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlStack.Controls.Add(Me.Panel4)
        Me.pnlStack.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStack.Location = New System.Drawing.Point(0, 0)
        Me.pnlStack.Name = "pnlStack"
        Me.pnlStack.Size = New System.Drawing.Size(760, 224)
        Me.pnlStack.TabIndex = 20
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(756, 220)
        Me.Panel4.TabIndex = 26
        '
        'tmrWait
        '
        '
        'setStatic
        '
        Me.setStatic.DataSetName = "NewDataSet"
        Me.setStatic.Locale = New System.Globalization.CultureInfo("en-GB")
        Me.setStatic.Tables.AddRange(New System.Data.DataTable() {Me.tableValuesS})
        '
        'frmViewCalc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(800, 561)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.butCopy)
        Me.Name = "frmViewCalc"
        Me.Text = "Calculation Viewer"
        CType(Me.setEditable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tableValuesE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvwEditable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.tabFormula.ResumeLayout(False)
        Me.pnlMembers.ResumeLayout(False)
        Me.pnlFormula.ResumeLayout(False)
        Me.pnlValues.ResumeLayout(False)
        Me.tabAuditing.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.grdStatic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvwStatic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tableValuesS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        CType(Me.grdEditable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStack.ResumeLayout(False)
        CType(Me.setStatic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
