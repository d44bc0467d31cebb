Imports IAEngine
Imports IAEngine.IAEngineEnum
Imports IAEngine.IAMetadata
Imports IAEngine.IAUserCommand
Imports IAEngine.IAUserSession
Imports Microsoft.Office.Interop.Excel
Imports ValmeVex.Utility

''' <summary>
''' The report jobs of the reporter: new reports from a cube, finding the report at a cell, paging,
''' slices, the layout pane and wizard, report sets, the connection sheet that keeps the reports with
''' the workbook, and the events the add-ins listen to.
''' </summary>
Partial Public Class IAReporterClass

    Public Shared MainReport As clsMainReport
    Public Shared TheAdHocForm As frmLayout
    Public Shared ShowConnectMessages As Boolean
    Public Const ConnectionSheetName As String = "IAConnections"

    ''' <summary>Raised for the add-ins that watch the reports (onBeforeQueryDrillDown, onAfterSliceChange, ...).</summary>
    Public Shared Event IAEvent(ByVal eventName As String, ByVal args As ArrayList)

    Public Sub RaiseIAEvent(ByVal eventName As String, ByVal args As ArrayList)
        RaiseEvent IAEvent(eventName, args)
    End Sub

#Region "Connections"
    ''' <summary>The folder of saved connections, FileRoot\connections (made at start-up).</summary>
    Public Shared Function ConnectionsFolder() As String
        Dim root As Object = ""
        Dim reporter As New IAReporterClass
        reporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "FileRoot", "", root)
        Return IO.Path.Combine(CStr(root), "connections")
    End Function

    ''' <summary>Logs in with a connection string and opens a session on the cube.</summary>
    Public Shared Function OpenSession(ByVal connectionString As String, ByVal cubeName As String) As IASession
        Dim source As New IASource
        source.LoginWithConnectionString(connectionString)
        Return source.Catalog(source.CurrentCatalog).Cubes(cubeName).CreateSession()
    End Function

    Public Function connected() As Boolean
        Return MainReport IsNot Nothing AndAlso MainReport.totalCount > 0 AndAlso MainReport.getMainReport().connected
    End Function

    Public Function AllConnected() As Boolean
        If MainReport Is Nothing Then Return False
        For Each r As clsSubReport In MainReport.AllReports
            If Not r.connected Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' A new report: the user picks a saved connection (its cube), the report is made at the active
    ''' cell with the wizard's first layout, drawn, and the layout pane shown to change it.
    ''' </summary>
    Public Sub PIAConnect(ByVal isDataOnly As Boolean)
        Dim manager As New frmConnectionManager
        If manager.ShowDialog() <> DialogResult.OK OrElse manager.selectedConnection = "" Then Return
        Dim command As New IACommand()
        command.Session = OpenSession(manager.selectedConnection, manager.selectedCube)
        DefaultLayout(command)
        AddReport(manager.selectedConnection, manager.selectedCube, command, isDataOnly)
    End Sub

    ''' <summary>
    ''' A report of version 3.5 (its query as XML): the user picks the connection, 009 converts the
    ''' query into a command on that cube, and the report is drawn at the active cell.
    ''' </summary>
    Public Sub Open35Report(ByVal queryXml As String)
        Dim manager As New frmConnectionManager
        If manager.ShowDialog() <> DialogResult.OK OrElse manager.selectedConnection = "" Then Return
        Dim command As IACommand = Nothing
        Dim logFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "IA35Loader.log")
        Call New IA35Compatibility.IA35Loader().createConnDetails(Nothing, OpenSession(manager.selectedConnection, manager.selectedCube), command, queryXml, logFile)
        AddReport(manager.selectedConnection, manager.selectedCube, command, False)
    End Sub

    ''' <summary>Places a new report with its command at the active cell, draws it and shows the layout pane.</summary>
    Public Function AddReport(ByVal connectionString As String, ByVal cubeName As String, ByVal command As IACommand, ByVal isDataOnly As Boolean) As clsSubReport
        Dim cell As Range = TheApplication.ActiveCell
        If MainReport Is Nothing Then MainReport = New clsMainReport
        Dim r As New clsSubReport
        r.name = MainReport.getNextName()
        r.title = r.name
        r.sheetName = cell.Worksheet.Name
        r.topRow = cell.Row
        r.leftColumn = cell.Column
        r.connectionString = connectionString
        r.cubeName = cubeName
        r.dataOnly = isDataOnly
        r.Command_Renamed = command
        command.QueryName = r.name
        command.QueryTitle = r.title
        command.SelectionOutOfSync = True
        MainReport.Add(r)
        CurrentReport = r.name
        r.drawReport(False)
        SetupPagingButtons()
        ShowAdhocForm(-1)
        Return r
    End Function

    ''' <summary>The first layout: the first dimension that is not the measures on rows (its top member's children), the measures on columns.</summary>
    Public Shared Sub DefaultLayout(ByVal c As IACommand)
        Dim s As IASession = c.Session
        Dim rowDimension As IADimension = Nothing
        For Each d As IADimension In s.Dimensions
            If Not d.MeasureType Then rowDimension = d : Exit For
        Next
        c.MoveDimension(rowDimension.UniqueName, IAAxisConstants.AXIS_ROWS, 0, Nothing)
        c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, Nothing)
        Dim rows As IADimSelection = c.Axes(IAAxisConstants.AXIS_ROWS).DimSelections(0)
        Dim cols As IADimSelection = c.Axes(IAAxisConstants.AXIS_COLUMNS).DimSelections(0)
        rows.isInQuery = True
        cols.isInQuery = True
        rows.RemoveAll()
        rows.AddChildren(rowDimension.DefaultHierarchy.DefaultMember)
        cols.RemoveAll()
        For Each m As IAMeasure In s.Measures
            cols.AddMember(s.LookupMember(m.UniqueName))
        Next
        c.SelectionOutOfSync = True
    End Sub
