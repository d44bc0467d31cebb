Imports System.Windows.Forms
Imports Microsoft.Win32
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel
Imports Control = IAReportLib.Tests.ReportJobsTests.Control

''' <summary>
''' The jobs on the reporting-services (WRS) reports of a workbook and the exception highlighting, as the
''' menus and ribbon call them, on a report drawn from the stand-in cube at A1 (Bikes 450.5/4, Parts 12/4)
''' and the stand-in report server's /Sales/Regions (its title names the city of the Region parameter).
''' </summary>
Public Class LinksJobsTests

    ''' <summary>A web-services report of /Sales/Regions through the ribbon and the directory dialog; its sheet.</summary>
    Friend Shared Function NewWebReport(ByVal addIn As IAReportLib.Report, ByVal excel As Excel.Application) As Excel.Worksheet
        IAEngine.AlteRo.Tests.ReportServerHost.Start()
        Dim folder As String = IO.Path.Combine(IAEngine.AlteRo.Tests.ReportServerHost.Catalog, "Sales")
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Regions.rdl"), IO.Path.Combine(folder, "Regions.rdl"), True)
        Registry.CurrentUser.CreateSubKey(ValmeVex.Client.Environment.Registry.ReporterTopRegKey).SetValue("LastWRSLocation", IAEngine.AlteRo.Tests.ReportServerHost.Url)
        Using answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick,
                Sub()
                    For Each directory As Form In Application.OpenForms.OfType(Of IARepServ.frmDirectory)().ToList()
                        answer.Stop()
                        CType(directory.Controls.Find("butGO", True)(0), Button).PerformClick()
                        Dim tree As TreeView = CType(directory.Controls.Find("trvFolders", True)(0), TreeView)
                        Dim nodes As New List(Of TreeNode)(tree.Nodes.Cast(Of TreeNode)())
                        For i As Integer = 0 To Integer.MaxValue
                            If i >= nodes.Count Then Exit For
                            nodes.AddRange(nodes(i).Nodes.Cast(Of TreeNode)())
                        Next
                        tree.SelectedNode = nodes.First(Function(n) TypeOf n.Tag Is IARepServ.IADirectory AndAlso CType(n.Tag, IARepServ.IADirectory).path = "/Sales")
                        CType(directory.Controls.Find("lstFiles", True)(0), ListView).Items(0).Selected = True
                        CType(directory.Controls.Find("butOK", True)(0), Button).PerformClick()
                    Next
                End Sub
            answer.Start()
            addIn.NewReport(New Control("mnuRepServRep"))
        End Using
        Return CType(excel.ActiveSheet, Excel.Worksheet)
    End Function

    ''' <summary>A menu item's handler (the Edit menu of Excel before 12; the ribbon has none).</summary>
    Private Shared Sub Menu(ByVal addIn As IAReportLib.Report, ByVal handler As String, ByVal fill As Action(Of ReportDialog))
        ReportJobsTests.AnswerDialogs(Sub() GetType(IAReportLib.Report).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(addIn, New Object() {Nothing, False}), fill)
    End Sub

    <Fact>
    Public Sub DimensionLinkedToAParameterRendersTheWebReportWhenTheSliceChanges()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim report As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                Dim web As Excel.Worksheet = NewWebReport(addIn, excel)
                Assert.Equal("Sales for North Central", web.Range("A1").Value)
                Menu(addIn, "mnuIAEditReportQueryLinksIAToRSLinks_Click",
                     Sub(d)
                         Dim links As frmIARSLinks = CType(d, frmIARSLinks)
                         links.cboDimension.SelectedItem = "[Year]"
                         links.cboReport.SelectedItem = "WRS1"
                         links.cboParameter.SelectedItem = "Region"
                         links.edtPairs.Text = "2023,S"
                     End Sub)

                ' The slice goes from all years to 2023, which the link gives Region S.
                report.Range("B1").Select()
                Assert.Empty(ReportStartupTests.AnswerMessageBoxes(Sub() addIn.Navigate(New Control("mnuMemChild"))))
                Assert.Equal(100.0, report.Range("B3").Value)
                Assert.Equal("Sales for South Central", web.Range("A1").Value)

                Menu(addIn, "mnuIAEditReportQueryLinksIAToRSLinks_Click",
                     Sub(d)
                         CType(d, frmIARSLinks).lstLinks.SelectedIndex = 0
                         CType(d, frmIARSLinks).butRemove.PerformClick()
                     End Sub)
                Assert.Null(AlteRo.RSLinking.FindLinksToRS("Shop", "Sales"))
            End Sub)
    End Sub

    <Fact>
    Public Sub WebReportPropertiesShowAndChangeItsParameters()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim report As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                Dim web As Excel.Worksheet = NewWebReport(addIn, excel)
                Dim shown As String = Nothing
                Menu(addIn, "mnuIAEditWRSReports_Click",
                     Sub(d)
                         Dim properties As frmWRSProperties = CType(d, frmWRSProperties)
                         shown = properties.edtServer.Text & " " & properties.edtReport.Text & " " & properties.edtParameters.Text
                         properties.edtParameters.Text = "Region=S;"
                     End Sub)
                Assert.StartsWith(IAEngine.AlteRo.Tests.ReportServerHost.Url & " /Sales/Regions ", shown)
                Assert.Contains("Region=N;", shown)
                Assert.Equal("Sales for South Central", web.Range("A1").Value)
                Assert.Equal(450.5, report.Range("B3").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub ExceptionStyleColoursTheValuesInItsRange()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ReportJobsTests.AnswerDialogs(Sub() addIn.EditReport(New Control("mnuExceptionStyle")),
                                              Sub(d)
                                                  CType(d, frmExceptionStyle).edtFrom.Text = "10"
                                                  CType(d, frmExceptionStyle).edtTo.Text = "20"
                                              End Sub)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                ' Only Parts' amount (12) lies in the range; red is 255.
                Assert.Equal(New Object() {16777215.0, 16777215.0, 255.0, 16777215.0},
                             New Object() {sheet.Range("B3").Interior.Color, sheet.Range("C3").Interior.Color, sheet.Range("B4").Interior.Color, sheet.Range("C4").Interior.Color})
            End Sub)
    End Sub

End Class
