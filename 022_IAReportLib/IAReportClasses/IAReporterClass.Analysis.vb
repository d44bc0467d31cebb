Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports IAEngine.IAUserSession
Imports Microsoft.Office.Interop.Excel
Imports ValmeVex.Utility

''' <summary>
''' The analysis jobs of the reporter: the sort, filter, totals, insertions, sets and calculations and
''' actions forms the ribbon opens by id, and data entry (a value typed into a report's data cell
''' while it is on is written back to the cube in a transaction of the report's session).
''' </summary>
Partial Public Class IAReporterClass

    ''' <summary>The Excel whose cell changes data entry watches.</summary>
    Private Shared watchedApplication As Microsoft.Office.Interop.Excel.Application

    ''' <summary>The form of an analysis id of the ribbon, for the report at the active cell.</summary>
    Private Sub ShowAnalysisForm(ByVal id As String, ByVal r As clsSubReport)
        Dim form As Form
        Select Case id
            Case "mnuSort", "mnuFilter" : form = New frmSortFilter(r, id = "mnuFilter")
            Case "mnuSubTotal" : form = New frmSubTotals(r)
            Case "mnuSetsAndCalcs" : form = New frmSetsAndCalcs(r)
            Case "mnuInsertions" : form = New frmInsertTuple(True, "", Nothing)
            Case Else : form = New frmRunAction With {.theReport = r}
        End Select
        If form.ShowDialog() <> DialogResult.OK OrElse TypeOf form Is frmRunAction Then Return
        r.calculateReport()
    End Sub

    ''' <summary>
    ''' Switched on, the reports of the workbook write back in a transaction of their sessions and
    ''' Excel's cell changes are watched; switched off, what was written is committed.
    ''' </summary>
    Private Sub WatchDataEntry(ByVal pressed As Boolean)
        If MainReport Is Nothing Then Return
        If pressed AndAlso watchedApplication IsNot TheApplication Then
            AddHandler TheApplication.SheetChange, AddressOf CellChanged
            watchedApplication = TheApplication
        End If
        For Each r As clsSubReport In MainReport.AllReports
            If Not r.connected Then Continue For
            If pressed Then r.session.BeginTransaction() Else r.session.Commit()
        Next
    End Sub

    ''' <summary>
    ''' A number typed into a data cell of a report, while data entry is on, is written to the cell's
    ''' tuple through the engine (UPDATE CUBE, equal allocation) and the report's query is run and drawn again.
    ''' </summary>
    Private Shared Sub CellChanged(ByVal sheet As Object, ByVal target As Range)
        If Not IARibbonProperties.UniqueInstance().DataEntryPressStatus OrElse target.Count <> 1 OrElse Not IsNumeric(target.Value) Then Return
        Dim name As String = New IAReporterClass().GetReportAtCell(target)
        If name = "" Then Return
        Dim r As clsSubReport = MainReport.itemByName(name)
        Dim row As Integer = target.Row - r.topRow - r.headerRows
        Dim column As Integer = target.Column - r.leftColumn - r.headerColumns
        If row < 0 OrElse column < 0 OrElse r.Command_Renamed.Result Is Nothing Then Return
        If Not r.Command_Renamed.Result.ResultGrid.SetValue(row, column, CDbl(target.Value), IAAllocationConstants.EQUAL_ALLOCATION, Nothing, Nothing) Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MESSAGE, "The value could not be written back to the cube"), r.title)
        End If
        ' The report is recalculated, so that the values written show.
        r.calculateReport()
    End Sub

End Class

''' <summary>
''' Sorts or filters an axis of the report by the values of a member of the other axis (the engine's
''' sort and first filter of the axis).
''' </summary>
Public Class frmSortFilter
    Inherits ReportDialog
    Private report As clsSubReport
    Private isFilter As Boolean
    Public WithEvents cboAxis As ComboBox = AddField("Axis", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Public cboType As ComboBox = AddField("Type", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Public cboBy As ComboBox = AddField("By", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Public edtValue As TextBox = AddField("Value", New TextBox)

    Public Sub New(ByVal r As clsSubReport, ByVal forFilter As Boolean)
        report = r
        isFilter = forFilter
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, If(forFilter, "Filter", "Sort"))
        cboAxis.Items.AddRange(New Object() {IAAxisConstants.AXIS_ROWS, IAAxisConstants.AXIS_COLUMNS})
        cboType.Items.AddRange(If(forFilter, New Object() {IAFilterTypeConstants.FILTERTYPE_NONE, IAFilterTypeConstants.FILTERTYPE_TOPCOUNT, IAFilterTypeConstants.FILTERTYPE_BOTTOMCOUNT,
            IAFilterTypeConstants.FILTERTYPE_TOPPERCENT, IAFilterTypeConstants.FILTERTYPE_BOTTOMPERCENT, IAFilterTypeConstants.FILTERTYPE_ABOVE_INCL, IAFilterTypeConstants.FILTERTYPE_BELOW_INCL},
            New Object() {IASortTypeConstants.SORTTYPE_NONE, IASortTypeConstants.SORTTYPE_ASC, IASortTypeConstants.SORTTYPE_DESC, IASortTypeConstants.SORTTYPE_BASC, IASortTypeConstants.SORTTYPE_BDESC}))
        edtValue.Enabled = forFilter
        cboAxis.SelectedIndex = 0
        cboType.SelectedIndex = 0
    End Sub

    ''' <summary>The members of the other axis' result, to sort or filter by.</summary>
    Private Sub cboAxis_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboAxis.SelectedIndexChanged
        cboBy.Items.Clear()
        Dim other As IAAxisConstants = If(CType(cboAxis.SelectedItem, IAAxisConstants) = IAAxisConstants.AXIS_ROWS, IAAxisConstants.AXIS_COLUMNS, IAAxisConstants.AXIS_ROWS)
        Dim coordinates As IAResultCoordinates = report.Command_Renamed.Result.ResultAxes(other).ResultCoordinates
        For i As Integer = 0 To coordinates.Count - 1
            Dim tuple As IAMemberSet = coordinates(i).Tuple
            cboBy.Items.Add(tuple(tuple.Count - 1).UniqueName)
        Next
        If cboBy.Items.Count > 0 Then cboBy.SelectedIndex = 0
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Dim byTuple As IAMemberSet = report.session.CreateMemberSet()
        byTuple.Add(report.session.LookupMember(CStr(cboBy.SelectedItem)))
        Dim axis As IAAxis = report.Command_Renamed.Axes(CType(cboAxis.SelectedItem, IAAxisConstants))
        report.pushUndo()
        If isFilter Then
            axis.SetFilter1Info(CType(cboType.SelectedItem, IAFilterTypeConstants), False, Val(edtValue.Text), 0, byTuple)
        Else
            axis.SetSortInfo(CType(cboType.SelectedItem, IASortTypeConstants), byTuple)
        End If
    End Sub
