' Supplies the Office ribbon callbacks for the add-in's custom tab. One callback reports whether
' each control is enabled, and separate callbacks per group return each control's caption, screen
' tip and super tip. Office calls these Public functions by name, passing the IRibbonControl being
' drawn, and every function branches on control.Id. Enabled state is read from the shared
' ribbonbuttonsstate object, so other code must update that object before the ribbon queries the
' controls again. All text goes through TerminologyManager._MSG_ with a text type and the English
' wording, and any id a function does not list yields False or an empty string.
Option Strict Off
Option Explicit On


Imports Sage.OLAP.Excel.Connect
Imports Sage.OLAP.Excel.RepServConnect
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Text.RegularExpressions
Imports ValmeVex.Client
Imports ValmeVex.Utility
Imports ValmeVex.Branding
Imports System.IO
Imports ValmeVex.Client.UI.Dialogs.Login

Imports IAReportLib.ReportLayouts

Imports System.Web

Partial Public NotInheritable Class Report
    Inherits AddInBase
    Implements Extensibility.IDTExtensibility2
    Implements Microsoft.Office.Core.IRibbonExtensibility
    Implements Microsoft.Office.Core.ICustomTaskPaneConsumer

#Region " Control's GetLabel events "


    ''' <summary>
    ''' Ribbon getEnabled callback. Visibility is checked first, so a hidden control is never
    ''' reported enabled. For a visible control the answer is the matching flag on
    ''' ribbonbuttonsstate. The id and the flag name need not match: mnuMembers reads
    ''' NavigateByMembersEnabled and mnuExceptionStyle reads ConditionalFormatEnabled, so check the
    ''' mapping here before renaming either side.
    ''' </summary>
    Public Function isEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        ' Starts as False, so a visible control whose id has no case below, such as mnuNewRep or
        ' mnuSave, is reported disabled if Office routes it here.
        Dim enabled As Boolean
        ' The result of getVisibleCallback for the same control gates everything. If it is not
        ' True, no flag is consulted.
        If getVisibleCallback(control) = True Then
            Select Case control.Id
                Case "mnuSaveReportView"
                    enabled = ribbonbuttonsstate.SaveReportViewEnabled
                Case "mnuSaveReportConnection"
                    enabled = ribbonbuttonsstate.SaveReportConnectionEnabled
                Case "mnuBreakLink"
                    enabled = ribbonbuttonsstate.BreakLinkToConnectionEnabled
                Case "mnuChangeRepConnection"
                    enabled = ribbonbuttonsstate.ChangeRepConnectionEnabled
                Case "mnuUndo"
                    enabled = ribbonbuttonsstate.UndoEnabled
                Case "mnuRedo"
                    enabled = ribbonbuttonsstate.RedoEnabled
                Case "mnuAddChart"
                    enabled = ribbonbuttonsstate.AddChartEnabled
                Case "mnuCustomMDX"
                    enabled = ribbonbuttonsstate.CustomMDXEnabled
                Case "mnuEditRepLinks"
                    enabled = ribbonbuttonsstate.EditRepLinksEnabled
                Case "mnuSort"
                    enabled = ribbonbuttonsstate.SortEnabled
                Case "mnuFilter"
                    enabled = ribbonbuttonsstate.FilterEnabled
                Case "mnuSubTotal"
                    enabled = ribbonbuttonsstate.SubTotalEnabled
                Case "mnuSetsAndCalcs"
                    enabled = ribbonbuttonsstate.SetsAndCalcsEnabled
                Case "mnuInsertions"
                    enabled = ribbonbuttonsstate.InsertionsEnabled
                Case "mnuActions"
                    enabled = ribbonbuttonsstate.ActionsEnabled
                Case "mnuMembers"
                    enabled = ribbonbuttonsstate.NavigateByMembersEnabled
                Case "mnuNavMember"
                    enabled = ribbonbuttonsstate.NavigateToMemberEnabled
                ' drpRowColContext is the Scroll By selector, and its flag is named for paging by
                ' row or column context.
                Case "drpRowColContext"
                    enabled = ribbonbuttonsstate.PagingByRowColContextEnabled
                Case "mnuPageTop"
                    enabled = ribbonbuttonsstate.GoToPageTopEnabled
                Case "mnuPageFirst"
                    enabled = ribbonbuttonsstate.GoToFirstPageEnabled
                Case "mnuPagePrev"
                    enabled = ribbonbuttonsstate.GoToPrevPageEnabled
                Case "mnuPageNext"
                    enabled = ribbonbuttonsstate.GoToNextPageEnabled
                Case "mnuPageNumber"
                    enabled = ribbonbuttonsstate.GoToPageNumberEnabled
                ' Member-stepping flags are separate from the page flags, so navigating by member
                ' and navigating by page can be enabled independently.
                Case "mnuMemPrev"
                    enabled = ribbonbuttonsstate.GotoPreviousMemberEnabled
                Case "mnuMemNext"
                    enabled = ribbonbuttonsstate.GotoNextMemberEnabled
                Case "mnuMemParent"
                    enabled = ribbonbuttonsstate.GotoParentMemberEnabled
                Case "mnuMemChild"
                    enabled = ribbonbuttonsstate.GotoChildMemberEnabled
                Case "mnuExceptionStyle"
                    enabled = ribbonbuttonsstate.ConditionalFormatEnabled
                Case "mnuStyles"
                    enabled = ribbonbuttonsstate.StylesEnabled
                Case "mnuCubeFormats"
                    enabled = ribbonbuttonsstate.CubeFormatsEnabled
                Case "mnuMemberFormats"
                    enabled = ribbonbuttonsstate.MemberFormatsEnabled
                Case "mnuApplyStyles"
                    enabled = ribbonbuttonsstate.ApplyStylesEnabled
                Case "mnuViewStyles"
                    enabled = ribbonbuttonsstate.ViewStylesEnabled
            End Select
            Return enabled
        Else
            ' A hidden control is disabled even when its flag in ribbonbuttonsstate is True. For
            ' example, a hidden mnuSort returns False whatever SortEnabled holds.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ribbon getLabel callback for the tab and the File group. The tab id passes
    ''' BrandingManager.mainMenu as the text key instead of a literal, so the tab caption follows
    ''' the branding in use. Every other case passes fixed English wording with TextType.LabelText.
    ''' </summary>
    Public Function GetFileGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "Sage.Tab"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, BrandingManager.mainMenu)
            ' Group ids are answered by the same callback as their items, so each function serves
            ' both the group header and the controls inside that group.
            Case "ValmeVex.File.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "File")
            Case "mnuNewRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "New Report")
            Case "mnuOpenRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Open Report")
            Case "mnuStaticRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "New Static Report")
            Case "mnuRepServRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Reporting Services")
            Case "mnuOpenRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Open")
            Case "mnuOpenPortal"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Portal")
            Case "mnuSave"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Save")
            ' The sub-item shares the Save wording with mnuSave, so the two stay identical only
            ' while both cases are kept in step.
            Case "mnuSaveSub"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Save")

            ' These four connection items are captioned here, and their enabled state comes from
            ' isEnabled. Of the four, only mnuSaveReportConnection has a super tip, and none of
            ' them has a screen tip in the tip callbacks below.
            Case "mnuSaveReportConnection"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Save Report Connection")
            Case "mnuSaveReportView"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Save Report View")
            Case "mnuBreakLink"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Break Link to Report Connection File")
            Case "mnuChangeRepConnection"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Change Report Connection")

            Case "mnuQueryOptions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "")
        End Select
        ' Ids outside this group get an empty caption instead of an error.
        Return ""
    End Function

    ''' <summary>
    ''' getLabel callback for the Edit group. Three of its items (mnuAddChart, mnuUndo and mnuRedo)
    ''' also have enabled flags in isEnabled. mnuEditRep is captioned Report Layout, the same
    ''' wording the static-report super tip uses for the editing panel.
    ''' </summary>
    Public Function GetEditGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Edit.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Edit")
            Case "mnuEditRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Report Layout")
            Case "mnuWizard"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Report Wizard")
            Case "mnuAddChart"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Add Chart")
            Case "mnuRenameRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Rename Report")
            Case "mnuUndo"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Undo")
            Case "mnuRedo"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Redo")
            Case "mnuDataEntry"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Data Entry")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Captions for sorting, filtering and totals. mnuSubTotal is shown simply as Totals, and each
    ''' of the three items has its own flag in isEnabled.
    ''' </summary>
    Public Function GetSortFilterGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.SortFilterTotals.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Sort, Filter and Totals")
            Case "mnuSort"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Sort Data")
            Case "mnuFilter"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Filter Data")
            Case "mnuSubTotal"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Totals")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Session group captions. Every item listed here is gated in isEnabled by a flag of matching
    ''' name.
    ''' </summary>
    Public Function GetSessionGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Session.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Session")
            Case "mnuSetsAndCalcs"
                ' The backslash is literal because Visual Basic strings have no escape sequences,
                ' so the key passed is exactly this text.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Sets \ Calcs")
            Case "mnuInsertions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Insertions")
            Case "mnuActions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Actions")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Navigate group captions cover both member stepping (previous, next, parent, child) and
    ''' paging. mnuNavMemberLbl is a caption id of its own, separate from mnuNavMember. isEnabled
    ''' reads a flag for mnuNavMember but has no case for the label id.
    ''' </summary>
    Public Function GetNavigateGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Navigate.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Navigate")
            Case "mnuMembers"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Members")
            Case "mnuMemPrev"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Previous")
            Case "mnuMemNext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Next")
            Case "mnuMemParent"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Parent")
            Case "mnuMemChild"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Child")
            Case "mnuNavMemberLbl"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Select")
            Case "drpRowColContext"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Scroll By")
            ' The trailing spaces are part of the string handed to _MSG_, so trimming them changes
            ' the key that is passed.
            Case "pagelabel"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Go To:    ")
            Case "mnuPageNumber"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Page No:")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Styles group captions. isEnabled also maps mnuStyles, mnuCubeFormats and mnuMemberFormats,
    ''' which have no caption here, so they get an empty string if Office asks this callback for
    ''' them.
    ''' </summary>
    Public Function GetStylesGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Styles.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Styles")
            Case "mnuExceptionStyle"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Exception Highlighting")
            Case "mnuApplyStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Apply Member Formats")
            Case "mnuViewStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "View Member Formats")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Report Set captions. Each Sub id repeats its parent item's wording, so editing one without
    ''' the other makes the two ids show different text.
    ''' </summary>
    Public Function GetReportSetsGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.ReportSets.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Report Set")
            Case "mnuDefineRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Define Report Set")
            Case "mnuRepSetSub"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Define Report Set")
            Case "mnuRepSetNames"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Define Report Set Names")
            Case "mnuRunRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Run Report Set")
            Case "mnuRunRepSetSub"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Run Report Set")
            Case "mnuRunSrvRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Run Server Report Set")
            Case "mnuRepSetOptions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Output Options")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Settings group captions, covering personalisation and the library and connection organisers.
    ''' None of these ids appears in isEnabled.
    ''' </summary>
    Public Function GetSettingsGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Settings.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Settings")
            Case "mnuPersonalise"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Personalise")
            Case "mnuIAOrganiseLibraries"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Libraries")
            Case "mnuIAOrganiseConnections"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Connections")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Captions for the group holding help, about and properties. The ids are compared exactly as
    ''' written, so mnuhelp keeps its lower-case spelling.
    ''' </summary>
    Public Function GetOthersGroupLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "ValmeVex.Others.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Others")
            Case "mnuhelp"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Help")
            Case "mnuAbout"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "About")
            Case "mnuProperties"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.LabelText, "Properties")
        End Select
        Return ""
    End Function

#End Region

#Region " Control's GetScreenTip events "

    ''' <summary>
    ''' getScreentip callback for the File group, returning short tips with TextType.ToolTipText.
    ''' Ids that have a caption but no case here, such as mnuSaveSub and the connection items, get
    ''' an empty screen tip.
    ''' </summary>
    Public Function GetFileGroupScreenTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            ' Uses the same branding key as the caption for this id, differing only in the text
            ' type passed.
            Case "Sage.Tab"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, BrandingManager.mainMenu)
            Case "ValmeVex.File.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "File")
            Case "mnuNewRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Create New BI Report")
            Case "mnuStaticRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Create New Static BI Report")
            Case "mnuRepServRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Open a Reporting Services Report")
            Case "mnuOpenRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Open a BI Report")
            Case "mnuOpenPortal"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Open the BI Portal")
            Case "mnuSave"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Save BI Report")

            Case "mnuQueryOptions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Report Query Options")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' getSupertip callback, returning longer descriptive sentences for the File-group ids, also
    ''' requested as ToolTipText. Screen tips and super tips come from separate callbacks, so
    ''' changing one wording leaves the other untouched.
    ''' </summary>
    Public Function GetFileGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Select Case control.Id
            Case "Sage.Tab"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, BrandingManager.mainMenu)
            Case "ValmeVex.File.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "File")

            Case "mnuNewRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Create a new report based on a server or local cube.")
            Case "mnuStaticRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Create a new report which is disconnected from the data until editing takes place using the Report Layout Panel.")
            Case "mnuRepServRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Open a report that was created in SQL Server Reporting Services (SSRS).")
            Case "mnuOpenRep"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Open a report from your local or central library.")
            Case "mnuOpenPortal"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Open the BI Web Server Edition Portal in your web browser.")
            Case "mnuSave"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Save the current report to the local or central library.")
            ' The only connection item given a super tip. It has no matching case in the screen
            ' tip callback above.
            Case "mnuSaveReportConnection"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Save the current report connection.")

            Case "mnuQueryOptions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.ToolTipText, "Apply settings to a report which dictate its appearance and functionality.")
        End Select
        ' Any id without a case here gets an empty super tip.
        Return ""
    End Function

#End Region

End Class