#End Region

#Region "Reports of the sheet"
    ''' <summary>The name of the report whose cells hold the cell (the active cell when none is given), or "".</summary>
    Public Function GetReportAtCell(ByVal cell As Object) As String
        If MainReport Is Nothing Then Return ""
        Dim at As Range = If(TryCast(cell, Range), TheApplication.ActiveCell)
        For Each r As clsSubReport In MainReport.AllReports
            If r.Contains(at) Then
                CurrentReport = r.name
                Return r.name
            End If
        Next
        Return ""
    End Function

    Public Function GetActiveSubReport() As clsSubReport
        Dim name As String = GetReportAtCell(Nothing)
        If name = "" Then Return Nothing
        Return MainReport.itemByName(name)
    End Function

    Public Function QueriesInThisSheet(Optional ByVal sheet As Object = Nothing) As Collection
        Dim result As New Collection
        If MainReport Is Nothing Then Return result
        For Each r As clsSubReport In MainReport.ReportsForSheet()
            result.Add(r, r.name)
        Next
        Return result
    End Function

    Public Function ActiveSheetContainReportInAdhoc() As Boolean
        Return TheAdHocForm IsNot Nothing AndAlso TheAdHocForm.Visible AndAlso QueriesInThisSheet().Count > 0
    End Function

    Public Function isValidRange(ByVal rng As Object) As Boolean
        Try
            Return rng IsNot Nothing AndAlso CType(rng, Range).Worksheet IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>False, with a message, while the report at the cell has selections not yet run.</summary>
    Public Function CheckInSync(ByVal reportName As String) As Boolean
        Dim r As clsSubReport = If(reportName = "", GetActiveSubReport(), MainReport.itemByName(reportName))
        If r Is Nothing OrElse r.Command_Renamed Is Nothing OrElse Not r.Command_Renamed.SelectionOutOfSync Then Return True
        MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MESSAGE, "Please recalculate the report first"), BrandingManagerName())
        Return False
    End Function

    Private Shared Function BrandingManagerName() As String
        Return ValmeVex.Branding.BrandingManager.IAProductName
    End Function
#End Region

#Region "Paging and slices"
    ''' <summary>Sets the page toolbar (Excel before 12) or the ribbon's paging state for the report at the active cell.</summary>
    Public Sub SetupPagingButtons()
        Dim r As clsSubReport = GetActiveSubReport()
        IARibbonProperties.UniqueInstance().setupRibbonPagingButtons(r)
        If gtbbFirstSubSet IsNot Nothing Then
            Dim previous As Boolean = r IsNot Nothing AndAlso (r.Command_Renamed.PreviousRows() OrElse r.Command_Renamed.PreviousColumns())
            gtbbFirstSubSet.Enabled = previous
            gtbbPreviousSubSet.Enabled = previous
            gtbbNextSubSet.Enabled = r IsNot Nothing
        End If
    End Sub

    Public Sub CallBeforeSliceChange(ByVal r As clsSubReport)
        RaiseIAEvent("onBeforeSliceChange", New ArrayList From {r.name})
    End Sub

    ''' <summary>The slice (a page or filter member) changed: the report is run and drawn again, and the WRS reports linked to it rendered.</summary>
    Public Sub DoChangeSlice(ByVal r As clsSubReport)
        r.calculateReport()
        RenderLinkedReports(r)
        RaiseIAEvent("onAfterSliceChange", New ArrayList From {r.name})
    End Sub

    ''' <summary>
    ''' Splits a report formula =FUNC("a","b","c") into its function name and its first three
    ''' arguments (the report, then the dimension or member, then the member or point of view).
    ''' </summary>
    Public Sub DecomposeFormula(ByVal formula As String, ByRef first As String, ByRef second As String, ByRef third As String, ByVal flag1 As Boolean, ByRef funcName As String, ByVal flag2 As Boolean, ByVal text1 As String, ByVal text2 As String, ByVal flag3 As Boolean)
        first = "" : second = "" : third = "" : funcName = ""
        If formula Is Nothing OrElse Not formula.StartsWith("=") OrElse formula.IndexOf("("c) < 0 Then Return
        funcName = formula.Substring(1, formula.IndexOf("("c) - 1).Trim().ToUpperInvariant()
        Dim args As New List(Of String)
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(formula, """((?:[^""]|"""")*)""")
            args.Add(m.Groups(1).Value.Replace("""""", """"))
        Next
        If args.Count > 0 Then first = args(0)
        If args.Count > 1 Then second = args(1)
        If args.Count > 2 Then third = args(2)
        ' A member cell as the report draws it, =ROWMEMBERNAME("report",dimension,row), gives the unique name of that member.
        Dim position As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(formula, "^=(ROW|COL)MEMBER(?:NAME|CODE)\(""(?:[^""]|"""")*"",\s*(\d+),\s*(\d+)\)$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not position.Success Then Return
        Dim functions As New IAReportFunctions
        Dim dimension As Integer = CInt(position.Groups(2).Value), index As Integer = CInt(position.Groups(3).Value)
        second = If(position.Groups(1).Value.ToUpperInvariant() = "ROW", functions.ROWMEMBERCODE(first, dimension, index), functions.COLMEMBERCODE(first, dimension, index))
    End Sub
#End Region

#Region "Layout pane, wizard and forms"
    Public Sub ShowAdhocForm(Optional ByVal part As Integer = -1)
        If TheAdHocForm Is Nothing OrElse TheAdHocForm.IsDisposed Then TheAdHocForm = New frmLayout
        TheAdHocForm.setupAdhoc(False)
        If Not TheAdHocForm.Visible Then TheAdHocForm.Show()
    End Sub

    Public Sub HideAdhocForm()
        If TheAdHocForm IsNot Nothing Then TheAdHocForm.Hide()
    End Sub

    Public Sub ShowLayoutPane()
        If MainReport IsNot Nothing Then MainReport.reportLayoutVisible = True
        ShowAdhocForm(-1)
    End Sub

    Public Sub HideLayoutPane()
        If MainReport IsNot Nothing Then MainReport.reportLayoutVisible = False
        HideAdhocForm()
    End Sub

    ''' <summary>The wizard lays the report at the active cell out again in its first layout, and draws it.</summary>
    Public Sub ShowLayoutWizard()
        Dim r As clsSubReport = GetActiveSubReport()
        If r Is Nothing Then
            PIAConnect(False)
            Return
        End If
        r.clearRange(False)
        r.pushUndo()
        DefaultLayout(r.Command_Renamed)
        r.drawReport(False)
    End Sub

    Public Sub AdhocToBack()
        If TheAdHocForm IsNot Nothing Then TheAdHocForm.TopMost = False
    End Sub

    Public Sub AdhocToFront()
        If TheAdHocForm IsNot Nothing AndAlso TheAdHocForm.Visible Then TheAdHocForm.TopMost = True
    End Sub

    ''' <summary>The report forms the ribbon opens by its control's id.</summary>
    Public Sub ShowReportForm(ByVal id As String)
        Dim r As clsSubReport = GetActiveSubReport()
        Select Case id
            Case "mnuUndo", "mnuRedo"
                ' With the active cell in no report (a step shrank the report away from it), the report last worked on.
                If r Is Nothing AndAlso MainReport IsNot Nothing Then r = MainReport.itemByName(CurrentReport)
                If r Is Nothing Then Return
                r.clearRange(False)
                If id = "mnuUndo" Then r.undo() Else r.redo()
                r.drawReport(False)
            Case "mnuCustomMDX"
                If r Is Nothing Then Return
                Dim mdx As String = InputBox("MDX", r.title, r.Command_Renamed.MDXString)
                If mdx = "" Then Return
                ' A command without axes takes its axes from the query's result, so that the report is run again as the query says.
                Dim custom As New IACommand()
                custom.Session = r.session
                custom.QueryName = r.name
                custom.QueryTitle = r.title
                ' A query the cube refuses leaves the report as it was, and the user is told why.
                If Not custom.ExecuteMDXString(mdx) Then
                    MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MESSAGE, "The query failed") & vbCrLf & custom.ErrorMessage, BrandingManagerName())
                    Return
                End If
                r.clearRange(False)
                r.pushUndo()
                For Each axis As IAAxis In New IAAxis() {custom.Axes(IAAxisConstants.AXIS_ROWS), custom.Axes(IAAxisConstants.AXIS_COLUMNS), custom.Axes(IAAxisConstants.AXIS_FILTER)}
                    For Each selection As IADimSelection In axis.DimSelections
                        selection.isInQuery = selection.MemberSet IsNot Nothing AndAlso selection.MemberSet.Count > 0
                    Next
                Next
                r.Command_Renamed = custom
                r.drawReport(False)
            Case "mnuSort", "mnuFilter", "mnuSubTotal", "mnuInsertions", "mnuSetsAndCalcs", "mnuActions"
                If r IsNot Nothing Then ShowAnalysisForm(id, r)
            Case "mnuExceptionStyle"
                If r IsNot Nothing Then ShowExceptionStyle(r)
            Case "mnuSaveReportConnection", "mnuChangeRepConnection"
                ' Saved under the name given, or picked from the saved ones; the report then follows that file.
                If r Is Nothing Then Return
                Dim manager As frmConnectionManager = If(id = "mnuSaveReportConnection", New frmConnectionManager(r.connectionString, r.cubeName), New frmConnectionManager)
                If manager.ShowDialog() <> DialogResult.OK OrElse manager.selectedConnection = "" Then Return
                r.connectionFile = manager.selectedName
                If id = "mnuChangeRepConnection" Then
                    r.reconnect(manager.selectedConnection, manager.selectedCube)
                    r.calculateReport()
                End If
                MainReport.saveInfo(GetConnectionSheet(), False)
            Case "mnuBreakLink"
                If r Is Nothing Then Return
                r.connectionFile = ""
                MainReport.saveInfo(GetConnectionSheet(), False)
            Case "mnuSaveReportView"
                ' The reports as they stand go into the connection sheet, and the workbook is saved (a new one into the local library, FileRoot).
                If r Is Nothing Then Return
                MainReport.saveInfo(GetConnectionSheet(), False)
                Dim book As Workbook = TheApplication.ActiveWorkbook
                If book.Path <> "" Then book.Save() Else book.SaveAs(IO.Path.Combine(IO.Path.GetDirectoryName(ConnectionsFolder()), book.Name & ".xls"))
            Case Else
                ShowAdhocForm(-1)
        End Select
    End Sub

    Public Sub PSheetChange()
        If MainReport IsNot Nothing Then MainReport.setWorksheet()
        SetupPagingButtons()
    End Sub

    ''' <summary>The links between the reports of the workbook: the main report's slice is shared with the others.</summary>
    Public Sub querylinks()
        Dim form As New frmSetMainReport
        form.ShowDialog()
    End Sub
