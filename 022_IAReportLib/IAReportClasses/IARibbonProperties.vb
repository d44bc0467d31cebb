''' <summary>
''' The state of the ribbon's controls, one instance for the Excel process: which commands are
''' enabled for the report at the active cell, the paging direction and page number, and whether
''' data entry is switched on. With no report every command stays disabled.
''' </summary>
Public Class IARibbonProperties

    Private Shared instance As IARibbonProperties

    Public Shared Function UniqueInstance() As IARibbonProperties
        If instance Is Nothing Then instance = New IARibbonProperties
        Return instance
    End Function

    ''' <summary>Paging moves by rows (the first entry of the rows/columns drop-down), else by columns.</summary>
    Public Property PagingByRow As Boolean = True
    Public Property PageNumberValue As String = ""
    Public Property DataEntryPressStatus As Boolean

    Public Sub EnableDataEntry(ByVal pressed As Boolean)
        DataEntryPressStatus = pressed
    End Sub

    Public Property SaveReportViewEnabled As Boolean
    Public Property SaveReportConnectionEnabled As Boolean
    Public Property BreakLinkToConnectionEnabled As Boolean
    Public Property ChangeRepConnectionEnabled As Boolean
    Public Property UndoEnabled As Boolean
    Public Property RedoEnabled As Boolean
    Public Property AddChartEnabled As Boolean
    Public Property CustomMDXEnabled As Boolean
    Public Property EditRepLinksEnabled As Boolean
    Public Property SortEnabled As Boolean
    Public Property FilterEnabled As Boolean
    Public Property SubTotalEnabled As Boolean
    Public Property SetsAndCalcsEnabled As Boolean
    Public Property InsertionsEnabled As Boolean
    Public Property ActionsEnabled As Boolean
    Public Property NavigateByMembersEnabled As Boolean
    Public Property NavigateToMemberEnabled As Boolean
    Public Property PagingByRowColContextEnabled As Boolean
    Public Property GoToPageTopEnabled As Boolean
    Public Property GoToFirstPageEnabled As Boolean
    Public Property GoToPrevPageEnabled As Boolean
    Public Property GoToNextPageEnabled As Boolean
    Public Property GoToPageNumberEnabled As Boolean
    Public Property GotoPreviousMemberEnabled As Boolean
    Public Property GotoNextMemberEnabled As Boolean
    Public Property GotoParentMemberEnabled As Boolean
    Public Property GotoChildMemberEnabled As Boolean
    Public Property ConditionalFormatEnabled As Boolean
    Public Property StylesEnabled As Boolean
    Public Property CubeFormatsEnabled As Boolean
    Public Property MemberFormatsEnabled As Boolean
    Public Property ApplyStylesEnabled As Boolean
    Public Property ViewStylesEnabled As Boolean

    ''' <summary>Enables the report commands for the report at the active cell, disables them all when there is none.</summary>
    Public Sub RefreshRibbonProperties()
        Dim r As clsSubReport = If(IAReporterClass.TheApplication Is Nothing, Nothing, New IAReporterClass().GetActiveSubReport())
        Dim has As Boolean = r IsNot Nothing AndAlso r.connected
        SaveReportViewEnabled = has : SaveReportConnectionEnabled = has : BreakLinkToConnectionEnabled = has
        ChangeRepConnectionEnabled = has : AddChartEnabled = has : CustomMDXEnabled = has : EditRepLinksEnabled = has
        SortEnabled = has : FilterEnabled = has : SubTotalEnabled = has : SetsAndCalcsEnabled = has
        InsertionsEnabled = has : ActionsEnabled = has : NavigateByMembersEnabled = has : NavigateToMemberEnabled = has
        GotoPreviousMemberEnabled = has : GotoNextMemberEnabled = has : GotoParentMemberEnabled = has : GotoChildMemberEnabled = has
        ConditionalFormatEnabled = has : StylesEnabled = has : CubeFormatsEnabled = has : MemberFormatsEnabled = has
        ApplyStylesEnabled = has : ViewStylesEnabled = has
        UndoEnabled = has AndAlso r.canUndo()
        RedoEnabled = has AndAlso r.canRedo()
        setupRibbonPagingButtons(r)
    End Sub

    ''' <summary>The paging buttons and page number of the report, on rows or columns as the drop-down says.</summary>
    Public Sub setupRibbonPagingButtons(ByVal r As clsSubReport)
        Dim has As Boolean = r IsNot Nothing AndAlso r.Command_Renamed IsNot Nothing
        PagingByRowColContextEnabled = has
        GoToPageNumberEnabled = has
        If Not has Then
            GoToPageTopEnabled = False : GoToFirstPageEnabled = False : GoToPrevPageEnabled = False : GoToNextPageEnabled = False
            PageNumberValue = ""
            Return
        End If
        Dim previous As Boolean = If(PagingByRow, r.Command_Renamed.PreviousRows(), r.Command_Renamed.PreviousColumns())
        Dim page As Integer = If(PagingByRow, r.Command_Renamed.OnRowPage(), r.Command_Renamed.OnColumnPage())
        GoToPageTopEnabled = r.Command_Renamed.PreviousRows() OrElse r.Command_Renamed.PreviousColumns()
        GoToFirstPageEnabled = previous
        GoToPrevPageEnabled = previous
        GoToNextPageEnabled = True
        PageNumberValue = "Page " & page
    End Sub

End Class
