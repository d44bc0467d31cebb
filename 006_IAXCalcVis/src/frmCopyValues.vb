''' <summary>
''' Asks before the viewer copies its tree and values into the active sheet, which writes over the
''' cells from A1 on. OK copies; Cancel leaves the sheet alone.
''' </summary>
Friend Class frmCopyValues
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        lblPrompt = New System.Windows.Forms.Label With {.Location = New System.Drawing.Point(8, 8), .Size = New System.Drawing.Size(272, 40),
            .Text = _MSG_(TextType.tLabel, "Copy the calculation tree and its values into the active sheet, starting at cell A1?")}
        butOK = New System.Windows.Forms.Button With {.Location = New System.Drawing.Point(120, 56), .Text = _MSG_(TextType.tButton, "OK"), .DialogResult = System.Windows.Forms.DialogResult.OK}
        butCancel = New System.Windows.Forms.Button With {.Location = New System.Drawing.Point(204, 56), .Text = _MSG_(TextType.tButton, "Cancel"), .DialogResult = System.Windows.Forms.DialogResult.Cancel}
        Me.ClientSize = New System.Drawing.Size(288, 88)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblPrompt, butOK, butCancel})
        Me.AcceptButton = butOK
        Me.CancelButton = butCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = _MSG_(TextType.tFormTitle, "Copy Values")
    End Sub

End Class