#End Region

#Region "Workbooks"
    ''' <summary>The workbook's hidden connection sheet, made when the workbook has none.</summary>
    Public Function GetConnectionSheet(Optional ByVal workbook As Object = Nothing) As Object
        Dim book As Workbook = If(TryCast(workbook, Workbook), TheApplication.ActiveWorkbook)
        For Each sheet As Worksheet In book.Sheets
            If sheet.Name = ConnectionSheetName Then Return sheet
        Next
        Dim active As Object = TheApplication.ActiveSheet
        Dim made As Worksheet = CType(book.Sheets.Add(), Worksheet)
        made.Name = ConnectionSheetName
        If active IsNot Nothing Then CType(active, Worksheet).Activate()
        Return made
    End Function

    ''' <summary>Takes over an opened workbook: its reports are read from its connection sheet and connected.</summary>
    Public Sub OpenWorkbook(ByVal workbook As Object)
        Dim book As Workbook = CType(workbook, Workbook)
        book.Activate()
        Dim hasSheet As Boolean = False
        For Each sheet As Worksheet In book.Sheets
            If sheet.Name = ConnectionSheetName Then hasSheet = True
        Next
        If Not hasSheet Then Return
        MainReport = New clsMainReport
        MainReport.loadInfo(GetConnectionSheet(book))
        MainReport.setWorksheet()
    End Sub

    ''' <summary>Runs the reports of the workbook once, so that their results are there for paging and drilling.</summary>
    Public Sub LoadCyclesOnly()
        If MainReport Is Nothing Then Return
        For Each r As clsSubReport In MainReport.AllReports
            If r.connected AndAlso r.Command_Renamed.SelectionOutOfSync Then r.executeCommand(False)
        Next
    End Sub

    Public Sub CreateWRSName(ByVal name As String, ByVal sheetName As String, ByVal cell As Object)
        wrsNames(name) = sheetName
    End Sub

    Public Sub DeleteWRSName(ByVal name As String)
        wrsNames.Remove(name)
    End Sub

    Private Shared wrsNames As New Dictionary(Of String, String)

    ''' <summary>
    ''' Runs the report set: for each member of the set's filter, the main report's filter is set to it,
    ''' every report of the workbook is recalculated, and a copy of the workbook is saved to the output
    ''' folder (HKCU outputDir) under the member's name.
    ''' </summary>
    Public Sub RunReport()
        If MainReport Is Nothing OrElse MainReport.reportSetMembers.Count = 0 Then Return
        Dim outputDir As Object = ""
        fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "outputDir", IO.Path.GetTempPath(), outputDir)
        IO.Directory.CreateDirectory(CStr(outputDir))
        Dim main As clsSubReport = MainReport.getMainReport()
        Dim book As Workbook = TheApplication.ActiveWorkbook
        For Each memberName As String In MainReport.reportSetMembers
            Dim member As IAMember = main.session.LookupMember(memberName)
            For Each r As clsSubReport In MainReport.AllReports
                Dim found As Boolean = False
                For Each selection As IADimSelection In r.Command_Renamed.Axes(IAAxisConstants.AXIS_FILTER).DimSelections
                    If Not selection.isInQuery OrElse selection.Dimension.UniqueName <> member.Dimension.UniqueName Then Continue For
                    selection.RemoveAll()
                    ' Held in the member set, where the slice navigation reads the filter member.
                    Dim slice As IAMemberSet = r.session.CreateMemberSet()
                    slice.Add(member)
                    selection.MemberSet = slice
                    found = True
                Next
                If Not found Then Continue For
                r.calculateReport()
            Next
            book.SaveCopyAs(IO.Path.Combine(CStr(outputDir), IO.Path.GetFileNameWithoutExtension(book.Name) & "_" & member.Caption & ".xls"))
        Next
    End Sub
#End Region

#Region "Formats, charts and data entry"
    ''' <summary>Data entry: while it is on, a value typed into a report cell is written back to the cube.</summary>
    Public Sub EnableDataEntry(ByVal pressed As Boolean)
        IARibbonProperties.UniqueInstance().EnableDataEntry(pressed)
        WatchDataEntry(pressed)
    End Sub
#End Region

End Class
