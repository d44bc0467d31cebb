Imports System.Reflection
Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Calculation Viewer's jobs as Excel drives them: the reporting add-in is started behind its
''' licence check, draws a report from the stand-in cube, and then the viewer connects to the same Excel.
''' </summary>
Public Class CalcVisJobsTests

    Private Shared ReadOnly ReporterKey As String = ValmeVex.Client.Environment.Registry.ReporterTopRegKey
    Private Const ProviderKey As String = "CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}"
    Private Shared ReadOnly CubeFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml")

    Private Class Control
        Implements IRibbonControl
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
            Get
                Return "mnuNewRep"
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

    Private Class Ribbon
        Implements IRibbonUI
        Public Sub Invalidate() Implements IRibbonUI.Invalidate
        End Sub
        Public Sub InvalidateControl(ByVal ControlID As String) Implements IRibbonUI.InvalidateControl
        End Sub
    End Class

    ''' <summary>
    ''' Starts 022 behind its check on an Excel 2007 stand-in (OnConnection's steps after the check),
    ''' draws a new report at A1 from a saved connection to the stand-in cube, and connects the viewer
    ''' with the Menus setting on. Settings, library and provider registration are put back after.
    ''' </summary>
    Private Shared Sub WithReportAndViewer(ByVal action As Action(Of IAXCalcVis.IACalcVis, Excel.Application))
        Dim settings As RegistryKey = Registry.CurrentUser.CreateSubKey(ReporterKey)
        Dim saved As New Dictionary(Of String, Object)
        For Each name As String In settings.GetValueNames()
            saved(name) = settings.GetValue(name)
            settings.DeleteValue(name)
        Next
        Dim hadProvider As Boolean = Registry.ClassesRoot.OpenSubKey(ProviderKey) IsNot Nothing
        If Not hadProvider Then
            Dim provider As RegistryKey = Registry.ClassesRoot.CreateSubKey(ProviderKey)
            provider.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider")
            provider.CreateSubKey("ProgID").SetValue("", "MSOLAP.2")
        End If
        Dim library As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAXCalcVisTests")
        Try
            Dim excel As New Excel.Application("12.0")
            excel.Workbooks.Add()
            Dim report As New IAReportLib.Report
            GetType(IAReportLib.Report).GetField("iareporter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(report, New IAReporterClass)
            IAEngine.IAEngine.Startup()
            IAReporterClass.OldCulture = Threading.Thread.CurrentThread.CurrentCulture
            IAReporterClass.TheApplication = excel
            GetType(IAReportLib.Report).GetMethod("checkRegKeys", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(report, Nothing)
            IAReporterClass.TheIAForms = New IAForms.IAForms()
            IAReporterClass.ShowMenus = True
            report.createPopupMenu()
            GetType(IAReportLib.Report).GetMethod("Auto_Open", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(report, Nothing)
            report.ribbonLoaded(New Ribbon)
            Registry.CurrentUser.CreateSubKey(ReporterKey).SetValue("FileRoot", library)
            Registry.CurrentUser.CreateSubKey(ReporterKey).SetValue("Menus", True)
            IO.Directory.CreateDirectory(IO.Path.Combine(library, "connections"))
            IO.File.WriteAllLines(IO.Path.Combine(library, "connections", "Shop.conn"), New String() {"Provider=MSOLAP.2;Data Source=" & CubeFile & ";Initial Catalog=Shop", "Sales"})
            Answer(Of ReportDialog)(Sub() report.NewReport(New Control), Sub(d) d.AcceptButton.PerformClick())

            Dim viewer As New IAXCalcVis.IACalcVis
            viewer.OnConnection(excel, ext_ConnectMode.ext_cm_AfterStartup, viewer, New Object() {})
            action(viewer, excel)
        Finally
            If IAReporterClass.TheAdHocForm IsNot Nothing Then IAReporterClass.TheAdHocForm.Close()
            IAReporterClass.TheAdHocForm = Nothing
            IAReporterClass.MainReport = Nothing
            If IO.Directory.Exists(library) Then IO.Directory.Delete(library, True)
            settings = Registry.CurrentUser.CreateSubKey(ReporterKey)
            For Each name As String In settings.GetValueNames()
                settings.DeleteValue(name)
            Next
            For Each pair As KeyValuePair(Of String, Object) In saved
                settings.SetValue(pair.Key, pair.Value)
            Next
            If Not hadProvider Then Registry.ClassesRoot.DeleteSubKeyTree(ProviderKey)
        End Try
    End Sub

    ''' <summary>Runs a step; each form of type T it opens is handed to answer, then closed.</summary>
    Private Shared Sub Answer(Of T As Form)(ByVal action As Action, ByVal answerForm As Action(Of T))
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As T In Application.OpenForms.OfType(Of T)().ToList()
                        timer.Stop()
                        Try
                            answerForm(f)
                        Finally
                            If f.Visible Then f.Close()
                            timer.Start()
                        End Try
                    Next
                End Sub
            timer.Start()
            action()
        End Using
    End Sub

    ''' <summary>Clicks Calculation Viewer on the cell menu with the cell selected, and hands the viewer to look.</summary>
    Private Shared Sub ViewCalculation(ByVal excel As Excel.Application, ByVal address As String, ByVal look As Action(Of Form))
        CType(excel.ActiveSheet, Excel.Worksheet).Range(address).Select()
        Dim button As CommandBarButton = excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)().OfType(Of CommandBarButton)().Single(Function(c) c.Tag = "mnuViewFormula")
        Dim seen As Boolean = False
        Answer(Of Form)(Sub() button.Execute(), Sub(f) If f.Name = "frmViewCalc" Then look(f) : seen = True)
        Assert.True(seen)
    End Sub

    Private Shared Function Find(Of T As System.Windows.Forms.Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub ConnectAddsTheViewerToTheCellMenuAndDisconnectResetsIt()
        WithReportAndViewer(
            Sub(viewer, excel)
                Assert.Contains(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)(), Function(c) c.Caption = "Calculation Viewer")
                viewer.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, New Object() {})
                Assert.Empty(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)())
            End Sub)
    End Sub

    <Fact>
    Public Sub ViewShowsTheTupleBehindAReportCell()
        WithReportAndViewer(
            Sub(viewer, excel)
                ViewCalculation(excel, "B2",
                    Sub(f)
                        Dim tree As TreeView = Find(Of TreeView)(f, "trvTuple")
                        Assert.Equal(New String() {"Row", "Column", "Slice"}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                        Assert.Equal("Bikes", tree.Nodes(0).Nodes(0).Text)
                        Assert.Equal("Amount", tree.Nodes(1).Nodes(0).Text)
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub CopyWritesTheSelectionsAndTreeIntoTheSheetAfterOK()
        WithReportAndViewer(
            Sub(viewer, excel)
                ViewCalculation(excel, "B2",
                    Sub(f)
                        Using ok As New Timer With {.Interval = 100}
                            AddHandler ok.Tick, Sub()
                                                    For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "frmCopyValues").ToList()
                                                        d.AcceptButton.PerformClick()
                                                    Next
                                                End Sub
                            ok.Start()
                            Find(Of Button)(f, "butCopy").PerformClick()
                        End Using
                    End Sub)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                Assert.Equal("Current Selections", sheet.Range("A1").Value)
                ' The tree below it, one column deeper per level: Row > Bikes, Column > Amount.
                Assert.Equal("Row", sheet.Cells(2, 1).Value)
                Assert.Equal("Bikes", sheet.Cells(3, 2).Value)
                Assert.Equal("Column", sheet.Cells(4, 1).Value)
                Assert.Equal("Amount", sheet.Cells(5, 2).Value)
            End Sub)
    End Sub

End Class
