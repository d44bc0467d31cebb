Imports ValmeVex.Branding
Imports ValmeVex.Utility

''' <summary>
''' The start screen the add-in shows when Excel starts with an empty workbook: the product name and
''' whether to show the screen again (HKCU showStartup).
''' </summary>
Public Class frmStart
    Inherits Form

    Private WithEvents chkShowAgain As New CheckBox
    Private WithEvents butClose As New Button

    Public Sub New()
        Dim reporter As New IAReporterClass
        Dim showStartup As Object = True
        reporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "showStartup", True, showStartup)
        Text = BrandingManager.IAProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New System.Drawing.Size(360, 120)
        Dim lblTitle As New Label With {.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Welcome to") & " " & BrandingManager.IAProductName, .Left = 12, .Top = 12, .Width = 336}
        chkShowAgain.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Show this screen at start-up")
        chkShowAgain.SetBounds(12, 48, 336, 20)
        chkShowAgain.Checked = CBool(showStartup)
        butClose.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Close")
        butClose.SetBounds(272, 84, 76, 24)
        Controls.AddRange(New Control() {lblTitle, chkShowAgain, butClose})
    End Sub

    Private Sub chkShowAgain_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowAgain.CheckedChanged
        Dim reporter As New IAReporterClass
        reporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "showStartup", chkShowAgain.Checked)
    End Sub

    Private Sub butClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butClose.Click
        Close()
    End Sub

End Class
