Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports IAReportClasses
Imports Xunit
Imports Control = IAReportLib.Tests.ReportJobsTests.Control
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The library jobs of the Excel add-in as the ribbon and the full menu call them: a report is saved to
''' and opened from the local library (FileRoot) and the central library (the file-store stand-in of
''' stubs/IAEngineServerHost on free 127.0.0.1 ports, found through FileRoot\Config\services.cfg), a
''' server report set is run, the libraries are organised, a report is exported for the iPad; the store
''' dialog is answered as a user would.
''' </summary>
Public Class LibraryJobsTests

    Private Shared ReadOnly Library As String = Path.Combine(Path.GetTempPath(), "IAReportLibTests")
    Private Shared ReadOnly Central As String = Path.Combine(Path.GetTempPath(), "LibraryJobsTests")
    Private Shared ReadOnly Services As String = StartServers()

    ''' <summary>Starts the central file store and report server once; returns the lines of services.cfg.</summary>
    Private Shared Function StartServers() As String
        If Directory.Exists(Central) Then Directory.Delete(Central, True)
        Directory.CreateDirectory(Path.Combine(Central, "Library"))
        Dim libraryPort As Integer = FreePort(), xl As Integer = FreePort()
        IAEngineServerHost.Program.Start(Central, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml"), libraryPort, xl)
        Return "TCP://127.0.0.1:" & libraryPort & "/IAApplicationLibraryServices" & vbLf & "TCP://127.0.0.1:" & xl & "/IAWebDeploymentServices" & vbLf
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' A new report, with the engine's services (registry FileRoot of 025's key) pointed at the library,
    ''' whose Config folder names the stand-in servers; the 025 value is put back after.
    ''' </summary>
    Private Shared Sub WithReportAndServers(ByVal action As Action(Of IAReportLib.Report, Excel.Application))
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Directory.CreateDirectory(Path.Combine(Library, "Config"))
                File.WriteAllText(Path.Combine(Library, "Config", "services.cfg"), Services)
                Dim key As RegistryKey = IAServiceCore.IAService.OurRootKey.CreateSubKey(IAServiceCore.IAService.OurKey)
                Dim oldRoot As Object = key.GetValue("FileRoot")
                key.SetValue("FileRoot", Library)
                IAServiceCore.IAService.GetIARoot()
                IAEngineServer.IACentralFiles.ResetConnection()
                Try
                    action(addIn, excel)
                Finally
                    If oldRoot Is Nothing Then key.DeleteValue("FileRoot", False) Else key.SetValue("FileRoot", oldRoot)
                    IAServiceCore.IAService.GetIARoot()
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs a step, answering the store dialog with OK (after its Server button, for the central
    ''' library, and picking a file when one is named) and each message box with OK; returns the messages' texts.
    ''' </summary>
    Private Shared Function AnswerStore(ByVal action As Action, ByVal fromCentral As Boolean, Optional ByVal pick As String = Nothing) As List(Of String)
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick,
                Sub()
                    For Each store As Form In Application.OpenForms.OfType(Of IAStore.frmStore)().Where(Function(f) f.Visible).ToList()
                        If fromCentral Then PressToolbarButton(store, "SERVER")
                        If pick IsNot Nothing Then SelectFile(store, pick)
                        CType(store.Controls.Find("butOK", True)(0), Button).PerformClick()
                    Next
                End Sub
            answer.Start()
            Return ReportStartupTests.AnswerMessageBoxes(action)
        End Using
    End Function

    Private Shared Sub PressToolbarButton(ByVal store As Form, ByVal tag As String)
        Dim bar As ToolBar = CType(store.Controls.Find("tlbMain", True)(0), ToolBar)
        Dim button As ToolBarButton = bar.Buttons.Cast(Of ToolBarButton)().Single(Function(b) CStr(b.Tag) = tag)
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, New Object() {New ToolBarButtonClickEventArgs(button)})
    End Sub

    Private Shared Sub SelectFile(ByVal store As Form, ByVal name As String)
        For Each item As ListViewItem In CType(store.Controls.Find("lstFiles", True)(0), ListView).Items
            item.Selected = item.Text.EndsWith(name)
        Next
    End Sub

    ''' <summary>The workbook is closed and opened again from the library.</summary>
    Private Shared Sub Reopen(ByVal addIn As IAReportLib.Report, ByVal excel As Excel.Application, ByVal fromCentral As Boolean)
        excel.ActiveWorkbook.Close()
        IAReporterClass.MainReport = Nothing
        Assert.Empty(AnswerStore(Sub() addIn.NewReport(New Control("mnuOpenRep")), fromCentral, "Book1.xls"))
        Assert.Equal("Book1.xls", excel.ActiveWorkbook.Name)
    End Sub

    ''' <summary>The workbook is closed, opened again from the library, and its report drawn again.</summary>
    Private Shared Sub ReopenAndDraw(ByVal addIn As IAReportLib.Report, ByVal excel As Excel.Application, ByVal fromCentral As Boolean)
        Reopen(addIn, excel, fromCentral)
        CType(excel.ActiveSheet, Excel.Worksheet).Range("A1:C4").Value = Nothing
        addIn.EditReport(New Control("mnuRedrawRep"))
        Assert.Equal(New Object(,) {{Nothing, "Amount", "Units"}, {"Bikes", 450.5, 4.0}, {"Parts", 12.0, 4.0}}, ReportJobsTests.Cells(excel, "A2:C4"))
    End Sub

    <Fact>
    Public Sub ReportIsSavedToTheLocalLibraryAndOpenedFromIt()
        WithReportAndServers(
            Sub(addIn, excel)
                Assert.Empty(AnswerStore(Sub() addIn.NewReport(New Control("mnuSave")), False))
                Assert.True(File.Exists(Path.Combine(Library, "Book1.xls")))
                ReopenAndDraw(addIn, excel, False)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReopenedReportIsDrilledIntoWithoutARedraw()
        WithReportAndServers(
            Sub(addIn, excel)
                Assert.Empty(AnswerStore(Sub() addIn.NewReport(New Control("mnuSave")), False))
                Reopen(addIn, excel, False)
                AnalysisJobsTests.Click(excel, addIn.pumDrillInto, "A3")
                Assert.Equal(New Object(,) {{"Bikes", 450.5}, {"Road", 250.0}, {"Mountain", 200.5}, {"Parts", 12.0}}, ReportJobsTests.Cells(excel, "A3:B6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub LocalReportThatExcelCannotOpenIsToldToTheUser()
        WithReportAndServers(
            Sub(addIn, excel)
                File.WriteAllText(Path.Combine(Library, "Stock.xls"), "stock")
                Dim messages As List(Of String) = AnswerStore(Sub() addIn.NewReport(New Control("mnuOpenRep")), False, "Stock.xls")
                Assert.Contains("Stock.xls", messages.Single())
                Assert.Equal("Book1", excel.ActiveWorkbook.Name)
                Assert.True(excel.EnableEvents)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportWhoseLinkIsBrokenKeepsItsConnectionWhenTheFileChanges()
        WithReportAndServers(
            Sub(addIn, excel)
                ReportJobsTests.AnswerDialogs(Sub() addIn.NewReport(New Control("mnuSaveReportConnection")), Sub(d) d.Controls.OfType(Of TextBox)().First().Text = "Linked")
                addIn.NewReport(New Control("mnuBreakLink"))
                File.WriteAllLines(Path.Combine(Library, "connections", "Linked.conn"), New String() {ReportJobsTests.OtherCubeConnection(), "Budget"})
                Assert.Empty(AnswerStore(Sub() addIn.NewReport(New Control("mnuSave")), False))
                ReopenAndDraw(addIn, excel, False)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavedReportViewIsShownWhenTheWorkbookIsOpenedAgain()
        WithReportAndServers(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = NavigationJobsTests.SelectYearSlice(excel)
                addIn.RibbonDoPageMemberChange(New Control("mnuNavMember"), "2024")
                sheet.Range("A1").Select()
                addIn.NewReport(New Control("mnuSaveReportView"))
                Assert.True(File.Exists(Path.Combine(Library, "Book1.xls")))
                excel.ActiveWorkbook.Close()
                IAReporterClass.MainReport = Nothing
                Assert.Empty(AnswerStore(Sub() addIn.NewReport(New Control("mnuOpenRep")), False, "Book1.xls"))
                CType(excel.ActiveSheet, Excel.Worksheet).Range("A1:C4").Value = Nothing
                addIn.EditReport(New Control("mnuRedrawRep"))
                Assert.Equal(New Object(,) {{"Bikes", 350.5, 3.0}, {"Parts", "", ""}}, ReportJobsTests.Cells(excel, "A3:C4"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportIsSavedToTheCentralLibraryAndOpenedFromIt()
        WithReportAndServers(
            Sub(addIn, excel)
                File.Delete(Path.Combine(Central, "Library", "Book1.xls"))
                Assert.Empty(AnswerStore(Sub() addIn.NewReport(New Control("mnuSave")), True))
                Assert.True(File.Exists(Path.Combine(Central, "Library", "Book1.xls")))
                ReopenAndDraw(addIn, excel, True)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavingOverACentralReportAsksFirstAndNoKeepsIt()
        WithReportAndServers(
            Sub(addIn, excel)
                Dim saved As String = Path.Combine(Central, "Library", "Book1.xls")
                File.WriteAllText(saved, "kept")
                Dim asked As String = AnswerStore(Sub() addIn.NewReport(New Control("mnuSave")), True).Single()
                Assert.True(asked.StartsWith("Overwrite ") AndAlso asked.EndsWith("Book1.xls?"), asked)
                Assert.Equal("kept", File.ReadAllText(saved))
                ' The copy made for the server is gone too.
                Assert.Empty(Directory.GetFiles(Library, "*.xls"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ServerReportSetChosenInTheCentralLibraryIsRun()
        WithReportAndServers(
            Sub(addIn, excel)
                File.WriteAllText(Path.Combine(Central, "Library", "Bikes set.xls"),
                    "<ReportSet Catalog=""Shop"" Cube=""Sales""><Query Name=""Bikes"" Title=""Bikes"">SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Bikes].CHILDREN} ON ROWS FROM [Sales]</Query></ReportSet>")
                Assert.Equal(New String() {"The Report set has run"}, AnswerStore(Sub() addIn.ReportSet(New Control("mnuRunSrvRepSet")), False, "Bikes set.xls").ToArray())
                Dim output As String = Directory.GetFiles(Path.Combine(Central, "Library"), "Bikes.html", SearchOption.AllDirectories).Single()
                Assert.Contains("<th>Road</th><td>250</td>", File.ReadAllText(output))
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportIsExportedForTheIPadFromTheFullMenu()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ' The export item is on the full menu when the IPAD setting is on.
                Registry.CurrentUser.CreateSubKey(ValmeVex.Client.Environment.Registry.ReporterTopRegKey).SetValue("IPAD", True)
                GetType(IAReportLib.Report).GetMethod("addMenu", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(addIn, Nothing)
                Dim file As String = Path.Combine(Library, "Sales.XDA")
                Using answer As New Timer With {.Interval = 100}
                    AddHandler answer.Tick,
                        Sub()
                            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "DialogForm").ToList()
                                Dim dialog As Object = box.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), ComboBox).Text = file
                                CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), Button).PerformClick()
                            Next
                        End Sub
                    answer.Start()
                    addIn.mnuIASaveIPAD.Execute()
                End Using
                Dim report As XElement = XElement.Load(file).Elements().Single()
                Assert.Equal("Query1", CStr(report.Attribute("name")))
                Assert.Contains("[Product]", CStr(report.Element("MDX")))
            End Sub)
    End Sub

    <Fact>
    Public Sub OrganiseLibrariesCopiesALocalReportIntoTheCentralLibrary()
        WithReportAndServers(
            Sub(addIn, excel)
                File.WriteAllText(Path.Combine(Library, "Stock.xls"), "stock")
                Using answer As New Timer With {.Interval = 100}
                    AddHandler answer.Tick,
                        Sub()
                            For Each store As Form In Application.OpenForms.OfType(Of IAStore.frmStore)().Where(Function(f) f.Visible).ToList()
                                SelectFile(store, "Stock.xls")
                                PressToolbarButton(store, "COPY")
                                PressToolbarButton(store, "SERVER")
                                PressToolbarButton(store, "PASTE")
                                CType(store.Controls.Find("butOK", True)(0), Button).PerformClick()
                            Next
                        End Sub
                    answer.Start()
                    Assert.Empty(ReportStartupTests.AnswerMessageBoxes(Sub() addIn.EditReport(New Control("mnuIAOrganiseLibraries"))))
                End Using
                Assert.Equal("stock", File.ReadAllText(Path.Combine(Central, "Library", "Stock.xls")))
            End Sub)
    End Sub

End Class
