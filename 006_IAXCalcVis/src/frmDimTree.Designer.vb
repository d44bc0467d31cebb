<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDimTree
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
    Me.dimTree = New IADimensionTree.IADimensionTree
    Me.butOK = New System.Windows.Forms.Button
    Me.butCancel = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'dimTree
    '
    Me.dimTree.allowMultiSelect = False
    Me.dimTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.dimTree.disableSlicing = False
    Me.dimTree.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.dimTree.Location = New System.Drawing.Point(8, 64)
    Me.dimTree.Name = "dimTree"
    Me.dimTree.selectDescendants = False
    Me.dimTree.Size = New System.Drawing.Size(336, 328)
    Me.dimTree.suppressHierarchy = True
    Me.dimTree.TabIndex = 0
    Me.dimTree.theAxis = Nothing
    Me.dimTree.theDimensionName = Nothing
    '
    'butOK
    '
    Me.butOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butOK.Location = New System.Drawing.Point(272, 400)
    Me.butOK.Name = "butOK"
    Me.butOK.Size = New System.Drawing.Size(75, 23)
    Me.butOK.TabIndex = 1
    Me.butOK.Text = "&OK"
    '
    'butCancel
    '
    Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.butCancel.Location = New System.Drawing.Point(192, 400)
    Me.butCancel.Name = "butCancel"
    Me.butCancel.Size = New System.Drawing.Size(75, 23)
    Me.butCancel.TabIndex = 2
    Me.butCancel.Text = "&Cancel"
    '
    'frmDimTree
    '
    Me.AcceptButton = Me.butOK
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me.butCancel
    Me.ClientSize = New System.Drawing.Size(352, 430)
    Me.Controls.Add(Me.butCancel)
    Me.Controls.Add(Me.butOK)
    Me.Controls.Add(Me.dimTree)
    Me.Name = "frmDimTree"
    Me.Text = "Select Member"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents dimTree As IADimensionTree.IADimensionTree
  Friend WithEvents butOK As System.Windows.Forms.Button
  Friend WithEvents butCancel As System.Windows.Forms.Button
End Class
