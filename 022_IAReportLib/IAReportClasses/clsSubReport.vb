Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports IAEngine.IAUserSession
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' One report (query) drawn on a worksheet: its engine command and session, where it stands, and how
''' it is drawn. The report is drawn from the engine's result grid: the row headers in the first
''' columns, the column headers in the first rows, the cell values beside and below them.
''' </summary>
Public Class clsSubReport

    Public Enum eDrillModes
        eAlways
        eParentOnly
    End Enum

    Public Enum eReportType
        reportStandard
        reportNavigation
        reportStatic
    End Enum

    Public name As String = ""
    Public title As String = ""
    Public sheetName As String = ""
    Public topRow As Integer = 1
    Public leftColumn As Integer = 1
    Public connectionString As String = ""
    Public cubeName As String = ""
    ''' <summary>The saved connection (FileRoot\connections\name.conn) the report follows when its workbook opens; "" for none.</summary>
    Public connectionFile As String = ""
    Public isMain As Boolean
    Public Command_Renamed As IACommand
    Public dataOnly As Boolean
    Public firstDraw As Boolean = True
    Public alwaysApplyStyle As Boolean
    Public drillMode As eDrillModes = eDrillModes.eAlways
    Public drillDown As Boolean = True
    Public insertedRows As New ArrayList
    Public insertedColumns As New ArrayList
    Public maxRowPages As Integer = 1
    Public maxColPages As Integer = 1
    Public theReportType As eReportType = eReportType.reportStandard

    ' The extent last drawn, for clearRange (the rows of the filter dimensions' pages, then the grid); and the member drawn in each header cell (row, column). Both are kept with the workbook (clsMainReport).
    Public pageRows As Integer
    Public drawnRows As Integer
    Public headerRows As Integer
    Public headerColumns As Integer
    Public drawnColumns As Integer
    Private undoStack As New Stack(Of String)
    Private redoStack As New Stack(Of String)
    Friend levelLookups As New Dictionary(Of String, String)

    Public ReadOnly Property session() As IASession
        Get
            If Command_Renamed Is Nothing Then Return Nothing
            Return Command_Renamed.Session
        End Get
    End Property

    Public ReadOnly Property connected() As Boolean
        Get
            Return session IsNot Nothing
        End Get
    End Property

    Public Function reportType() As eReportType
        Return theReportType
    End Function

    Public ReadOnly Property Worksheet() As Worksheet
        Get
            Return CType(IAReporterClass.TheApplication.ActiveWorkbook.Sheets(sheetName), Worksheet)
        End Get
    End Property

    ''' <summary>The cells the report covers now (its last drawing).</summary>
    Public Function Contains(ByVal cell As Range) As Boolean
        If cell Is Nothing OrElse cell.Worksheet.Name <> sheetName Then Return False
        Return cell.Row >= topRow AndAlso cell.Row < topRow + Math.Max(drawnRows, 1) AndAlso cell.Column >= leftColumn AndAlso cell.Column < leftColumn + Math.Max(drawnColumns, 1)
    End Function

    ''' <summary>The unique name of the member drawn in a header cell, or "".</summary>
    Public Function memberAtCell(ByVal cell As Range) As String
        Dim memberName As String = ""
        levelLookups.TryGetValue(cell.Row & "," & cell.Column, memberName)
        Return If(memberName, "")
    End Function

    Public Sub renameQuery(ByVal newName As String, ByVal newTitle As String)
        name = newName
        title = newTitle
        Command_Renamed.QueryName = newName
        Command_Renamed.QueryTitle = newTitle
        ' The report's formulas name it: they are drawn again under the new name.
        drawReport(False)
    End Sub

    ''' <summary>Runs the command on the server; the page counts follow from the result.</summary>
    Public Function executeCommand(ByVal showErrors As Boolean) As Boolean
        If Command_Renamed Is Nothing Then Return False
        Dim ok As Boolean = Command_Renamed.Execute()
        If ok Then Command_Renamed.SelectionOutOfSync = False
        ' A full page of a paged axis may have more after it; the last page known is the one shown, or the next.
        If ok Then
            Dim grid As IAResultGrid = Command_Renamed.Result.ResultGrid
            Dim values As Object(,) = grid.GetGrid("")
            maxRowPages = Command_Renamed.OnRowPage() + If(Command_Renamed.RowPageSize > 0 AndAlso values.GetLength(0) >= Command_Renamed.RowPageSize, 1, 0)
            maxColPages = Command_Renamed.OnColumnPage() + If(Command_Renamed.ColumnPageSize > 0 AndAlso values.GetLength(1) >= Command_Renamed.ColumnPageSize, 1, 0)
        End If
        If showErrors AndAlso Not ok Then MessageBox.Show(ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.MESSAGE, "The report could not be calculated"), title)
        Return ok
    End Function

    ''' <summary>Recalculates the report (a navigation report recalculates its whole set).</summary>
    Public Sub calculateReport()
        executeCommand(False)
        clearRange(False)
        drawReport(False)
    End Sub

    ''' <summary>
    ''' Draws the report into its sheet, running the command first if its selections changed: a row
    ''' for each filter dimension (=DIMENSIONNAME and its =PAGEVALUE), the column headers
    ''' (=COLMEMBERNAME), the row headers (=ROWMEMBERNAME) and the cells (=CELLVALUEXY), as the report
    ''' functions that answer them. A static report (dataOnly) keeps only the values.
    ''' </summary>
    Public Sub drawReport(Optional ByVal applyStyle As Boolean = False)
        If Command_Renamed Is Nothing Then Return
        If Command_Renamed.Result Is Nothing OrElse Command_Renamed.SelectionOutOfSync Then
            If Not executeCommand(False) Then Return
        End If
        Dim grid As IAResultGrid = Command_Renamed.Result.ResultGrid
        Dim rowHeaders As String(,) = grid.GetRowHeaders(False)
        Dim colHeaders As String(,) = grid.GetColumnHeaders(False)
        Dim values As Object(,) = grid.GetGrid("")
        Dim rowLevels As Integer = If(rowHeaders Is Nothing, 0, rowHeaders.GetLength(1))
        Dim colLevels As Integer = If(colHeaders Is Nothing, 0, colHeaders.GetLength(0))
        Dim sheet As Worksheet = Worksheet
        ' Excel's events are off while the report writes its cells: data entry takes only what is typed.
        Dim events As Boolean = sheet.Application.EnableEvents
        sheet.Application.EnableEvents = False
        levelLookups.Clear()
        Dim functions As New IAReportFunctions
        pageRows = 0
        For Each selection As IADimSelection In Command_Renamed.Axes(AxisFilter).DimSelections
            If Not selection.isInQuery Then Continue For
            Dim dimName As String = selection.Dimension.UniqueName
            DrawCell(sheet.Cells(topRow + pageRows, leftColumn), functions.DIMENSIONNAME(name, dimName), "DIMENSIONNAME", dimName)
            DrawCell(sheet.Cells(topRow + pageRows, leftColumn + 1), functions.PAGEVALUE(name, dimName), "PAGEVALUE", dimName)
            pageRows += 1
        Next
        Dim rowCount As Integer = values.GetLength(0)
        Dim colCount As Integer = values.GetLength(1)
        Dim rowTuples As IAResultCoordinates = ResultAxisCoordinates(AxisRows)
        Dim colTuples As IAResultCoordinates = ResultAxisCoordinates(AxisColumns)
        headerRows = pageRows + colLevels
        headerColumns = rowLevels
        For c As Integer = 0 To colCount - 1
            For l As Integer = 0 To colLevels - 1
                Dim cell As Range = sheet.Cells(topRow + pageRows + l, leftColumn + rowLevels + c)
                DrawCell(cell, colHeaders(l, c), "COLMEMBERNAME", l + 1, c + 1)
                RememberMember(cell, colTuples, c, l)
            Next
        Next
        For r As Integer = 0 To rowCount - 1
            For l As Integer = 0 To rowLevels - 1
                Dim cell As Range = sheet.Cells(topRow + headerRows + r, leftColumn + l)
                DrawCell(cell, rowHeaders(r, l), "ROWMEMBERNAME", l + 1, r + 1)
                RememberMember(cell, rowTuples, r, l)
            Next
            For c As Integer = 0 To colCount - 1
                DrawCell(sheet.Cells(topRow + headerRows + r, leftColumn + rowLevels + c), values(r, c), "CELLVALUEXY", r + 1, c + 1)
            Next
        Next
        drawnRows = headerRows + rowCount
        drawnColumns = Math.Max(rowLevels + colCount, If(pageRows > 0, 2, 0))
        firstDraw = False
        sheet.Application.EnableEvents = events
        applyFormats(applyStyle OrElse alwaysApplyStyle)
        If IAReporterClass.MainReport IsNot Nothing Then IAReporterClass.MainReport.saveInfo(New IAReporterClass().GetConnectionSheet(), False)
    End Sub

    ''' <summary>A cell as the report function =FUNC("report",...) that answers it, or its value alone in a static report.</summary>
    Private Sub DrawCell(ByVal cell As Range, ByVal value As Object, ByVal func As String, ByVal ParamArray args() As Object)
        If dataOnly Then
            cell.Value = value
            Return
        End If
        Dim text As New List(Of String) From {Quoted(name)}
        For Each arg As Object In args
            text.Add(If(TypeOf arg Is String, Quoted(CStr(arg)), CStr(arg)))
        Next
        cell.Formula = "=" & func & "(" & String.Join(",", text) & ")"
    End Sub

    Private Shared Function Quoted(ByVal text As String) As String
        Return """" & text.Replace("""", """""") & """"
    End Function

    Private Const AxisFilter As IAAxisConstants = IAAxisConstants.AXIS_FILTER
    Private Const AxisColumns As IAAxisConstants = IAAxisConstants.AXIS_COLUMNS
    Private Const AxisRows As IAAxisConstants = IAAxisConstants.AXIS_ROWS

    Private Function ResultAxisCoordinates(ByVal axis As IAAxisConstants) As IAResultCoordinates
        Try
            Return Command_Renamed.Result.ResultAxes(axis).ResultCoordinates
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub RememberMember(ByVal cell As Range, ByVal tuples As IAResultCoordinates, ByVal index As Integer, ByVal level As Integer)
        Try
            Dim tuple As IAMemberSet = tuples(index).Tuple
            levelLookups(cell.Row & "," & cell.Column) = tuple(level).UniqueName
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Clears the cells of the last drawing.</summary>
    Public Sub clearRange(Optional ByVal keepFormats As Boolean = False)
        If drawnRows = 0 OrElse drawnColumns = 0 Then Return
        Dim sheet As Worksheet = Worksheet
        sheet.Range(sheet.Cells(topRow, leftColumn), sheet.Cells(topRow + drawnRows - 1, leftColumn + drawnColumns - 1)).Value = Nothing
        drawnRows = 0
        drawnColumns = 0
    End Sub

    ''' <summary>The command as XML, kept before a change so that undo can bring it back.</summary>
    Private Function commandXml() As String
        Dim tempFile As String = IO.Path.GetTempFileName()
        Command_Renamed.SaveXML(tempFile)
        commandXml = IO.File.ReadAllText(tempFile)
        IO.File.Delete(tempFile)
    End Function

    Public Sub pushUndo()
        undoStack.Push(commandXml())
        redoStack.Clear()
    End Sub

    Public Function canUndo() As Boolean
        Return undoStack.Count > 0
    End Function

    Public Function canRedo() As Boolean
        Return redoStack.Count > 0
    End Function

    Public Sub undo()
        If undoStack.Count = 0 Then Return
        redoStack.Push(commandXml())
        restore(undoStack.Pop())
    End Sub

    Public Sub redo()
        If redoStack.Count = 0 Then Return
        undoStack.Push(commandXml())
        restore(redoStack.Pop())
    End Sub

    ''' <summary>The report's command on another connection (a cube of the same dimensions), run when next drawn.</summary>
    Public Sub reconnect(ByVal newConnection As String, ByVal newCube As String)
        connectionString = newConnection
        cubeName = newCube
        restore(commandXml(), IAReporterClass.OpenSession(newConnection, newCube))
    End Sub

    Private Sub restore(ByVal xml As String, Optional ByVal s As IASession = Nothing)
        If s Is Nothing Then s = session
        Command_Renamed = New IACommand()
        Command_Renamed.Session = s
        Command_Renamed.LoadXML(xml)
        Command_Renamed.SelectionOutOfSync = True
    End Sub

    Public Sub destroyLevelLookups()
        levelLookups.Clear()
    End Sub

    ''' <summary>
    ''' Drills on the member a header formula names (=ROWMEMBERNAME("query","member")), in the report's
    ''' drill mode (always: the engine's expand; parent only: the engine's parent-only drill).
    ''' </summary>
    Public Function doDrillDown(ByVal sFormula As String) As Boolean
        Dim queryName As String = "", memberName As String = "", funcName As String = "", dummy As String = ""
        Call New IAReporterClass().DecomposeFormula(sFormula, queryName, memberName, dummy, False, funcName, False, "", "", False)
        Dim member As IAMember = session.FindMemberByName(memberName)
        If member Is Nothing Then Return False
        Dim axis As IAAxisConstants = If(funcName.StartsWith("COL") OrElse funcName = "BLANKCOLCELL", IAAxisConstants.AXIS_COLUMNS, IAAxisConstants.AXIS_ROWS)
        Return drillOnMember(member, axis)
    End Function

    Public Function drillOnMember(ByVal member As IAMember, ByVal axis As IAAxisConstants) As Boolean
        Dim mode As IAAxis.DrillOnMode = If(drillMode = eDrillModes.eParentOnly, IAAxis.DrillOnMode.PARENT_ONLY, IAAxis.DrillOnMode.EXPAND)
        Dim selection As IADimSelection = Command_Renamed.Axes(axis).DimSelections(member.Hierarchy.UniqueName)
        If selection Is Nothing Then Return False
        pushUndo()
        If Not selection.DrillOn(member, mode) Then Return False
        Command_Renamed.SelectionOutOfSync = True
        Return executeCommand(False)
    End Function

    ''' <summary>Inserts the member of a header cell again below (a row) or beside (a column) the report's tuples.</summary>
    Public Sub insertRow(ByVal cell As Range)
        insertTuple(cell, IAAxisConstants.AXIS_ROWS, insertedRows)
    End Sub

    Public Sub insertColumn(ByVal cell As Range)
        insertTuple(cell, IAAxisConstants.AXIS_COLUMNS, insertedColumns)
    End Sub

    Private Sub insertTuple(ByVal cell As Range, ByVal axis As IAAxisConstants, ByVal inserted As ArrayList)
        Dim member As IAMember = session.FindMemberByName(memberAtCell(cell))
        If member Is Nothing Then Return
        Dim selection As IADimSelection = Command_Renamed.Axes(axis).DimSelections(member.Hierarchy.UniqueName)
        If selection Is Nothing Then Return
        pushUndo()
        selection.AddMember(member)
        inserted.Add(member.UniqueName)
        Command_Renamed.SelectionOutOfSync = True
        clearRange(False)
        drawReport(False)
    End Sub

End Class
