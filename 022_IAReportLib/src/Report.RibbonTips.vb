' Supplies the short screen tip and the longer super tip text for the add-in's ribbon groups and
' buttons, as part of the Report class. Each function takes the IRibbonControl that Office passes
' to a ribbon text callback, switches on its Id, and returns the English phrase for that Id after
' passing it through TerminologyManager._MSG_, so the wording shown is whatever that lookup
' returns rather than the literal itself. Screen tip functions cover eight groups, while super tip
' functions cover only four of them. No state is read or kept, so Office may call these in any
' order and as often as it likes. An Id that a function does not list falls through to an empty
' string.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices 'needed for Marshal
Imports VB = Microsoft.VisualBasic
Imports stdole
Imports CultureInfoEx = System.Globalization.CultureInfo
Imports System.Windows.Forms
Imports System.Globalization
Imports IAEngine.ReportFlags
Imports IAEngine.Parameters
Imports IAEngine.Parser
Imports IAEngine.Logger
Imports IAReportLib.Utility
Imports IAStore
Imports IAEngine.Config
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports System.Drawing

Imports System.Globalization.CultureInfo
Imports IAEngine
Imports IAEngine.Caching
Imports ValmeVex.Client
Imports ValmeVex.Utility
Imports ValmeVex.AdomdProxy

Partial Public NotInheritable Class Report

    Inherits AddInBase

