Imports System.Windows.Forms
Imports IAEngine.IAUserCommand
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel
Imports Control = IAReportLib.Tests.ReportJobsTests.Control

''' <summary>
''' The navigation jobs of the Excel add-in as the ribbon calls them: the report's slice (filter) member
''' stepped to its child, neighbours and parent, or replaced by a typed name; and the pages of a report
''' whose rows are paged.
''' </summary>
Public Class NavigationJobsTests

    ''' <summary>The cell of the year's page member, B1 as the report is drawn, is selected.</summary>
    Friend Shared Function SelectYearSlice(ByVal excel As Excel.Application) As Excel.Worksheet
        Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
        Assert.Equal("=PAGEVALUE(""Query1"",""[Year]"")", sheet.Range("B1").Formula)
        sheet.Range("B1").Select()
        Return sheet
    End Function

    ''' <summary>A ribbon navigation; a message, or an error shown in the add-in's crash dialog, fails the test instead of waiting on it.</summary>
    Private Shared Sub Navigate(ByVal addIn As IAReportLib.Report, ByVal id As String)
        Dim crash As String = Nothing
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick,
                Sub()
                    For Each f As frmCrash In Application.OpenForms.OfType(Of frmCrash)().ToList()
                        crash = f.message
                        f.Close()
                    Next
                End Sub
            closer.Start()
            Assert.Empty(ReportStartupTests.AnswerMessageBoxes(Sub() addIn.Navigate(New Control(id))))
        End Using
        Assert.Null(crash)
    End Sub

    <Fact>
    Public Sub SliceMemberIsSteppedToItsChildNeighboursAndParent()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = SelectYearSlice(excel)
                Dim bikes As New List(Of Object)
                For Each id As String In New String() {"mnuMemChild", "mnuMemNext", "mnuMemPrev", "mnuMemParent"}
                    Navigate(addIn, id)
                    bikes.Add(sheet.Range("B3").Value)
                Next
                ' All years, then 2023, 2024, 2023 and all years again.
                Assert.Equal(New Object() {100.0, 350.5, 100.0, 450.5}, bikes.ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub SliceMemberWithoutAChildOrNoSliceAtTheCellIsOnlyToldToTheUser()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = SelectYearSlice(excel)
                Navigate(addIn, "mnuMemChild")
                Dim messages As List(Of String) = ReportStartupTests.AnswerMessageBoxes(Sub() addIn.Navigate(New Control("mnuMemChild")))
                sheet.Range("A2").Select()
                messages.AddRange(ReportStartupTests.AnswerMessageBoxes(Sub() addIn.Navigate(New Control("mnuMemNext"))))
                Assert.Equal(New String() {"The slice member has no child members.", "Select a cell of a report that has a slice member."}, messages.ToArray())
                Assert.Equal(100.0, sheet.Range("B3").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub TypedMemberNameReplacesTheSlice()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = SelectYearSlice(excel)
                addIn.RibbonDoPageMemberChange(New Control("mnuNavMember"), "2024")
                Assert.Equal(New Object(,) {{"Bikes", 350.5, 3.0}, {"Parts", "", ""}}, ReportJobsTests.Cells(excel, "A3:C4"))
            End Sub)
    End Sub

    <Fact>
    Public Sub PagesOfAReportPagedByRowsAreSteppedThrough()
        ' With the store's Paging option on, a report of one item more than a page holds.
        Dim items As IEnumerable(Of Integer) = Enumerable.Range(1, IACommand.DefaultPageSize + 1)
        Dim cube As String = IO.Path.Combine(IO.Path.GetTempPath(), "Pages.cube.xml")
        IO.File.WriteAllText(cube, "<Olap><Catalog Name=""Shop""><Cube Name=""Sales""><Dimension Name=""Item""><Level Name=""Item""/>" &
            String.Concat(items.Select(Function(i) "<Member Name=""I" & i & """/>")) & "</Dimension><Measure Name=""Amount""/>" &
            String.Concat(items.Select(Function(i) "<Row Item=""I" & i & """ Amount=""" & i & """/>")) & "</Cube></Catalog></Olap>")
        Dim paging As Boolean = IACommand.IsPaging
        IACommand.IsPaging = True
        Try
            ReportJobsTests.WithNewReport(
                Sub(addIn, excel)
                    Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                    Assert.Equal("I50", sheet.Cells(IACommand.DefaultPageSize + 1, 1).Value)
                    Assert.Null(sheet.Cells(IACommand.DefaultPageSize + 2, 1).Value)
                    sheet.Range("A1").Select()
                    Dim shown As New List(Of Object)
                    ' Next on the last page stays there.
                    For Each id As String In New String() {"mnuPageNext", "mnuPageNext", "mnuPagePrev", "mnuPageNext", "mnuPageFirst", "mnuPageNext", "mnuPageTop"}
                        Navigate(addIn, id)
                        shown.Add(sheet.Range("A2").Value)
                    Next
                    addIn.DoPageChange(New Control("mnuPageNumber"), "Page 2")
                    shown.Add(sheet.Range("A2").Value)
                    Assert.Equal(New Object() {"I51", "I51", "I1", "I51", "I1", "I51", "I1", "I51"}, shown.ToArray())
                    Assert.Null(sheet.Range("A3").Value)
                    Assert.Equal("Page 2", IARibbonProperties.UniqueInstance().PageNumberValue)
                End Sub, cube)
        Finally
            IACommand.IsPaging = paging
            IO.File.Delete(cube)
        End Try
    End Sub

End Class
