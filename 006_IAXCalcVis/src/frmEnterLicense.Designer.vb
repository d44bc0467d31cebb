<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterLicense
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
    Me.lblTitle = New System.Windows.Forms.Label
    Me.edtKey = New System.Windows.Forms.TextBox
    Me.butOK = New System.Windows.Forms.Button
    Me.chkDontAsk = New System.Windows.Forms.CheckBox
    Me.SuspendLayout()
    '
    'lblTitle
    '
    Me.lblTitle.Location = New System.Drawing.Point(8, 64)
    Me.lblTitle.Name = "lblTitle"
    Me.lblTitle.Size = New System.Drawing.Size(272, 23)
    Me.lblTitle.TabIndex = 0
    Me.lblTitle.Text = "Please enter your activation key"
    '
    'edtKey
    '
    Me.edtKey.Location = New System.Drawing.Point(8, 80)
    Me.edtKey.Name = "edtKey"
    Me.edtKey.Size = New System.Drawing.Size(272, 20)
    Me.edtKey.TabIndex = 1
    Me.edtKey.Text = ""
    '
    'butOK
    '
    Me.butOK.Location = New System.Drawing.Point(208, 112)
    Me.butOK.Name = "butOK"
    Me.butOK.TabIndex = 2
    Me.butOK.Text = "&OK"
    '
    'chkDontAsk
    '
    Me.chkDontAsk.Location = New System.Drawing.Point(8, 112)
    Me.chkDontAsk.Name = "chkDontAsk"
    Me.chkDontAsk.Size = New System.Drawing.Size(152, 24)
    Me.chkDontAsk.TabIndex = 4
    Me.chkDontAsk.Text = "&Never ask me this again"
    '
    'frmEnterLicense
    '
    Me.AcceptButton = Me.butOK
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(292, 142)
    Me.Controls.Add(Me.chkDontAsk)
    Me.Controls.Add(Me.butOK)
    Me.Controls.Add(Me.edtKey)
    Me.Controls.Add(Me.lblTitle)
    Me.Name = "frmEnterLicense"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Enter License Key"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents lblTitle As System.Windows.Forms.Label
  Friend WithEvents butOK As System.Windows.Forms.Button
  Public WithEvents edtKey As System.Windows.Forms.TextBox
  Friend WithEvents chkDontAsk As System.Windows.Forms.CheckBox
End Class
