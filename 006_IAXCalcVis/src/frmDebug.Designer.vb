<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebug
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.lblPCi = New System.Windows.Forms.Label
    Me.lblRAi = New System.Windows.Forms.Label
    Me.lblRBi = New System.Windows.Forms.Label
    Me.lblRIi = New System.Windows.Forms.Label
    Me.lblInstructioni = New System.Windows.Forms.Label
    Me.butClose = New System.Windows.Forms.Button
    Me.lblPC = New System.Windows.Forms.Label
    Me.lblRA = New System.Windows.Forms.Label
    Me.lblRB = New System.Windows.Forms.Label
    Me.lblRI = New System.Windows.Forms.Label
    Me.lblInstruction = New System.Windows.Forms.Label
    Me.SuspendLayout()
    '
    'lblPCi
    '
    Me.lblPCi.Location = New System.Drawing.Point(8, 8)
    Me.lblPCi.Name = "lblPCi"
    Me.lblPCi.Size = New System.Drawing.Size(64, 23)
    Me.lblPCi.TabIndex = 0
    Me.lblPCi.Text = "PC"
    '
    'lblRAi
    '
    Me.lblRAi.Location = New System.Drawing.Point(8, 40)
    Me.lblRAi.Name = "lblRAi"
    Me.lblRAi.Size = New System.Drawing.Size(64, 23)
    Me.lblRAi.TabIndex = 1
    Me.lblRAi.Text = "RA"
    '
    'lblRBi
    '
    Me.lblRBi.Location = New System.Drawing.Point(8, 72)
    Me.lblRBi.Name = "lblRBi"
    Me.lblRBi.Size = New System.Drawing.Size(64, 23)
    Me.lblRBi.TabIndex = 2
    Me.lblRBi.Text = "RB"
    '
    'lblRIi
    '
    Me.lblRIi.Location = New System.Drawing.Point(8, 104)
    Me.lblRIi.Name = "lblRIi"
    Me.lblRIi.Size = New System.Drawing.Size(64, 23)
    Me.lblRIi.TabIndex = 3
    Me.lblRIi.Text = "RI"
    '
    'lblInstructioni
    '
    Me.lblInstructioni.Location = New System.Drawing.Point(8, 136)
    Me.lblInstructioni.Name = "lblInstructioni"
    Me.lblInstructioni.Size = New System.Drawing.Size(64, 23)
    Me.lblInstructioni.TabIndex = 4
    Me.lblInstructioni.Text = "Instruction"
    '
    'butClose
    '
    Me.butClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.butClose.Location = New System.Drawing.Point(376, 168)
    Me.butClose.Name = "butClose"
    Me.butClose.Size = New System.Drawing.Size(75, 23)
    Me.butClose.TabIndex = 10
    Me.butClose.Text = "&Close"
    '
    'lblPC
    '
    Me.lblPC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
    Me.lblPC.BackColor = System.Drawing.Color.White
    Me.lblPC.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblPC.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblPC.Location = New System.Drawing.Point(72, 8)
    Me.lblPC.Name = "lblPC"
    Me.lblPC.Size = New System.Drawing.Size(376, 23)
    Me.lblPC.TabIndex = 11
    '
    'lblRA
    '
    Me.lblRA.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
    Me.lblRA.BackColor = System.Drawing.Color.White
    Me.lblRA.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblRA.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblRA.Location = New System.Drawing.Point(72, 40)
    Me.lblRA.Name = "lblRA"
    Me.lblRA.Size = New System.Drawing.Size(376, 23)
    Me.lblRA.TabIndex = 12
    '
    'lblRB
    '
    Me.lblRB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
    Me.lblRB.BackColor = System.Drawing.Color.White
    Me.lblRB.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblRB.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblRB.Location = New System.Drawing.Point(72, 72)
    Me.lblRB.Name = "lblRB"
    Me.lblRB.Size = New System.Drawing.Size(376, 23)
    Me.lblRB.TabIndex = 13
    '
    'lblRI
    '
    Me.lblRI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
    Me.lblRI.BackColor = System.Drawing.Color.White
    Me.lblRI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblRI.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblRI.Location = New System.Drawing.Point(72, 104)
    Me.lblRI.Name = "lblRI"
    Me.lblRI.Size = New System.Drawing.Size(376, 23)
    Me.lblRI.TabIndex = 14
    '
    'lblInstruction
    '
    Me.lblInstruction.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
    Me.lblInstruction.BackColor = System.Drawing.Color.White
    Me.lblInstruction.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblInstruction.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblInstruction.Location = New System.Drawing.Point(72, 136)
    Me.lblInstruction.Name = "lblInstruction"
    Me.lblInstruction.Size = New System.Drawing.Size(376, 23)
    Me.lblInstruction.TabIndex = 15
    '
    'frmDebug
    '
    Me.AcceptButton = Me.butClose
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me.butClose
    Me.ClientSize = New System.Drawing.Size(458, 200)
    Me.Controls.Add(Me.lblInstruction)
    Me.Controls.Add(Me.lblRI)
    Me.Controls.Add(Me.lblRB)
    Me.Controls.Add(Me.lblRA)
    Me.Controls.Add(Me.lblPC)
    Me.Controls.Add(Me.butClose)
    Me.Controls.Add(Me.lblInstructioni)
    Me.Controls.Add(Me.lblRIi)
    Me.Controls.Add(Me.lblRBi)
    Me.Controls.Add(Me.lblRAi)
    Me.Controls.Add(Me.lblPCi)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Name = "frmDebug"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents lblPCi As System.Windows.Forms.Label
  Friend WithEvents lblRAi As System.Windows.Forms.Label
  Friend WithEvents lblRBi As System.Windows.Forms.Label
  Friend WithEvents lblRIi As System.Windows.Forms.Label
  Friend WithEvents lblInstructioni As System.Windows.Forms.Label
  Friend WithEvents butClose As System.Windows.Forms.Button
  Friend WithEvents lblPC As System.Windows.Forms.Label
  Friend WithEvents lblRA As System.Windows.Forms.Label
  Friend WithEvents lblRB As System.Windows.Forms.Label
  Friend WithEvents lblRI As System.Windows.Forms.Label
  Friend WithEvents lblInstruction As System.Windows.Forms.Label

End Class
