Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The report jobs of the Excel add-in, behind the licence check, as the ribbon calls them: a report is
''' made from the stand-in cube through a saved connection and drawn into the sheet's cells.
''' </summary>
Public Class ReportJobsTests

    Private Shared ReadOnly ReporterKey As String = ValmeVex.Client.Environment.Registry.ReporterTopRegKey
    Private Shared ReadOnly CubeFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml")

    Public Class Control
        Implements IRibbonControl
        Private ReadOnly fId As String
        Public Sub New(ByVal id As String)
            fId = id
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
            Get
                Return fId
            End Get
        End Property
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Friend Class Ribbon
        Implements IRibbonUI
        Public Sub Invalidate() Implements IRibbonUI.Invalidate
        End Sub
        Public Sub InvalidateControl(ByVal ControlID As String) Implements IRibbonUI.InvalidateControl
        End Sub
    End Class

    ''' <summary>
    ''' Starts the add-in behind the check with a library folder holding one saved connection to the
    ''' stand-in cube, and makes a new report at A1 through the ribbon, picking that connection.
    ''' </summary>
    Public Shared Sub WithNewReport(ByVal action As Action(Of IAReportLib.Report, Excel.Application), Optional ByVal cube As String = Nothing)
        ReportStartupTests.WithCleanSettings(
            Sub()
                Dim excel As Excel.Application = Nothing
                Dim addIn As IAReportLib.Report = ReportStartupTests.StartBehindTheCheck(excel)
                addIn.ribbonLoaded(New Ribbon)
                Dim library As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAReportLibTests")
                Registry.CurrentUser.CreateSubKey(ReporterKey).SetValue("FileRoot", library)
                ' In Excel the engine reads the same user key; a test process reads the service key, given the same library.
                Dim engine As RegistryKey = IAServiceCore.IAService.OurRootKey.CreateSubKey(IAServiceCore.IAService.OurKey)
                Dim engineRoot As Object = engine.GetValue("FileRoot")
                engine.SetValue("FileRoot", library)
                IO.Directory.CreateDirectory(IO.Path.Combine(library, "connections"))
                IO.File.WriteAllLines(IO.Path.Combine(library, "connections", "Shop.conn"), New String() {"Provider=MSOLAP.2;Data Source=" & If(cube, CubeFile) & ";Initial Catalog=Shop", "Sales"})
                Try
                    AnswerDialogs(Sub() addIn.NewReport(New Control("mnuNewRep")))
                    action(addIn, excel)
                Finally
                    If IAReporterClass.TheAdHocForm IsNot Nothing Then IAReporterClass.TheAdHocForm.Close()
                    IAReporterClass.TheAdHocForm = Nothing
                    IAReporterClass.MainReport = Nothing
                    If engineRoot Is Nothing Then engine.DeleteValue("FileRoot", False) Else engine.SetValue("FileRoot", engineRoot)
                    IO.Directory.Delete(library, True)
                End Try
            End Sub)
    End Sub

    ''' <summary>Runs a step, pressing OK on each report dialog it shows.</summary>
    Friend Shared Sub AnswerDialogs(ByVal action As Action, Optional ByVal fill As Action(Of ReportDialog) = Nothing)
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick,
                Sub()
                    For Each dialog As ReportDialog In Application.OpenForms.OfType(Of ReportDialog)().ToList()
                        If fill IsNot Nothing Then fill(dialog)
                        dialog.AcceptButton.PerformClick()
                    Next
                End Sub
            answer.Start()
            action()
        End Using
    End Sub

    Friend Shared Function Cells(ByVal excel As Excel.Application, ByVal address As String) As Object(,)
        Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
        Dim block As Array = CType(sheet.Range(address).Value, Array)
        Dim result(block.GetLength(0) - 1, block.GetLength(1) - 1) As Object
        For r As Integer = 0 To block.GetLength(0) - 1
            For c As Integer = 0 To block.GetLength(1) - 1
                result(r, c) = block.GetValue(r + 1, c + 1)
            Next
        Next
        Return result
    End Function

    <Fact>
    Public Sub NewReportFromACubeIsDrawnIntoTheSheet()
        WithNewReport(
            Sub(addIn, excel)
                ' The year, not on an axis, is the report's page: its name and member above the grid.
                Assert.Equal(New Object(,) {{"Year", "[Year].[All Year]", Nothing}, {Nothing, "Amount", "Units"}, {"Bikes", 450.5, 4.0}, {"Parts", 12.0, 4.0}}, Cells(excel, "A1:C4"))
                Assert.Equal("Query1", New IAReporterClass().GetReportAtCell(Nothing))
                Assert.True(IAReporterClass.TheAdHocForm.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportIsRecalculatedRenamedAndDeleted()
        WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                sheet.Range("B3").Value = 0
                addIn.EditReport(New Control("mnuRecalculateRep"))
                Assert.Equal(450.5, sheet.Range("B3").Value)
                Assert.Equal("=CELLVALUEXY(""Query1"",1,1)", sheet.Range("B3").Formula)

                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuRenameRep")), Sub(d) If TypeOf d Is frmRename Then CType(d, frmRename).edtName.Text = "Sales" : CType(d, frmRename).edtTitle.Text = "Sales by product")
                Assert.Equal("Sales by product", IAReporterClass.MainReport.itemByName("Sales").title)
                Assert.Equal(450.5, sheet.Range("B3").Value)

                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuDeleteRep")))
                Assert.Equal(0, IAReporterClass.MainReport.totalCount)
                Assert.Null(sheet.Range("B3").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoWithTheCellOutsideWorksOnTheReportJustRenamed()
        WithNewReport(
            Sub(addIn, excel)
                AnalysisJobsTests.Click(excel, addIn.pumDrillInto, "A3")
                CType(excel.ActiveSheet, Excel.Worksheet).Range("F10").Select()
                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuRenameRep")), Sub(d) If TypeOf d Is frmRename Then CType(d, frmRename).edtName.Text = "Sales")
                addIn.EditReport(New Control("mnuUndo"))
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Parts", 12.0}, {Nothing, Nothing}}, Cells(excel, "A3:B5"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DrillIntoShowsTheMemberWithItsChildrenAndUndoTakesThemAway()
        WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                sheet.Range("A3").Select()
                ' Behind the check the popup items are enabled, as a licensed start leaves them.
                Dim drillInto As CommandBarButton = excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)().OfType(Of CommandBarButton)().Single(Function(c) c.Tag = "pumDrillInto")
                drillInto.Enabled = True
                AnswerDialogs(Sub() drillInto.Execute())
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {"Parts", 12.0}}, Cells(excel, "A3:B6"))

                addIn.EditReport(New Control("mnuUndo"))
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Parts", 12.0}, {Nothing, Nothing}}, Cells(excel, "A3:B5"))
            End Sub)
    End Sub

    <Fact>
    Public Sub InsertedRowTupleIsDrawnBelowTheReport()
        WithNewReport(
            Sub(addIn, excel)
                Dim insertRow As CommandBarButton = addIn.pumInsertRow
                insertRow.Enabled = True
                CType(excel.ActiveSheet, Excel.Worksheet).Range("A4").Select()
                AnswerDialogs(Sub() insertRow.Execute(), Sub(d) CType(d, frmInsertTuple).edtMember.Text = "[Product].[Bikes].[Road]")
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Parts", 12.0}, {"Road", 250.0}}, Cells(excel, "A3:B5"))
            End Sub)
    End Sub

    <Fact>
    Public Sub WorkbookPasswordIsSetThenAskedBeforeTheSettingsOpen()
        WithNewReport(
            Sub(addIn, excel)
                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuWorkbookSettings")), Sub(d) CType(d, frmReportOptions).edtPassword.Text = "secret")
                Assert.Equal("secret", IAReporterClass.MainReport.excelPassword)

                Dim shown As New List(Of String)
                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuWorkbookSettings")),
                    Sub(d)
                        shown.Add(d.GetType().Name)
                        If TypeOf d Is frmProtection Then CType(d, frmProtection).edtPassword.Text = "secret"
                    End Sub)
                Assert.Equal(New String() {"frmProtection", "frmReportOptions"}, shown.ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportSetRunsTheReportForEachFilterMember()
        WithNewReport(
            Sub(addIn, excel)
                ' The year goes to the filter in the layout pane; the set is its two years.
                Dim pane As frmLayout = IAReporterClass.TheAdHocForm
                pane.lstFilter.SelectedItem = "[Year]"
                pane.butToFilter.PerformClick()
                AnswerDialogs(Sub() addIn.ReportSet(New Control("mnuDefineRepSet")),
                    Sub(d)
                        Dim members As CheckedListBox = d.Controls.OfType(Of CheckedListBox)().Single()
                        For i As Integer = 0 To members.Items.Count - 1
                            members.SetItemChecked(i, True)
                        Next
                    End Sub)
                Dim output As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAReportLibTests", "output")
                Registry.CurrentUser.CreateSubKey(ReporterKey).SetValue("outputDir", output)

                Assert.Empty(ReportStartupTests.AnswerMessageBoxes(Sub() addIn.ReportSet(New Control("mnuRunRepSet"))))

                Assert.Equal(New String() {"Book1_2023.xls", "Book1_2024.xls"}, IO.Directory.GetFiles(output).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
                Assert.Equal(350.5, CType(excel.ActiveSheet, Excel.Worksheet).Range("B3").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub SecondReportIsMadeTheMainReport()
        WithNewReport(
            Sub(addIn, excel)
                CType(excel.ActiveSheet, Excel.Worksheet).Range("E1").Select()
                AnswerDialogs(Sub() addIn.NewReport(New Control("mnuNewRep")))
                Assert.Equal("Bikes", CType(excel.ActiveSheet, Excel.Worksheet).Range("E3").Value)

                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuChangeMainRep")), Sub(d) d.Controls.OfType(Of ListBox)().Single().SelectedItem = "Query2")
                Assert.Equal("Query2", IAReporterClass.MainReport.getMainReport().name)
            End Sub)
    End Sub

    <Fact>
    Public Sub ConnectionsManagerSavesANewConnection()
        WithNewReport(
            Sub(addIn, excel)
                AnswerDialogs(Sub() addIn.EditReport(New Control("mnuIAOrganiseConnections")),
                    Sub(d)
                        Dim fields As TextBox() = d.Controls.OfType(Of TextBox)().ToArray()
                        fields(0).Text = "Stock"
                        fields(2).Text = "Stock"
                    End Sub)
                Dim saved As String() = IO.File.ReadAllLines(IO.Path.Combine(IAReporterClass.ConnectionsFolder(), "Stock.conn"))
                Assert.Equal("Stock", saved(1))
                Assert.StartsWith("Provider=MSOLAP.2;", saved(0))
            End Sub)
    End Sub

    <Fact>
    Public Sub SavedReportConnectionIsListedAndOpenedByNewReport()
        WithNewReport(
            Sub(addIn, excel)
                ' Without the library's own connection, the dialog holds only the report's.
                IO.File.Delete(IO.Path.Combine(IAReporterClass.ConnectionsFolder(), "Shop.conn"))
                AnswerDialogs(Sub() addIn.NewReport(New Control("mnuSaveReportConnection")), Sub(d) d.Controls.OfType(Of TextBox)().First().Text = "Copy")
                CType(excel.ActiveSheet, Excel.Worksheet).Range("E1").Select()
                Dim listed As Object() = Nothing
                AnswerDialogs(Sub() addIn.NewReport(New Control("mnuNewRep")), Sub(d) listed = d.Controls.OfType(Of ListBox)().Single().Items.Cast(Of Object)().ToArray())
                Assert.Equal(New Object() {"Copy"}, listed)
                Assert.Equal(450.5, CType(excel.ActiveSheet, Excel.Worksheet).Range("F3").Value)
            End Sub)
    End Sub

    ''' <summary>A second cube: the stand-in cube named Budget, with another amount for the mountain bikes; its connection string.</summary>
    Friend Shared Function OtherCubeConnection() As String
        Dim cube As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAReportLibTests", "Budget.cube.xml")
        IO.File.WriteAllText(cube, IO.File.ReadAllText(CubeFile).Replace("Amount=""200.5""", "Amount=""300""").Replace("Cube Name=""Sales""", "Cube Name=""Budget"""))
        Return "Provider=MSOLAP.2;Data Source=" & cube & ";Initial Catalog=Shop"
    End Function

    <Fact>
    Public Sub ChangedReportConnectionRunsTheReportOnTheOtherCube()
        WithNewReport(
            Sub(addIn, excel)
                IO.File.WriteAllLines(IO.Path.Combine(IAReporterClass.ConnectionsFolder(), "Budget.conn"), New String() {OtherCubeConnection(), "Budget"})
                AnswerDialogs(Sub() addIn.NewReport(New Control("mnuChangeRepConnection")), Sub(d) d.Controls.OfType(Of ListBox)().Single().SelectedItem = "Budget")
                Assert.Equal(New Object(,) {{"Bikes", 550.0, 4.0}, {"Parts", 12.0, 4.0}}, Cells(excel, "A3:C4"))
            End Sub)
    End Sub

End Class