End Class

''' <summary>Switches the total of each dimension on the rows and columns of the report on or off.</summary>
Public Class frmSubTotals
    Inherits ReportDialog
    Private selections As New List(Of IADimSelection)
    Private report As clsSubReport
    Public lstTotals As CheckedListBox = AddField("Totals", New CheckedListBox, 120)

    Public Sub New(ByVal r As clsSubReport)
        report = r
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Totals")
        For Each axis As IAAxisConstants In New IAAxisConstants() {IAAxisConstants.AXIS_ROWS, IAAxisConstants.AXIS_COLUMNS}
            For Each selection As IADimSelection In r.Command_Renamed.Axes(axis).DimSelections
                If Not selection.isInQuery Then Continue For
                selections.Add(selection)
                lstTotals.Items.Add(selection.Dimension.UniqueName, selection.SubtotalOn)
            Next
        Next
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        report.pushUndo()
        For i As Integer = 0 To selections.Count - 1
            selections(i).SubtotalOn = lstTotals.GetItemChecked(i)
        Next
    End Sub
End Class

''' <summary>A calculated member of the measures (a name and its MDX expression), added to the report's columns.</summary>
Public Class frmSetsAndCalcs
    Inherits ReportDialog
    Private report As clsSubReport
    Public edtName As TextBox = AddField("Name", New TextBox)
    Public edtExpression As TextBox = AddField("Expression", New TextBox)

    Public Sub New(ByVal r As clsSubReport)
        report = r
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Sets and Calculations")
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Dim s As IASession = report.session
        Dim calc As IACalcMember = s.CalcMembers.CreateCalcMemberFromString(s.Dimensions("Measures").DefaultHierarchy, Nothing, edtName.Text, edtExpression.Text,
            "", 0, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, True, edtName.Text, Nothing)
        If calc Is Nothing Then DialogResult = DialogResult.None : Return
        Dim selection As IADimSelection = report.Command_Renamed.Axes(IAAxisConstants.AXIS_COLUMNS).DimSelections("[Measures]")
        If selection Is Nothing Then DialogResult = DialogResult.None : Return
        report.pushUndo()
        selection.AddMember(calc)
    End Sub
End Class
