Imports System.Globalization
Imports IAEngine.IAUserCommand
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' The reports of the workbook: the live sub-reports (queries), the reporting-services reports, the
''' workbook's password. The connection sheet keeps them with the workbook: one column per report,
''' row 1 the report's name (see 022's deleteQueryFromHSheet), then its sheet, top-left cell, title,
''' connection, cube, flags, the command as XML, the saved connection it follows, the extent last drawn
''' and the member of each header cell (so that the cell commands find them before a redraw).
''' </summary>
Public Class clsMainReport

    Private reports As New List(Of clsSubReport)
    Public WRSReports As New ArrayList
    Public excelPassword As String = ""
    Public reportLayoutVisible As Boolean
    ''' <summary>The report set: the filter members (unique names) a run of the set goes through.</summary>
    Public reportSetMembers As New List(Of String)

    Private Const RowName As Integer = 1, RowSheet As Integer = 2, RowTop As Integer = 3, RowLeft As Integer = 4, RowTitle As Integer = 5
    Private Const RowConnection As Integer = 6, RowCube As Integer = 7, RowFlags As Integer = 8, RowCommand As Integer = 9, RowConnectionFile As Integer = 10
    Private Const RowDrawn As Integer = 11, RowMembers As Integer = 12

    Public Sub Add(ByVal report As clsSubReport)
        If reports.Count = 0 Then report.isMain = True
        reports.Add(report)
    End Sub

    Public Sub Remove(ByVal report As clsSubReport)
        reports.Remove(report)
        If report.isMain AndAlso reports.Count > 0 Then reports(0).isMain = True
    End Sub

    Public Function itemByName(ByVal name As String) As clsSubReport
        Return reports.Find(Function(r) String.Equals(r.name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function get_itemByName(ByVal name As String) As clsSubReport
        Return itemByName(name)
    End Function

    Private Function ActiveSheetName() As String
        Dim sheet As Worksheet = TryCast(IAReporterClass.TheApplication.ActiveSheet, Worksheet)
        Return If(sheet Is Nothing, "", sheet.Name)
    End Function

    Public Function ReportsForSheet() As List(Of clsSubReport)
        Dim name As String = ActiveSheetName()
        Return reports.FindAll(Function(r) r.sheetName = name)
    End Function

    ''' <summary>The n-th report (from 1) of the active sheet.</summary>
    Public Function item(ByVal index As Integer) As clsSubReport
        Return ReportsForSheet()(index - 1)
    End Function

    ''' <summary>The n-th report (from 1) of the workbook.</summary>
    Public Function totalItem(ByVal index As Integer) As clsSubReport
        Return reports(index - 1)
    End Function

    Public ReadOnly Property count() As Integer
        Get
            Return ReportsForSheet().Count
        End Get
    End Property

    Public ReadOnly Property countForSheet() As Integer
        Get
            Return ReportsForSheet().Count
        End Get
    End Property

    Public ReadOnly Property totalCount() As Integer
        Get
            Return reports.Count
        End Get
    End Property

    Public ReadOnly Property AllReports() As List(Of clsSubReport)
        Get
            Return reports
        End Get
    End Property

    Public Function getMainReport() As clsSubReport
        Dim main As clsSubReport = reports.Find(Function(r) r.isMain)
        If main Is Nothing AndAlso reports.Count > 0 Then main = reports(0)
        Return main
    End Function

    Public Sub setMainReport(ByVal report As clsSubReport)
        For Each r As clsSubReport In reports
            r.isMain = r Is report
        Next
    End Sub

    Public Function getNextName() As String
        Dim n As Integer = 1
        While itemByName("Query" & n) IsNot Nothing
            n += 1
        End While
        Return "Query" & n
    End Function

    Public Function getNextWRSName() As String
        Dim n As Integer = WRSReports.Count + 1
        Return "WRS" & n
    End Function

    ''' <summary>The sheet that is active now becomes the one the report commands work on.</summary>
    Public Sub setWorksheet()
        IAReporterClass.CurrentReport = If(countForSheet > 0, item(1).name, "")
    End Sub

    ''' <summary>Reads the reports of the active workbook from its connection sheet.</summary>
    Public Sub setWorkbook()
        loadInfo(New IAReporterClass().GetConnectionSheet())
    End Sub

    ''' <summary>Writes every report into the connection sheet (one column each), for the workbook's file.</summary>
    Public Sub saveInfo(ByVal connectionSheet As Object, ByVal forServer As Boolean)
        Dim sheet As Worksheet = CType(connectionSheet, Worksheet)
        Dim used As Range = sheet.UsedRange
        sheet.Range(sheet.Cells(1, 1), sheet.Cells(Math.Max(RowCommand, used.Row + 20), Math.Max(50, reports.Count + 1))).Value = Nothing
        sheet.Cells(1, 1).Value = "IAPassword"
        sheet.Cells(2, 1).Value = excelPassword
        Dim column As Integer = 2
        For Each r As clsSubReport In reports
            Dim tempFile As String = IO.Path.GetTempFileName()
            r.Command_Renamed.SaveXML(tempFile)
            sheet.Cells(RowName, column).Value = r.name
            sheet.Cells(RowSheet, column).Value = r.sheetName
            sheet.Cells(RowTop, column).Value = r.topRow
            sheet.Cells(RowLeft, column).Value = r.leftColumn
            sheet.Cells(RowTitle, column).Value = r.title
            sheet.Cells(RowConnection, column).Value = r.connectionString
            sheet.Cells(RowCube, column).Value = r.cubeName
            sheet.Cells(RowFlags, column).Value = String.Join(";", r.isMain, r.dataOnly, CInt(r.drillMode), CInt(r.theReportType), r.cubeFormats)
            sheet.Cells(RowCommand, column).Value = IO.File.ReadAllText(tempFile)
            sheet.Cells(RowConnectionFile, column).Value = r.connectionFile
            sheet.Cells(RowDrawn, column).Value = String.Join(";", r.pageRows, r.drawnRows, r.headerRows, r.headerColumns, r.drawnColumns)
            sheet.Cells(RowMembers, column).Value = String.Join(vbLf, r.levelLookups.Select(Function(p) p.Key & "=" & p.Value))
            IO.File.Delete(tempFile)
            column += 1
        Next
    End Sub

    ''' <summary>Rebuilds the reports a workbook's connection sheet holds; each connects to its cube again.</summary>
    Public Sub loadInfo(ByVal connectionSheet As Object)
        Dim sheet As Worksheet = CType(connectionSheet, Worksheet)
        reports.Clear()
        excelPassword = CStr(If(sheet.Cells(2, 1).Value, ""))
        Dim column As Integer = 2
        While CStr(If(sheet.Cells(RowName, column).Value, "")) <> ""
            Dim r As New clsSubReport
            r.name = CStr(sheet.Cells(RowName, column).Value)
            r.sheetName = CStr(sheet.Cells(RowSheet, column).Value)
            r.topRow = CInt(sheet.Cells(RowTop, column).Value)
            r.leftColumn = CInt(sheet.Cells(RowLeft, column).Value)
            r.title = CStr(If(sheet.Cells(RowTitle, column).Value, ""))
            r.connectionString = CStr(sheet.Cells(RowConnection, column).Value)
            r.cubeName = CStr(sheet.Cells(RowCube, column).Value)
            ' A report that follows its saved connection connects as the file says now.
            r.connectionFile = CStr(If(sheet.Cells(RowConnectionFile, column).Value, ""))
            Dim saved As String() = If(r.connectionFile = "", Nothing, frmConnectionManager.ReadConnection(r.connectionFile))
            If saved IsNot Nothing Then r.connectionString = saved(0) : r.cubeName = saved(1)
            Dim flags As String() = CStr(sheet.Cells(RowFlags, column).Value).Split(";"c)
            r.isMain = CBool(flags(0))
            r.dataOnly = CBool(flags(1))
            r.drillMode = CType(CInt(flags(2)), clsSubReport.eDrillModes)
            r.theReportType = CType(CInt(flags(3)), clsSubReport.eReportType)
            r.cubeFormats = CBool(flags(4))
            Dim drawn As String() = CStr(sheet.Cells(RowDrawn, column).Value).Split(";"c)
            r.pageRows = CInt(drawn(0)) : r.drawnRows = CInt(drawn(1)) : r.headerRows = CInt(drawn(2)) : r.headerColumns = CInt(drawn(3)) : r.drawnColumns = CInt(drawn(4))
            For Each cellMember As String In CStr(If(sheet.Cells(RowMembers, column).Value, "")).Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                r.levelLookups(cellMember.Substring(0, cellMember.IndexOf("="c))) = cellMember.Substring(cellMember.IndexOf("="c) + 1)
            Next
            r.Command_Renamed = New IACommand()
            r.Command_Renamed.Session = IAReporterClass.OpenSession(r.connectionString, r.cubeName)
            r.Command_Renamed.LoadXML(CStr(sheet.Cells(RowCommand, column).Value))
            r.Command_Renamed.SelectionOutOfSync = True
            r.firstDraw = True
            reports.Add(r)
            column += 1
        End While
    End Sub

    ''' <summary>The reports as the iPad viewer reads them (.XDA): each report's name, title, cube connection and MDX.</summary>
    Public Function saveInfoForIPAD() As String
        Dim doc As New Xml.Linq.XElement("Reports")
        For Each r As clsSubReport In reports
            doc.Add(New Xml.Linq.XElement("Report", New Xml.Linq.XAttribute("name", r.name), New Xml.Linq.XAttribute("title", r.title),
                New Xml.Linq.XAttribute("sheet", r.sheetName), New Xml.Linq.XAttribute("cube", r.cubeName),
                New Xml.Linq.XElement("Connection", r.connectionString), New Xml.Linq.XElement("MDX", r.Command_Renamed.MDXString)))
        Next
        Return doc.ToString()
    End Function

End Class
