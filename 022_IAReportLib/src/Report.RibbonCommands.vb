' Handles the Office ribbon callbacks for the reporting add-in. The onAction handlers switch on
' the clicked control's Id and pass the work to existing menu handlers or to
' iareporter.ShowReportForm. The getImage, getVisible, getPressed and getSelectedItemIndex
' callbacks report state back to the ribbon. Shared state is held in ribbonbuttonsstate (paging
' direction, data-entry toggle) and iareporter (the reports in the workbook), and handlers that
' change it invalidate MIDENIARibbon controls so the ribbon asks those callbacks again. Several
' actions check iareporter.InEditMode first and show its message instead of going ahead, and page
' and slice changes act on the report at the current cell.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Imports Microsoft.Office.Core
Imports Extensibility

Imports stdole
Imports IAEngine
Imports ValmeVex.Utility
Imports ValmeVex.Client

Partial Public NotInheritable Class Report
    Inherits AddInBase
    Implements IDTExtensibility2
    Implements IRibbonExtensibility
    Implements ICustomTaskPaneConsumer

    ''' <summary>
    ''' Runs after a report is activated or deleted, because the set of reports on the sheet may
    ''' have changed. The data-entry toggle is switched off only when it is currently pressed, then
    ''' the button state is recomputed and the whole ribbon is invalidated, so every callback is
    ''' asked again.
    ''' </summary>
    Private Sub ReportDeletedorAdded()
        If ribbonbuttonsstate.DataEntryPressStatus = True Then ribbonbuttonsstate.EnableDataEntry(False)
        ribbonbuttonsstate.RefreshRibbonProperties()
        MIDENIARibbon.Invalidate()
    End Sub

    ''' <summary>
    ''' Recomputes the paging buttons for the given subreport, then invalidates just the undo/redo
    ''' and page controls. Only these controls are invalidated, so the rest of the ribbon keeps its
    ''' current state.
    ''' </summary>
    Private Sub UpdateRibbonPageMoved(ByVal thisRep As IAReportClasses.clsSubReport)
        ribbonbuttonsstate.setupRibbonPagingButtons(thisRep)
        MIDENIARibbon.InvalidateControl("mnuRedo")
        MIDENIARibbon.InvalidateControl("mnuUndo")
        MIDENIARibbon.InvalidateControl("mnuPageTop")
        MIDENIARibbon.InvalidateControl("mnuPageFirst")
        MIDENIARibbon.InvalidateControl("mnuPagePrev")
        MIDENIARibbon.InvalidateControl("mnuPageNext")
        MIDENIARibbon.InvalidateControl("mnuPageNumber")
    End Sub

    ''' <summary>
    ''' Toggle-button handler: pressed is the new toggle state. Invalidating mnuDataEntry makes the
    ''' ribbon call isDataEntryPressed again to redraw the toggle.
    ''' </summary>
    Public Sub EnableDisableDataentry(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal pressed As Boolean)
        iareporter.EnableDataEntry(pressed)
        MIDENIARibbon.InvalidateControl("mnuDataEntry")
    End Sub

    ''' <summary>
    ''' Ribbon onAction dispatcher for the report-editing controls. Each branch calls the matching
    ''' menu handler with (Nothing, False), because no toolbar sender exists here. An Id with no
    ''' matching Case does nothing, and any exception is shown through ShowGenericErrorMessage
    ''' instead of reaching the ribbon.
    ''' </summary>
    Public Sub EditReport(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Try
            Select Case control.Id
                'Edit report
                Case "mnuEditRep" : ShowReportLayout()
                Case "mnuWizard" : ShowLayoutWizard()
                Case "mnuRecalculateRep" : mnuIAEditReportQueryRefresh_Click(Nothing, False)
                Case "mnuRedrawRep" : mnuIAEditReportQueryRecreate_Click(Nothing, False)
                Case "mnuRenameRep" : mnuIAEditReportQueryRename_Click(Nothing, False)
                Case "mnuEditRepLinks" : mnuIAEditReportQueryLinksQueryLinks_Click(Nothing, False)
                ' Activating a report changes which reports the ribbon sees, so the ribbon state
                ' is rebuilt after the handler returns.
                Case "mnuActivateRep" : mnuIAEditReportQueryActivate_Click(Nothing, False) : ReportDeletedorAdded()
                Case "mnuDeleteRep" : mnuIAEditReportQueryDelete_Click(Nothing, False) : ReportDeletedorAdded()
                Case "mnuChangeMainRep" : mnuIAEditReportQueryLinksMainQuery_Click(Nothing, False)
                ' These Ids are passed unchanged to ShowReportForm, which receives the Id as its
                ' only argument.
                Case "mnuCustomMDX", "mnuExceptionStyle", "mnuUndo", "mnuRedo", "mnuProperties"
                    'these are shown by pressing the 'arrow' in the toolbar
                    iareporter.ShowReportForm(control.Id)
                Case "mnuWorkbookSettings" : mnuIAEditReportOptions_Click(Nothing, False)
                Case "mnuStyles" : mnuIAEditReportFormatReportStyles_Click(Nothing, False)
                Case "mnuApplyStyles" : mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat_Click(Nothing, False)
                Case "mnuViewStyles" : mnuIAEditReportFormatUserDefinedFormatsViewUserFormats_Click(Nothing, False)
                Case "mnuCubeFormats" : mnuIAEditReportFormatCubeBasedFormatting_Click(Nothing, False)
                Case "mnuPersonalise" : mnuPersonalise_Click(Nothing, False)
                Case "mnuIAOrganiseLibraries" : mnuIAOrganiseLibraries_Click(Nothing, False)
                Case "mnuIAOrganiseConnections" : mnuIAOrganiseConnections_Click(Nothing, False)
                Case "mnuhelp" : mnuIAHelpContents_Click(Nothing, False)
                Case "mnuAbout" : mnuIAHelpAbout_Click(Nothing, False)
            End Select
        Catch ex As Exception
            ShowGenericErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatcher for report-set controls. mnuDefineRepSet and mnuRepSetSub lead to the same
    ''' handler, as do mnuRunRepSet and mnuRunRepSetSub, so both a button and its submenu entry run
    ''' one action.
    ''' </summary>
    Public Sub ReportSet(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Try
            Select Case control.Id
                'Edit repset
                Case "mnuDefineRepSet" : mnuIAEditReportSetDefinition_Click(Nothing, False)
                Case "mnuRepSetSub" : mnuIAEditReportSetDefinition_Click(Nothing, False)
                Case "mnuRepSetNames" : mnuIAEditReportSetReportNames_Click(Nothing, False)
                Case "mnuRunRepSet" : mnuIARunLocalReportSet_Click(Nothing, False)
                Case "mnuRunRepSetSub" : mnuIARunLocalReportSet_Click(Nothing, False)
                Case "mnuRunSrvRepSet" : mnuIARunServerReportSet_Click(Nothing, False)
                Case "mnuRepSetOptions" : mnuIAEditReportSetOutputOptions_Click(Nothing, False)
            End Select
        Catch ex As Exception
            ShowGenericErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every Id listed here goes through the same ShowReportForm(control.Id) call. Adding another
    ''' form to this group means adding its Id to the Case list.
    ''' </summary>
    Public Sub SortFilterTotals(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Try
            Select Case control.Id
                'Exceptions, Sorts, Filters, Totals
                Case "mnuInsertions", "mnuSort", "mnuFilter", "mnuSubTotal", "mnuSetsAndCalcs", "mnuActions"
                    iareporter.ShowReportForm(control.Id)
            End Select
        Catch ex As Exception
            ShowGenericErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles member navigation (previous/next/parent/child) and page movement. The Finally block
    ''' always runs, whichever Id was clicked and even after an error, so the command state is
    ''' recomputed and the navigation and page-number controls are redrawn every time.
    ''' </summary>
    Public Sub Navigate(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Try
            Select Case control.Id
                'Memory Controls
                Case "mnuMemPrev" : tbbPrevious_Click(Nothing, False)
                Case "mnuMemNext" : tbbNext_Click(Nothing, False)
                Case "mnuMemParent" : tbbUp_Click(Nothing, False)
                Case "mnuMemChild" : tbbDown_Click(Nothing, False)
                    'the slice is now a textbox

                    'Page Moving
                Case "mnuPageTop" : moveSubSet(eSubSetActions.SUB_TOP)
                Case "mnuPageFirst" : moveSubSet(eSubSetActions.SUB_FIRST)
                Case "mnuPagePrev" : moveSubSet(eSubSetActions.SUB_PREVIOUS)
                Case "mnuPageNext" : moveSubSet(eSubSetActions.SUB_NEXT)
                    'page number is now a textbox

            End Select
        Catch ex As Exception
            ShowGenericErrorMessage(ex)
        Finally
            'Force the reporter to recalculate the correct command for each active subreport
            'And then get them to update the grid properties (e.g. if anything has been unlinked)
            ribbonbuttonsstate.refreshRibbonProperties()
            MIDENIARibbon.InvalidateControl("mnuMemPrev")
            MIDENIARibbon.InvalidateControl("mnuMemNext")
            MIDENIARibbon.InvalidateControl("mnuMemParent")
            MIDENIARibbon.InvalidateControl("mnuMemChild")
            MIDENIARibbon.InvalidateControl("mnuPageNumber")
        End Try
    End Sub

    ''' <summary>
    ''' Dropdown handler: index 0 selects paging by row, and any other index selects paging by
    ''' column. DoPageChange reads this flag to decide which axis a typed page number applies to.
    ''' </summary>
    Public Sub RowColSelectionChanged(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal selectedId As String, ByVal selectedIndex As Integer)
        'row / column pull down selected
        If selectedIndex = 0 Then
            ribbonbuttonsstate.PagingByRow = True
        Else
            ribbonbuttonsstate.PagingByRow = False
        End If
    End Sub

    ''' <summary>
    ''' getSelectedItemIndex callback, the reverse of RowColSelectionChanged, so the dropdown shows
    ''' 0 for row paging and 1 for column paging.
    ''' </summary>
    Public Function getSelectedItemIndex(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        If ribbonbuttonsstate.PagingByRow = True Then
            getSelectedItemIndex = 0
        Else
            getSelectedItemIndex = 1
        End If
    End Function

    ''' <summary>
    ''' Handles a page number typed into the ribbon text box for the report at the current cell. The
    ''' edit-mode check comes before the empty-text check, so in edit mode the message appears even
    ''' for empty input.
    ''' </summary>
    Public Sub DoPageChange(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String)
        Dim CurrentReportName As String = ""
        Dim thisRep As IAReportClasses.clsSubReport
        Dim pageNumber As Integer
        Dim shtUpdate As Boolean
        If iareporter.InEditMode() = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.eProgresMsg, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.eCaption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'user picked page number from ribbon
        If text = "" Then Exit Sub
        ' No report at the cell (empty name) means the typed value is ignored.
        CurrentReportName = iareporter.GetReportAtCell(Nothing)
        If CurrentReportName <> "" Then
            thisRep = iareporter.MainReport.itemByName(CurrentReportName)
            Try
                ' Accepts either a bare number or text starting with "Page" in any case. For "Page
                ' 3", Substring(4) gives " 3", and Convert.ToInt32 allows the surrounding
                ' whitespace, so the result is 3.
                If UCase(VB.Left(text, 4)) = "PAGE" Then
                    pageNumber = Convert.ToInt32(text.Substring(4))
                Else
                    pageNumber = Convert.ToInt32(text)
                End If
                If ribbonbuttonsstate.PagingByRow Then
                    ' Negative numbers are clamped to 0. A number equal to the current row page
                    ' sets no update flag, so nothing is redrawn.
                    If pageNumber < 0 Then pageNumber = 0
                    If pageNumber <> thisRep.Command_Renamed.OnRowPage Then 'we have selected a different page
                        thisRep.Command_Renamed.AdvanceToRowPage(pageNumber)
                        shtUpdate = True
                    End If
                Else
                    If pageNumber < 0 Then pageNumber = 0
                    If pageNumber <> thisRep.Command_Renamed.OnColumnPage Then  'we have selected a different page
                        thisRep.Command_Renamed.AdvanceToColumnPage(pageNumber)
                        shtUpdate = True
                    End If
                End If
                ' shtUpdate is set only after the Advance call returns, so a failed advance skips
                ' the redraw and the Finally work. A failure during clearRange or drawReport still
                ' restores screen updating and the paging buttons in Finally.
                If shtUpdate Then
                    screenOff()
                    thisRep.clearRange()
                    thisRep.drawReport()
                End If
            Catch
            Finally
                If shtUpdate Then screenOn()
                If shtUpdate Then UpdateRibbonPageMoved(thisRep)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Ribbon text-box handler for the slice (page) member. Empty text is ignored, and any other
    ''' text is passed to SliceMemberChange.
    ''' </summary>
    Public Sub RibbonDoPageMemberChange(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String)


        'user picked member from ribbon
        If text = "" Then Exit Sub
        If SliceMemberChange(text) Then text = ""
    End Sub

    ''' <summary>
    ''' Replaces the filter-axis selection for the slice member at the current cell with the member
    ''' named memberName. Returns True only when the change was applied; in edit mode the message is
    ''' shown and the function returns the default False.
    ''' </summary>
    Private Function SliceMemberChange(ByVal memberName As String) As Boolean

        If iareporter.InEditMode() = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.eProgresMsg, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.eCaption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Dim sliceMember As IAUserSession.IAMember
            Dim newMember As IAUserSession.IAMember
            Dim thisSub As IAReportClasses.clsSubReport
            Dim MyMemberSet As IAUserSession.IAMemberSet

            sliceMember = getSliceMemberFromCell(thisSub)
            If Not sliceMember Is Nothing Then
                ' The name is looked up in the dimension of the current slice member, so only
                ' members of that same dimension can be chosen.
                newMember = sliceMember.Dimension.FindMemberByName(memberName)
                If Not newMember Is Nothing Then
                    ' CallBeforeSliceChange runs before the filter selection is replaced, and
                    ' DoChangeSlice runs after it. This order lets the reporter see the old slice
                    ' and then apply the new one.
                    iareporter.CallBeforeSliceChange(thisSub)
                    ' A new member set holding just the chosen member is built, so the filter for
                    ' that hierarchy becomes exactly one member.
                    MyMemberSet = thisSub.session.CreateMemberSet
                    MyMemberSet.AsOperations.AddMember(newMember)
                    thisSub.Command_Renamed.Axes(IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections(sliceMember.Hierarchy.Name).MemberSet = MyMemberSet
                    iareporter.DoChangeSlice(thisSub)
                    SliceMemberChange = True
                Else
                    MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.eProgresMsg, "There is no member called '{0}'  in dimension '{1}'"), memberName, sliceMember.Hierarchy.Caption), TerminologyManager._MSG_(TerminologyManager.TextType.eCaption, "Change Page Member"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    SliceMemberChange = False
                End If
            Else
                MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.eProgresMsg, "You must select a page member in the report"), TerminologyManager._MSG_(TerminologyManager.TextType.eCaption, "Change Page Member"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                SliceMemberChange = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens the layout pane, unless the reporter is in edit mode, in which case only the edit
    ''' message is shown.
    ''' </summary>
    Private Sub ShowReportLayout()
        If iareporter.InEditMode() = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.eProgresMsg, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.eCaption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            iareporter.ShowLayoutPane()
        End If
    End Sub

    Private Sub ShowLayoutWizard()
        If iareporter.InEditMode() = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.eProgresMsg, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.eCaption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            iareporter.ShowLayoutWizard()
        End If
    End Sub

    ''' <summary>
    ''' Unlike showing, hiding the layout pane has no edit-mode check.
    ''' </summary>
    Private Sub HideReportLayout()
        iareporter.HideLayoutPane()
    End Sub

    ''' <summary>
    ''' Adds a chart for the active subreport, and does nothing when there is no active subreport.
    ''' </summary>
    Public Sub AddChart(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Dim thisRep As IAReportClasses.clsSubReport
        thisRep = iareporter.GetActiveSubReport()
        If thisRep Is Nothing Then Exit Sub

        iareporter.AddChart(thisRep)

    End Sub

    ''' <summary>
    ''' getImage callback: maps a control Id to an embedded icon or bitmap. Ids not listed return
    ''' Nothing.
    ''' </summary>
    Public Function GetImage(ByVal control As Microsoft.Office.Core.IRibbonControl) As stdole.IPictureDisp
        Dim GetPicture As stdole.IPictureDisp = Nothing
        Select Case control.Id

            Case "mnuNewRep"
                GetPicture = GetResourcePicture("newreport.ico")
            Case "mnuRecalculateRep"
                GetPicture = GetResourcePicture("refresh.ico")
            Case "mnuStaticRep"
                GetPicture = GetResourcePicture("newreportstatic.ico")
            Case "mnuRepServRep"
                GetPicture = GetResourcePicture("newRSreport.ico")
            Case "mnuCustomMDX"
                GetPicture = GetResourcePicture("CustomMDX.bmp")
            Case "mnuMemPrev"
                GetPicture = GetResourcePicture("left.bmp")
            Case "mnuMemNext"
                GetPicture = GetResourcePicture("right.bmp")
            Case "mnuMemParent"
                GetPicture = GetResourcePicture("up.bmp")
            Case "mnuMemChild"
                GetPicture = GetResourcePicture("down.bmp")
            Case "mnuPagePrev"
                GetPicture = GetResourcePicture("previous.bmp")
            Case "mnuPageNext"
                GetPicture = GetResourcePicture("next.bmp")
            Case "mnuPageFirst"
                GetPicture = GetResourcePicture("first.bmp")
            Case "mnuPageTop"
                GetPicture = GetResourcePicture("topPage.bmp")
            Case "mnuPersonalise"
                GetPicture = GetResourcePicture("apps_32.bmp")
            Case "mnuAbout"
                GetPicture = GetResourcePicture("sagenew_16.bmp")

        End Select


        Return GetPicture


    End Function

    Public Function GetResourcePicture(ByVal resourceName As String) As stdole.IPictureDisp
        'This function must be public to be called from ribbon xml
        Dim assem As Reflection.Assembly
        Dim assemblyName As String
        Dim resourceStream As System.IO.Stream
        Dim extension As String
        assem = System.Reflection.Assembly.GetExecutingAssembly
        ' The resource prefix is the assembly's simple name, the text of FullName before the first
        ' comma. For example, "MyLib, Version=..." gives "MyLib", so "refresh.ico" is looked up as
        ' "MyLib.refresh.ico".
        assemblyName = assem.FullName.Substring(0, assem.FullName.IndexOf(","))
        resourceStream = assem.GetManifestResourceStream(assemblyName & "." & resourceName)
        Using resourceStream
            ' The format is chosen from the last three characters of the name, lower-cased, so
            ' "Left.BMP" is handled as a bitmap. Any extension other than ico or bmp returns
            ' Nothing.
            extension = LCase(VB.Right(resourceName, 3))
            Select Case extension
                Case "ico"
                    ' The Icon is disposed once converted, because the picture is produced inside
                    ' the Using block.
                    Using myIcon As New System.Drawing.Icon(resourceStream)
                        GetResourcePicture = ImageAxHost.IconToPictureDisp(myIcon)
                    End Using
                Case "bmp"
                    ' The bitmap is not disposed: the picture may keep it (ImageAxHost's managed picture).
                    Dim myBitmap As New System.Drawing.Bitmap(resourceStream)
                    GetResourcePicture = ImageAxHost.ImageToPictureDisp(myBitmap)
                Case Else
                    GetResourcePicture = Nothing
            End Select
        End Using
    End Function

    ''' <summary>
    ''' Visibility callback that always returns False, so any control bound to it stays hidden.
    ''' </summary>
    Public Function getWizardVisible(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Visibility callback: the control is shown only when the active sheet holds at least one
    ''' report query.
    ''' </summary>
    Public Function getVisibleCallback(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Dim reps As Collection
        reps = iareporter.QueriesInThisSheet(Nothing)
        If reps.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The data-entry control needs two conditions: the DataEntry add-in must be loaded, and the
    ''' sheet must hold at least one report. A missing add-in hides the control before the sheet's
    ''' reports are counted.
    ''' </summary>
    Public Function isDataEntryVisible(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Dim ca As AddInBase
        ca = AddIns.GetAddIn(AddIns.AddInEnum.DataEntry)
        If ca Is Nothing Then Return False

        Dim reps As Collection
        reps = iareporter.QueriesInThisSheet(Nothing)
        If reps.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' getPressed callback for the data-entry toggle. It reads the same flag that
    ''' ReportDeletedorAdded checks before switching data entry off.
    ''' </summary>
    Public Function isDataEntryPressed(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return ribbonbuttonsstate.DataEntryPressStatus
    End Function

End Class
