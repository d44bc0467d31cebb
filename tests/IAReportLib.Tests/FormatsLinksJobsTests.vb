Imports System.Windows.Forms
Imports Microsoft.Win32
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel
Imports Control = IAReportLib.Tests.ReportJobsTests.Control

''' <summary>
''' The format, help, link and chart jobs of the Excel add-in, behind the licence check, as the ribbon
''' calls them on a report drawn from the stand-in cube at A1 (Bikes 450.5/4, Parts 12/4).
''' </summary>
Public Class FormatsLinksJobsTests

    Private Shared ReadOnly ReporterKey As String = ValmeVex.Client.Environment.Registry.ReporterTopRegKey

    Private Shared Function Sheet(ByVal excel As Excel.Application) As Excel.Worksheet
        Return CType(excel.ActiveSheet, Excel.Worksheet)
    End Function

    <Fact>
    Public Sub CubeFormatsGiveTheValueCellsTheCubesNumberFormat()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ReportJobsTests.AnswerDialogs(Sub() addIn.EditReport(New Control("mnuCubeFormats")), Sub(d) CType(d, frmCubeFormats).chkCubeFormats.Checked = True)
                ' Amount's format is #,##0.00; Units has none in the cube.
                Assert.Equal("#,##0.00", Sheet(excel).Range("B3").NumberFormat)
                Assert.Equal(New String() {"450.50", "4", "12.00"}, New String() {Sheet(excel).Range("B3").Text, Sheet(excel).Range("C3").Text, Sheet(excel).Range("B4").Text})
            End Sub)
    End Sub

    <Fact>
    Public Sub MemberFormatIsViewedThenAppliedToItsRow()
        Dim saved As Dictionary(Of String, String) = IAReporterClass.UserFormats()
        Try
            ReportJobsTests.WithNewReport(
                Sub(addIn, excel)
                    Sheet(excel).Range("A3").Select()
                    ReportJobsTests.AnswerDialogs(Sub() addIn.EditReport(New Control("mnuViewStyles")), Sub(d) CType(d, frmUserFormats).edtFormat.Text = "0.000")
                    Assert.Equal("0.000", IAReporterClass.UserFormats()("[Product].[Bikes]"))

                    addIn.EditReport(New Control("mnuApplyStyles"))
                    Assert.Equal(New String() {"450.500", "4.000", "12"}, New String() {Sheet(excel).Range("B3").Text, Sheet(excel).Range("C3").Text, Sheet(excel).Range("B4").Text})
                End Sub)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(IAReporterClass.UserFormatsKey, False)
            For Each pair As KeyValuePair(Of String, String) In saved
                Registry.CurrentUser.CreateSubKey(IAReporterClass.UserFormatsKey).SetValue(pair.Key, pair.Value)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub PersonaliseTurnsTheStartScreenOff()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ReportJobsTests.AnswerDialogs(Sub() addIn.EditReport(New Control("mnuPersonalise")), Sub(d) d.Controls.OfType(Of CheckBox)().First().Checked = False)
                Assert.False(CBool(Registry.CurrentUser.OpenSubKey(ReporterKey).GetValue("showStartup")))
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpFileTheRegistryNames()
        Dim viewer As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAReportLibTests-help.sh")
        Dim opened As String = viewer & ".out"
        IO.File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & opened & """" & vbLf)
        Process.Start("chmod", "+x " & viewer).WaitForExit()
        ' Mono's help opens a file with the program MONO_HELP_VIEWER names.
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
        Try
            ReportJobsTests.WithNewReport(
                Sub(addIn, excel)
                    Registry.CurrentUser.CreateSubKey(ReporterKey).SetValue("Help", "/tmp/Reporter.chm")
                    addIn.EditReport(New Control("mnuhelp"))
                    For i As Integer = 1 To 50
                        If IO.File.Exists(opened) Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                    Assert.Equal("/tmp/Reporter.chm", IO.File.ReadAllText(opened).Trim())
                End Sub)
        Finally
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Nothing)
            IO.File.Delete(viewer)
            IO.File.Delete(opened)
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductAndTheRefusedLicence()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim shown As String = Nothing
                Using answer As New Timer With {.Interval = 100}
                    AddHandler answer.Tick,
                        Sub()
                            For Each about As ValmeVex.Client.UI.HelpAboutForm In Application.OpenForms.OfType(Of ValmeVex.Client.UI.HelpAboutForm)().ToList()
                                shown = about.Controls.OfType(Of Label)().Single().Text
                                about.Close()
                            Next
                        End Sub
                    answer.Start()
                    addIn.EditReport(New Control("mnuAbout"))
                End Using
                Assert.StartsWith(ValmeVex.Branding.BrandingManager.IAProductName & vbLf, shown)
                Assert.Contains(vbLf & "No licence" & vbLf, shown)
            End Sub)
    End Sub

    ''' <summary>A page that, when the browser opens it (it is run), leaves the file page.out behind.</summary>
    Private Shared Function PageFile(ByVal name As String) As String
        Dim page As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAReportLibTests-" & name & ".sh")
        IO.File.WriteAllText(page, "#!/bin/sh" & vbLf & "touch """ & page & ".out""" & vbLf)
        Process.Start("chmod", "+x " & page).WaitForExit()
        Return page
    End Function

    Private Shared Function Opened(ByVal page As String) As Boolean
        For i As Integer = 1 To 50
            If IO.File.Exists(page & ".out") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Opened = IO.File.Exists(page & ".out")
        IO.File.Delete(page)
        IO.File.Delete(page & ".out")
    End Function

    <Fact>
    Public Sub PortalOpensTheAddressGivenInTheBrowserAndKeepsIt()
        Dim page As String = PageFile("portal")
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ReportJobsTests.AnswerDialogs(Sub() addIn.NewReport(New Control("mnuOpenPortal")), Sub(d) d.Controls.OfType(Of TextBox)().Single().Text = page)
                Assert.True(Opened(page))
                Assert.Equal(page, Registry.CurrentUser.OpenSubKey(ReporterKey).GetValue("Portal"))
            End Sub)
    End Sub

    <Fact>
    Public Sub RegisterOpensTheRegisterPageTheMachineNames()
        Dim page As String = PageFile("register")
        Dim machine As RegistryKey = Registry.LocalMachine.CreateSubKey(ReporterKey)
        Dim old As Object = machine.GetValue("RegisterPage")
        machine.SetValue("RegisterPage", " " & page & " ")
        Try
            ReportJobsTests.WithNewReport(
                Sub(addIn, excel)
                    ' The Help menu's Register item (Excel before 12; the ribbon has none) runs this handler.
                    GetType(IAReportLib.Report).GetMethod("mnuIAHelpRegister_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(addIn, New Object() {Nothing, False})
                    Assert.True(Opened(page))
                End Sub)
        Finally
            If old Is Nothing Then machine.DeleteValue("RegisterPage", False) Else machine.SetValue("RegisterPage", old)
        End Try
    End Sub

    <Fact>
    Public Sub NewWebServicesReportIsRenderedIntoTheWorkbook()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim cubeSheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                ' The rendered sheet is moved in after the last sheet (as "Sheet1 (2)").
                Dim rendered As Excel.Worksheet = LinksJobsTests.NewWebReport(addIn, excel)
                Assert.Equal("/Sales/Regions", CType(IAReporterClass.MainReport.WRSReports(0), clsWRSReport).serverFilename)
                Assert.Equal("Sales for North Central", rendered.Range("A1").Value)
                ' Its drill cells become drill formulas there, under the name the sheet took; the cube report keeps its cells.
                Assert.StartsWith("=IADRILLRS(", CStr(rendered.Range("A2").Formula))
                Assert.Equal("Bikes", cubeSheet.Range("A3").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub AddChartChartsTheReportsValues()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                addIn.AddChart(New Control("mnuAddChart"))
                Dim chart As Excel.Chart = excel.ActiveWorkbook.Charts(1)
                Assert.Equal("Query1", chart.Name)
                Assert.Equal("Amount", chart.SeriesCollection(1).Name)
                Assert.Equal(New Object() {"Bikes", "Parts"}, chart.SeriesCollection(1).XValues)
                Assert.Equal(New Object() {450.5, 12.0}, chart.SeriesCollection(1).Values)
            End Sub)
    End Sub

End Class
