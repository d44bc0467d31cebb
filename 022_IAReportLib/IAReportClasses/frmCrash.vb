Imports ValmeVex.Branding
Imports ValmeVex.Utility

''' <summary>Shows an error the add-in could not recover from, with its stack trace.</summary>
Public Class frmCrash
    Inherits Form

    Public message As String = ""
    Public stack As String = ""

    Private Sub frmCrash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = BrandingManager.IAProductName
        ClientSize = New System.Drawing.Size(480, 260)
        Dim lblMessage As New Label With {.Text = message, .Left = 12, .Top = 12, .Width = 456, .Height = 48}
        Dim txtStack As New TextBox With {.Text = stack, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Left = 12, .Top = 66, .Width = 456, .Height = 150}
        Dim butOK As New Button With {.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "OK"), .Left = 392, .Top = 226, .Width = 76, .DialogResult = DialogResult.OK}
        Controls.AddRange(New Control() {lblMessage, txtStack, butOK})
        AcceptButton = butOK
    End Sub

End Class
