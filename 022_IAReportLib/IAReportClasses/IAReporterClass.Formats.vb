Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Win32
Imports ValmeVex.Utility

''' <summary>
''' The formats and charts of the reports: the user's member formats (kept under the reporter's
''' HKCU key, UserFormats: one value a member, its unique name and its number format), applied to
''' the report at the active cell; and a chart of that report.
''' </summary>
Partial Public Class IAReporterClass

    Public Shared ReadOnly UserFormatsKey As String = ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\UserFormats"

    ''' <summary>The user's member formats: member unique name to number format.</summary>
    Public Shared Function UserFormats() As Dictionary(Of String, String)
        Dim formats As New Dictionary(Of String, String)
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(UserFormatsKey)
        If key Is Nothing Then Return formats
        For Each name As String In key.GetValueNames()
            formats(name) = CStr(key.GetValue(name))
        Next
        key.Close()
        Return formats
    End Function

    ''' <summary>Draws the report at the active cell again with the user's member formats.</summary>
    Public Sub ApplyUserFormat()
        Dim r As clsSubReport = GetActiveSubReport()
        If r Is Nothing Then Return
        r.clearRange(False)
        r.drawReport(True)
    End Sub

    ''' <summary>Shows the user's member formats, to add, change or remove one.</summary>
    Public Sub MnuViewUserFormats()
        Dim form As New frmUserFormats
        form.ShowDialog()
    End Sub

    ''' <summary>A chart of the report on a new chart sheet named after the report, from the report's drawn grid.</summary>
    Public Sub AddChart(ByVal r As clsSubReport)
        If r.drawnRows = 0 Then Return
        Dim source As Worksheet = r.Worksheet
        Dim chart As Chart = TheApplication.ActiveWorkbook.Charts.Add()
        chart.SetSourceData(source.Range(source.Cells(r.topRow + r.pageRows, r.leftColumn), source.Cells(r.topRow + r.drawnRows - 1, r.leftColumn + r.drawnColumns - 1)))
        chart.Name = r.title
    End Sub

End Class

''' <summary>
''' The user's member formats: a member (that of the active cell to begin with) and the number format
''' its value cells take when formats are applied; an empty format removes the member's.
''' </summary>
Public Class frmUserFormats
    Inherits ReportDialog
    Private WithEvents lstFormats As ListBox = AddField("Formats", New ListBox, 100)
    Public edtMember As TextBox = AddField("Member", New TextBox)
    Public edtFormat As TextBox = AddField("Format", New TextBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Member Formats")
        For Each pair As KeyValuePair(Of String, String) In IAReporterClass.UserFormats()
            lstFormats.Items.Add(pair.Key & " = " & pair.Value)
        Next
        Dim r As clsSubReport = Reporter.GetActiveSubReport()
        If r Is Nothing Then Return
        Dim cell As Range = IAReporterClass.TheApplication.ActiveCell
        edtMember.Text = r.memberAtCell(cell)
        If CStr(cell.NumberFormat) <> "General" Then edtFormat.Text = CStr(cell.NumberFormat)
    End Sub

    Private Sub lstFormats_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstFormats.SelectedIndexChanged
        If lstFormats.SelectedItem Is Nothing Then Return
        Dim parts As String() = CStr(lstFormats.SelectedItem).Split(New String() {" = "}, 2, StringSplitOptions.None)
        edtMember.Text = parts(0)
        edtFormat.Text = parts(1)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If edtMember.Text.Trim() = "" Then Return
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(IAReporterClass.UserFormatsKey)
        If edtFormat.Text.Trim() = "" Then key.DeleteValue(edtMember.Text.Trim(), False) Else key.SetValue(edtMember.Text.Trim(), edtFormat.Text.Trim())
        key.Close()
    End Sub
End Class