#Region "Commandbar buttons for helper text"

    'IA Helper text
    Public Function GetEditGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        ' Each case pairs one control Id with the phrase sent to _MSG_ under the Menu text type.
        ' The group's own Id gets the group label, so "ValmeVex.Edit.Group" returns the _MSG_
        ' result for "Edit", while each button Id gets its command name.
        Select Case control.Id
            Case "ValmeVex.Edit.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Edit")
            Case "mnuEditRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Display ValmeVex Report Layout Pane")
            Case "mnuWizard"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Report Layout Wizard")
            Case "mnuAddChart"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Add Dynamic Chart")
            Case "mnuRenameRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Rename Report")
            Case "mnuEditRepLinks"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Report Linking")

            ' The refresh, redraw, activate and delete cases follow, then the report maintenance
            ' commands; the order of cases has no effect because each Id matches at most one case.
            Case "mnuRecalculateRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Refresh Report")
            Case "mnuRedrawRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Redraw Report")
            Case "mnuActivateRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Activate Report")
            Case "mnuDeleteRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Delete Report")
            Case "mnuChangeMainRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Change the Main Report")
            Case "mnuCustomMDX"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Customise MDX")
            Case "mnuInsertRandC"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Maintain Inserted Rows and Columns")
            Case "mnuUndo"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Undo")
            Case "mnuRedo"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Redo")
            Case "mnuDataEntry"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Enable/Disable Data Entry")

            ' The workbook settings button is the last Edit group entry; a new Edit group button
            ' needs a case here and in GetEditGroupSuperTip, or one of its two tips comes back
            ' empty.
            Case "mnuWorkbookSettings"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Workbook Settings")
        End Select
        ' Reached for any Id not matched above; returning "" rather than Nothing means the
        ' callback always hands Office a String.
        Return ""
    End Function
    ''' <summary>
    ''' Screen tips for the sort, filter and totals group, built the same way: the group Id plus
    ''' three command Ids, each phrase passed through _MSG_ with the Menu text type.
    ''' </summary>
    Public Function GetSortFilterGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.SortFilterTotals.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Sort, Filter and Totals")
            Case "mnuSort"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Sort Rows/Columns by Value")
            Case "mnuFilter"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Filter Rows/Columns by Value")
            Case "mnuSubTotal"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Apply/Remove Subtotals")

        End Select
        ' Unlisted Ids, such as buttons from other groups, get an empty tip.
        Return ""
    End Function

    ''' <summary>
    ''' Screen tips for the session group: named sets, inserted rows and columns, and report
    ''' actions, plus the group label.
    ''' </summary>
    Public Function GetSessionGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Session.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Session")
            Case "mnuSetsAndCalcs"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Maintain Named Sets")
            Case "mnuInsertions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Add/Edit Inserted rows/columns")
            Case "mnuActions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Define Actions on the report")

        End Select
        ' Empty result for any Id outside the session group.
        Return ""
    End Function
    ''' <summary>
    ''' Screen tips for the navigate group, which covers stepping between members, typing a member
    ''' name, the row/column scroll drop-down and the page buttons. drpRowColContext is the only Id
    ''' here without the mnu prefix, and the case must use the exact Id the ribbon reports.
    ''' </summary>
    Public Function GetNavigateGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Navigate.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Navigate")
            Case "mnuMembers"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Navigate Members")
            Case "mnuMemPrev"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Previous Member")
            Case "mnuMemNext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Next Member")
            Case "mnuMemParent"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Parent Member")
            Case "mnuMemChild"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Child Member")
            Case "mnuNavMember"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Member Name")
            Case "drpRowColContext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Scroll the report by rows or columns")
            Case "mnuPageTop"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Top Page")
            Case "mnuPageFirst"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "First Page")
            Case "mnuPagePrev"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Previous Page")
            Case "mnuPageNext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Next Page")
            Case "mnuPageNumber"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Page Number")
        End Select
        ' Unknown navigate Ids fall through to an empty tip.
        Return ""
    End Function

    ''' <summary>
    ''' Screen tips for the styles group. The group Id and mnuStyles both send "Styles" to _MSG_, so
    ''' the group and that button show the same text unless one literal is changed.
    ''' </summary>
    Public Function GetStylesGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Styles.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Styles")
            Case "mnuExceptionStyle"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Highlight cells")
            Case "mnuStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Styles")
            Case "mnuMemberFormats"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Member Formats")
            Case "mnuApplyStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Apply Member Formats")
            Case "mnuViewStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "View Member Formats")
            Case "mnuCubeFormats"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Cube Formats")

        End Select
        ' Empty result when no styles case matches.
        Return ""
    End Function
    ''' <summary>
    ''' Screen tips for the report set group. mnuDefineRepSet and mnuRepSetSub share "Define Report
    ''' Set", and mnuRunRepSet and mnuRunRepSetSub share "Run Report Set", so each pair shows
    ''' identical tips; editing one literal of a pair makes the two differ.
    ''' </summary>
    Public Function GetReportSetsGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.ReportSets.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Report Set")
            Case "mnuDefineRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Define Report Set")
            Case "mnuRepSetSub"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Define Report Set")
            Case "mnuRepSetNames"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Define Report Set Names")
            Case "mnuRunRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Run Report Set")
            Case "mnuRunRepSetSub"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Run Report Set")
            Case "mnuRunSrvRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Run Server Report Set")
            Case "mnuRepSetOptions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Output Options")
        End Select
        ' Any other Id yields an empty report set tip.
        Return ""
    End Function
    ''' <summary>
    ''' Screen tips for the settings group: personalising the add-in and organising libraries and
    ''' connections.
    ''' </summary>
    Public Function GetSettingsGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Settings.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Settings")
            Case "mnuPersonalise"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Personalise ValmeVex")
            Case "mnuIAOrganiseLibraries"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Organise your libraries")
            Case "mnuIAOrganiseConnections"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Organise your connections")


        End Select
        ' Unmatched settings Ids return an empty string.
        Return ""
    End Function
    ''' <summary>
    ''' Screen tips for the others group: help, about and report properties.
    ''' </summary>
    Public Function GetOthersGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Others.Group"
                ' Unlike every other group label in this file, this one is looked up with
                ' TextType.Gen rather than Menu; its buttons still use Menu.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Gen, "Others")
            Case "mnuhelp"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Help for ValmeVex")
            Case "mnuAbout"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "About ValmeVex")
            Case "mnuProperties"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Report Properties")

        End Select
        ' Ids outside the others group return an empty string.
        Return ""
    End Function

    'super helper tip text
    'IA Super Helper text
    Public Function GetEditGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        ' Super tips for the Edit group. The group Id returns the same phrase as its screen tip,
        ' while each button returns a full-sentence description. The Ids match those in
        ' GetEditGroupScreenTip, so a button's short and long text are looked up by the same Id.
        Select Case control.Id
            Case "ValmeVex.Edit.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Edit")
            Case "mnuEditRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Use the Report Layout Pane to edit and slice and dice your report.")
            Case "mnuWizard"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Use this wizard to help easily tailor your BI report by going through the process step-by-step.")
            Case "mnuAddChart"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Insert a chart that is linked to your report data. When the report data changes your chart updates dynamically. Excel options can be applied to format this chart.")
            Case "mnuRenameRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Change the report title displayed in the top left of each report.")
            Case "mnuEditRepLinks"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Link two or more reports based on selected criteria.")

            ' From here the refresh, redraw and activate descriptions are separate sentences, even
            ' though the two refresh commands differ only in redrawing the layout.
            Case "mnuRecalculateRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Refresh the report formulas and data.")
            Case "mnuRedrawRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Redraw the report and refresh the report data.")
            Case "mnuActivateRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Re-link the report to the data source.")
            Case "mnuDeleteRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Remove a selected report from your worksheet.")
            Case "mnuChangeMainRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Select a different main report.")
            Case "mnuCustomMDX"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Use a custom MDX for the selected report or set parameters for the rows and columns.")
            Case "mnuInsertRandC"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Maintain the rows and columsn that have been inserted in this current report.")
            Case "mnuUndo"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Undo previous action on report.")
            Case "mnuRedo"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Redo previous action on report.")
            Case "mnuDataEntry"
                ' The text describes a DataEntry ribbon tab being added or removed; this function
                ' only returns the description and does not change the ribbon.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "This will add/remove a tab named DataEntry to the Excel ribbon.")

            Case "mnuWorkbookSettings"
                ' Points the user to Personalise, the label that GetSettingsGroupScreenTip returns
                ' for mnuPersonalise, as the place for global settings.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Apply workbook specific settings. (For global settings see Personalise.)")
        End Select
        ' No super tip for Ids this group does not list.
        Return ""
    End Function

    ''' <summary>
    ''' Super tips for the sort, filter and totals group; the group Id reuses its screen tip phrase
    ''' and the three buttons get longer descriptions.
    ''' </summary>
    Public Function GetSortFilterGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.SortFilterTotals.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Sort, Filter and Totals")
            Case "mnuSort"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Sort the report rows/columns in ascending or descending order.")
            Case "mnuFilter"
                ' The single quotes inside this literal are part of the phrase sent to _MSG_, not
                ' VB comment marks, because they sit inside the double-quoted string.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Filter the report by specific criteria, such as 'Top 5 Customers'.")
            Case "mnuSubTotal"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Apply/Remove Subtotals to the rows/columns.")

        End Select
        ' Empty super tip for unmatched Ids.
        Return ""
    End Function

    ''' <summary>
    ''' Super tips for the session group, matching the same three button Ids as its screen tip
    ''' function.
    ''' </summary>
    Public Function GetSessionGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Session.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Session")
            Case "mnuSetsAndCalcs"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "View, save and add named sets and calculated members for the selected report.")
            Case "mnuInsertions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Make various amendments and additions to any inserted rows and columns on your report.")
            Case "mnuActions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Define actions and links between different reports.")

        End Select
        ' Any other Id gets an empty super tip.
        Return ""
    End Function
    ''' <summary>
    ''' Super tips for the navigate group. There is no case for mnuMembers, which does have a screen
    ''' tip, so that control gets an empty super tip from the fallback below. The styles, report
    ''' set, settings and others groups have no super tip function here.
    ''' </summary>
    Public Function GetNavigateGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Navigate.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Navigate")
            Case "mnuMemPrev"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Displays the previous dimension member at the current level.")
            Case "mnuMemNext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Displays the next dimension member at the current level.")
            Case "mnuMemParent"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Displays the parent dimension member of the current selected dimension member.")
            Case "mnuMemChild"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Displays the first child dimension member of the current selected dimension member.")
            Case "mnuNavMember"
                ' The member name box replaces the page dimension criteria, which is why its long
                ' text differs in kind from the step buttons above it.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Type a known member name to replace the existing page dimension criteria.")
            Case "drpRowColContext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Use the Go To buttons to scroll to another page based on either rows or columns.")
            Case "mnuPageTop"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Return to the original page.")
            Case "mnuPageFirst"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Click to move to the first page of the report.")
            Case "mnuPagePrev"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Click to move to the previous page.")
            Case "mnuPageNext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Click to move to the next page.")
            Case "mnuPageNumber"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.Menu, "Type the page number you want to go to.")
        End Select
        ' Reached for mnuMembers and any other unlisted Id.
        Return ""
    End Function

#End Region

End Class

'END OF REPORTOBJECT
