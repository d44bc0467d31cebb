Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel
Imports Control = IAReportLib.Tests.ReportJobsTests.Control

''' <summary>
''' The analysis jobs of the Excel add-in on the report at A1 (rows Bikes and Parts; columns Amount and
''' Units), as the cell popup menu and the ribbon call them: drilling, drill mode, report type, inserted
''' columns, sort, filter and totals, custom MDX with undo and redo, and data entry.
''' </summary>
Public Class AnalysisJobsTests

    ''' <summary>A popup item, enabled as a licensed start leaves it, clicked on the cell.</summary>
    Friend Shared Sub Click(ByVal excel As Excel.Application, ByVal item As CommandBarButton, ByVal address As String, Optional ByVal fill As Action(Of ReportDialog) = Nothing)
        CType(excel.ActiveSheet, Excel.Worksheet).Range(address).Select()
        item.Enabled = True
        ReportStartupTests.AnswerMessageBoxes(Sub() ReportJobsTests.AnswerDialogs(Sub() item.Execute(), fill))
    End Sub

    ''' <summary>Runs a step, typing the text into each input box it shows and pressing OK; returns the texts of the messages it shows.</summary>
    Private Shared Function AnswerInputBox(ByVal action As Action, ByVal text As String) As List(Of String)
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType() Is GetType(Form)).ToList()
                        box.Controls.OfType(Of TextBox)().Single().Text = text
                        box.AcceptButton.PerformClick()
                    Next
                End Sub
            answer.Start()
            Return ReportStartupTests.AnswerMessageBoxes(action)
        End Using
    End Function

    ''' <summary>The rows that drill to detail on the cell lists.</summary>
    Private Shared Function DrillToDetailRows(ByVal addIn As IAReportLib.Report, ByVal excel As Excel.Application, ByVal cell As String) As String()
        Dim rows As New List(Of String)
        Click(excel, addIn.pumDrillToDetail, cell,
            Sub(d)
                For Each row As DataGridViewRow In d.Controls.OfType(Of DataGridView)().Single().Rows
                    If Not row.IsNewRow Then rows.Add(String.Join(" ", row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value))))
                Next
            End Sub)
        Return rows.ToArray()
    End Function

    <Fact>
    Public Sub DrillThroughListsTheCubeRowsBehindTheDataCell()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Assert.Equal(New String() {"Road 2023 100 1", "Road 2024 150 2", "Mountain 2024 200.5 1"}, DrillToDetailRows(addIn, excel, "B3"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DrillThroughIsNotRefusedForSeveralMembersAcrossTheColumns()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ' The year goes to the columns in the layout pane: 2023 and 2024 across them.
                Dim pane As frmLayout = IAReporterClass.TheAdHocForm
                pane.lstFilter.SelectedItem = "[Year]"
                pane.butToColumns.PerformClick()
                Assert.Equal(New String() {"Road 2023 100 1"}, DrillToDetailRows(addIn, excel, "B4"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DrillAcrossShowsTheMemberWithItsChildren()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumDrillAcross, "A3")
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {Nothing, Nothing}}, ReportJobsTests.Cells(excel, "A3:B6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DrillModeParentOnlyIsUsedByDrillInto()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumDrillModeParent, "A2")
                Assert.Equal(clsSubReport.eDrillModes.eParentOnly, IAReporterClass.MainReport.itemByName("Query1").drillMode)
                Click(excel, addIn.pumDrillInto, "A3")
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {Nothing, Nothing}}, ReportJobsTests.Cells(excel, "A3:B6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CollapseParentTakesTheChildrenAwayAgain()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumDrillInto, "A3")
                Click(excel, addIn.pumDrillCollapseParent, "A4")
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Parts", 12.0}, {Nothing, Nothing}}, ReportJobsTests.Cells(excel, "A3:B5"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CollapseParentLeavesTheReportAsItIsForASelectionOfSeveralCells()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumDrillInto, "A3")
                Click(excel, addIn.pumDrillCollapseParent, "A4:B5")
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {"Parts", 12.0}}, ReportJobsTests.Cells(excel, "A3:B6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub StaticReportIsNotRecalculatedUntilItIsDynamicAgain()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                Click(excel, addIn.pumReportTypeSatic, "A2")
                sheet.Range("B3").Value = 0
                addIn.EditReport(New Control("mnuRecalculateRep"))
                Assert.Equal(0.0, sheet.Range("B3").Value)
                Click(excel, addIn.pumReportTypeDynamic, "A2")
                addIn.EditReport(New Control("mnuRecalculateRep"))
                Assert.Equal(450.5, sheet.Range("B3").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub InsertedColumnTupleIsDrawnBesideTheReport()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumInsertColumn, "B2", Sub(d) CType(d, frmInsertTuple).edtMember.Text = "[Measures].[Amount]")
                Assert.Equal(New Object(,) {{Nothing, "Amount", "Units", "Amount"}, {"Bikes", 450.5, 4.0, 450.5}}, ReportJobsTests.Cells(excel, "A2:D3"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SortFilterAndTotalsChangeTheRows()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                CType(excel.ActiveSheet, Excel.Worksheet).Range("A2").Select()
                ReportJobsTests.AnswerDialogs(Sub() addIn.SortFilterTotals(New Control("mnuSort")), Sub(d) CType(d, frmSortFilter).cboType.SelectedItem = IAEngine.IAEngineEnum.IASortTypeConstants.SORTTYPE_BASC)
                Assert.Equal(New Object(,) {{"Parts", 12.0}, {"Bikes", 450.5}}, ReportJobsTests.Cells(excel, "A3:B4"))

                ReportJobsTests.AnswerDialogs(Sub() addIn.SortFilterTotals(New Control("mnuFilter")),
                    Sub(d)
                        CType(d, frmSortFilter).cboType.SelectedItem = IAEngine.IAEngineEnum.IAFilterTypeConstants.FILTERTYPE_TOPCOUNT
                        CType(d, frmSortFilter).edtValue.Text = "1"
                    End Sub)
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {Nothing, Nothing}}, ReportJobsTests.Cells(excel, "A3:B4"))

                ReportJobsTests.AnswerDialogs(Sub() addIn.SortFilterTotals(New Control("mnuSubTotal")), Sub(d) CType(d, frmSubTotals).lstTotals.SetItemChecked(0, True))
                Assert.Equal(462.5, ReportJobsTests.Cells(excel, "A3:B5").Cast(Of Object)().OfType(Of Double)().Max())
            End Sub)
    End Sub

    <Fact>
    Public Sub CalculatedMeasureIsAddedAsAColumn()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                CType(excel.ActiveSheet, Excel.Worksheet).Range("A2").Select()
                ReportJobsTests.AnswerDialogs(Sub() addIn.SortFilterTotals(New Control("mnuSetsAndCalcs")),
                    Sub(d)
                        CType(d, frmSetsAndCalcs).edtName.Text = "Twice"
                        CType(d, frmSetsAndCalcs).edtExpression.Text = "[Measures].[Amount] * 2"
                    End Sub)
                Assert.Equal(New Object(,) {{Nothing, "Amount", "Units", "Twice"}, {"Bikes", 450.5, 4.0, 901.0}}, ReportJobsTests.Cells(excel, "A2:D3"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CustomMDXIsDrawn()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                CType(excel.ActiveSheet, Excel.Worksheet).Range("A2").Select()
                Assert.Empty(AnswerInputBox(Sub() addIn.EditReport(New Control("mnuCustomMDX")), "SELECT {[Measures].[Units]} ON COLUMNS, {[Product].[Bikes].Children} ON ROWS FROM [Sales]"))
                Assert.Equal(New Object(,) {{Nothing, "Units"}, {"Road", 3.0}, {"Mountain", 1.0}}, ReportJobsTests.Cells(excel, "A2:B4"))
                ' Recalculated, the report runs the query it was given.
                addIn.EditReport(New Control("mnuRecalculateRep"))
                Assert.Equal(New Object(,) {{Nothing, "Units"}, {"Road", 3.0}, {"Mountain", 1.0}}, ReportJobsTests.Cells(excel, "A2:B4"))
            End Sub)
    End Sub

    <Fact>
    Public Sub RefusedCustomMDXKeepsTheReportAndSaysWhy()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                CType(excel.ActiveSheet, Excel.Worksheet).Range("A2").Select()
                Dim messages As List(Of String) = AnswerInputBox(Sub() addIn.EditReport(New Control("mnuCustomMDX")), "SELECT {[Measures].[Nonsense]} ON COLUMNS FROM [Sales]")
                Assert.Equal("The query failed" & vbCrLf & "Unknown name '[Measures].[Nonsense]' in cube 'Sales'.", messages.Single())
                Assert.Equal(New Object(,) {{Nothing, "Amount", "Units"}, {"Bikes", 450.5, 4.0}, {"Parts", 12.0, 4.0}}, ReportJobsTests.Cells(excel, "A2:C4"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoAfterCollapseParentWithTheCellLeftOutsideBringsTheChildrenBack()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumDrillInto, "A3")
                ' Collapsed at Mountain (A5), the report ends at row 4 and the active cell is in no report.
                Click(excel, addIn.pumDrillCollapseParent, "A5")
                Assert.Equal("", New IAReporterClass().GetReportAtCell(Nothing))
                addIn.EditReport(New Control("mnuUndo"))
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {"Parts", 12.0}}, ReportJobsTests.Cells(excel, "A3:B6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub RedoDrillsAgainAfterUndo()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Click(excel, addIn.pumDrillInto, "A3")
                addIn.EditReport(New Control("mnuUndo"))
                addIn.EditReport(New Control("mnuRedo"))
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {"Parts", 12.0}}, ReportJobsTests.Cells(excel, "A3:B6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DataEntryWritesATypedValueBackToTheCube()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ' A report of the year 2023 on a copy of the cube, so that what is written stays out of the other tests.
                Dim cube As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAReportLibTests", "DataEntry.cube.xml")
                IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml"), cube)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                sheet.Range("E1").Select()
                ReportJobsTests.AnswerDialogs(Sub() addIn.NewReport(New Control("mnuNewRep")), Sub(d) d.Controls.OfType(Of TextBox)().ElementAt(1).Text = "Provider=MSOLAP.2;Data Source=" & cube & ";Initial Catalog=Shop")
                Assert.Empty(AnswerInputBox(Sub() addIn.EditReport(New Control("mnuCustomMDX")), "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Bikes].[Road], [Product].[Bikes]} ON ROWS FROM [Sales] WHERE ([Year].[2023])"))
                Assert.Equal(New Object(,) {{"Road", 100.0}, {"Bikes", 100.0}}, ReportJobsTests.Cells(excel, "E3:F4"))

                ' Typed while data entry is off, a value stays in the sheet alone.
                sheet.Range("F3").Value = 110
                Assert.Equal(100.0, sheet.Range("F4").Value)
                addIn.EnableDisableDataentry(New Control("mnuDataEntry"), True)
                sheet.Range("F3").Value = 120
                addIn.EnableDisableDataentry(New Control("mnuDataEntry"), False)
                Assert.Equal(New Object(,) {{"Road", 120.0}, {"Bikes", 120.0}}, ReportJobsTests.Cells(excel, "E3:F4"))
            End Sub)
    End Sub

End Class
