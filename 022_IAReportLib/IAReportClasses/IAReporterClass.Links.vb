Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports Microsoft.Office.Interop.Excel
Imports ValmeVex.Utility

''' <summary>
''' The links from the reports to the reporting-services (WRS) reports of the workbook, kept by the
''' engine (AlteRo.RSLinking): when a report's slice changes, the WRS reports linked to its filter
''' dimensions get the new member as their parameter and are rendered again into their sheets. And
''' the exception highlighting of a report's value cells.
''' </summary>
Partial Public Class IAReporterClass

    ''' <summary>The WRS report shown on the active sheet, or Nothing.</summary>
    Public Function GetWRSReportAtCell() As clsWRSReport
        If MainReport Is Nothing OrElse TheApplication.ActiveSheet Is Nothing Then Return Nothing
        Dim sheetName As String = CType(TheApplication.ActiveSheet, Worksheet).Name
        For Each wrs As clsWRSReport In MainReport.WRSReports
            If wrsNames.ContainsKey(wrs.name) AndAlso wrsNames(wrs.name) = sheetName Then Return wrs
        Next
        Return Nothing
    End Function

    ''' <summary>The report's slice changed: each WRS report linked to a filter dimension is rendered with the new member.</summary>
    Public Sub RenderLinkedReports(ByVal r As clsSubReport)
        If MainReport Is Nothing OrElse MainReport.WRSReports.Count = 0 Then Return
        For Each selection As IADimSelection In r.Command_Renamed.Axes(IAAxisConstants.AXIS_FILTER).DimSelections
            If selection.MemberSet Is Nothing OrElse selection.MemberSet.Count = 0 Then Continue For
            Dim reports As String() = Nothing, parameters As String() = Nothing, cells As String() = Nothing
            ' The engine sets the parameter of every report server client showing a linked report.
            If Not AlteRo.RSLinking.SliceChange(r.session.Cube.CatalogName, r.cubeName, selection.Dimension.UniqueName, selection.MemberSet(0), reports, parameters, cells) Then Continue For
            For Each wrs As clsWRSReport In MainReport.WRSReports
                If Array.IndexOf(reports, wrs.theRS.Report) >= 0 Then RenderWRSReport(wrs, Nothing)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Renders the WRS report again (with the parameters "Name=value;..." when given) and puts its
    ''' first sheet's cells in place of what the report's sheet showed, its drill links as formulas.
    ''' </summary>
    Public Sub RenderWRSReport(ByVal wrs As clsWRSReport, ByVal parameters As String)
        Dim drillCells As ArrayList = Nothing
        Dim file As String = If(parameters Is Nothing, wrs.render("", "", drillCells), wrs.render(wrs.theRS.Report, parameters, drillCells))
        If file = "" OrElse Not wrsNames.ContainsKey(wrs.name) Then Return
        Dim book As Workbook = GetActiveWorkbook()
        Dim sheet As Worksheet = CType(book.Sheets(wrsNames(wrs.name)), Worksheet)
        Dim rendered As Workbook = TheApplication.Workbooks.Open(file)
        Dim first As Worksheet = CType(rendered.Sheets(1), Worksheet)
        Dim used As Range = first.UsedRange
        Dim values As Object = used.Value
        sheet.UsedRange.Value = Nothing
        If TypeOf values Is Array Then
            sheet.Range(sheet.Cells(used.Row, used.Column), sheet.Cells(used.Row + CType(values, Array).GetLength(0) - 1, used.Column + CType(values, Array).GetLength(1) - 1)).Value = values
        Else
            sheet.Cells(used.Row, used.Column).Value = values
        End If
        If drillCells IsNot Nothing Then
            For Each cellInfo As Object() In drillCells
                If CStr(cellInfo(2)) <> "" AndAlso CStr(cellInfo(2)) <> first.Name Then Continue For
                Dim cell As Range = sheet.Cells(CInt(cellInfo(0)) + 1, CInt(cellInfo(1)) + 1)
                cell.Formula = "=IADRILLRS(""" & wrs.name & """,""" & CStr(cell.Text).Replace("""", """""") & """,""" & CStr(cellInfo(3)).Replace("""", """""") & """,""" & CStr(cellInfo(4)).Replace("""", """""") & """)"
            Next
        End If
        rendered.Close()
        IO.File.Delete(file)
        book.Activate()
    End Sub

    ''' <summary>Exception highlighting: the value cells of the report at the active cell whose values lie in a range are coloured.</summary>
    Public Sub ShowExceptionStyle(ByVal r As clsSubReport)
        Dim form As New frmExceptionStyle
        If form.ShowDialog() <> DialogResult.OK Then Return
        Dim sheet As Worksheet = r.Worksheet
        For row As Integer = r.topRow + r.headerRows To r.topRow + r.drawnRows - 1
            For column As Integer = r.leftColumn + r.headerColumns To r.leftColumn + r.drawnColumns - 1
                Dim cell As Range = sheet.Cells(row, column)
                If IsNumeric(cell.Value) AndAlso CDbl(cell.Value) >= form.lowest AndAlso CDbl(cell.Value) <= form.highest Then cell.Interior.Color = form.colour
            Next
        Next
    End Sub

End Class

''' <summary>The data range (from, to) of exception highlighting and the colour (a colour name) its cells get.</summary>
Public Class frmExceptionStyle
    Inherits ReportDialog
    Public edtFrom As TextBox = AddField("From", New TextBox)
    Public edtTo As TextBox = AddField("To", New TextBox)
    Public edtColour As TextBox = AddField("Colour", New TextBox With {.Text = "Red"})

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Exception Highlighting")
    End Sub

    Public ReadOnly Property lowest As Double
        Get
            Return If(IsNumeric(edtFrom.Text), CDbl(edtFrom.Text), Double.MinValue)
        End Get
    End Property

    Public ReadOnly Property highest As Double
        Get
            Return If(IsNumeric(edtTo.Text), CDbl(edtTo.Text), Double.MaxValue)
        End Get
    End Property

    Public ReadOnly Property colour As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromName(edtColour.Text))
        End Get
    End Property
End Class
