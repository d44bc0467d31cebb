Imports System.Windows.Forms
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

    ''' <summary>The year goes to the report's filter in the layout pane; E1 holds its page formula and is selected.</summary>
    Friend Shared Function SelectYearSlice(ByVal excel As Excel.Application) As Excel.Worksheet
        Dim pane As frmLayout = IAReporterClass.TheAdHocForm
        pane.lstFilter.SelectedItem = "[Year]"
        pane.butToFilter.PerformClick()
        Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
        sheet.Range("E1").Formula = "=PAGEVALUE(""Query1"",""[Year]"")"
        sheet.Range("E1").Select()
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
                    bikes.Add(sheet.Range("B2").Value)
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
                Assert.Equal(100.0, sheet.Range("B2").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub TypedMemberNameReplacesTheSlice()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                Dim sheet As Excel.Worksheet = SelectYearSlice(excel)
                addIn.RibbonDoPageMemberChange(New Control("mnuNavMember"), "2024")
                Assert.Equal(New Object(,) {{"Bikes", 350.5, 3.0}, {"Parts", Nothing, Nothing}}, ReportJobsTests.Cells(excel, "A2:C3"))
            End Sub)
    End Sub

    <Fact>
    Public Sub PagesOfAReportPagedByRowsAreSteppedThrough()
        ReportJobsTests.WithNewReport(
            Sub(addIn, excel)
                ' One row a page, on the report's command, where the engine reads the page size.
                IAReporterClass.MainReport.itemByName("Query1").Command_Renamed.RowPageSize = 1
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                sheet.Range("A1").Select()
                Dim shown As New List(Of Object)
                For Each id As String In New String() {"mnuPageNext", "mnuPagePrev", "mnuPageNext", "mnuPageFirst", "mnuPageNext", "mnuPageTop"}
                    Navigate(addIn, id)
                    shown.Add(sheet.Range("A2").Value)
                Next
                addIn.DoPageChange(New Control("mnuPageNumber"), "Page 2")
                shown.Add(sheet.Range("A2").Value)
                Assert.Equal(New Object() {"Parts", "Bikes", "Parts", "Bikes", "Parts", "Bikes", "Parts"}, shown.ToArray())
                Assert.Null(sheet.Range("A3").Value)
                Assert.Equal("Page 2", IARibbonProperties.UniqueInstance().PageNumberValue)
            End Sub)
    End Sub

End Class
