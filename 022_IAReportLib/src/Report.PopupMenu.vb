' Handles the add-in's worksheet toolbar buttons and its entries in Excel's right-click "Cell"
' menu. createPopupMenu adds the drill, drill-mode, report-type, action and insert items to that
' command bar, keeps each control in a class field so its Click handler below receives events, and
' records every added control in iareporter.popupMenuItems. Most handlers find the report under
' the active cell with iareporter.GetReportAtCell and MainReport.itemByName, then change that
' report or open a modal form for it. State is shared through iareporter (MainReport,
' CurrentReport, the edit-mode flag) and ribbonbuttonsstate, which holds the paging direction.
Imports Microsoft.Office.Core
Imports System.Reflection
Imports ValmeVex.Utility
Imports ValmeVex.Utility.TerminologyManager
Imports IAEngine
Imports IAEngine.IAUserCommand

Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase
    Implements Extensibility.IDTExtensibility2
    Implements IRibbonExtensibility
    Implements ICustomTaskPaneConsumer

#Region " EVENT HANDLERS:  Toolbars "

    ''' <summary>
    ''' Office combo boxes number their items from 1, and 0 means nothing is selected. So only the
    ''' first list entry turns on row paging, and any other entry, or no selection, gives column
    ''' paging.
    ''' </summary>
    Private Sub tbbRowColWhat_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles tbbRowColWhat.Change
        If tbbRowColWhat.ListIndex = 1 Then
            ribbonbuttonsstate.PagingByRow = True
        Else
            ribbonbuttonsstate.PagingByRow = False
        End If
        ' The paging buttons are rebuilt after the flag changes, so they follow the newly chosen
        ' direction.
        iareporter.SetupPagingButtons()
    End Sub

    ''' <summary>
    ''' While a report is being edited, the layout command is refused with the translated
    ''' EditMessage. Otherwise it opens only when a main report exists.
    ''' </summary>
    Private Sub tbbLayout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbLayout.Click
        If iareporter.InEditMode Then
            MessageBox.Show(_MSG_(TerminologyManager.TextType.errors, iareporter.EditMessage), _MSG_(TerminologyManager.TextType.captions, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            If iareporter.MainReport IsNot Nothing Then
                iareporter.MainReport.reportLayoutVisible = True
                ' CalledFromWeb is cleared before the form opens, so the form treats this as a
                ' call from the Excel toolbar.
                iareporter.CalledFromWeb = False
                iareporter.ShowAdhocForm(-1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands off to ShowLayoutWizard and does no checks of its own.
    ''' </summary>
    Private Sub tbbWizard_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbWizard.Click
        ShowLayoutWizard()
    End Sub

    Private Sub tbbFirst_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbFirst.Click
        'Set the rowcol to the first page
        If (iareporter.MainReport Is Nothing) = False Then

            Dim ReportName As String
            Dim theReport As IAReportClasses.clsSubReport
            ' An empty name means the active cell is outside every report, and the button then
            ' does nothing.
            ReportName = iareporter.GetReportAtCell(Nothing)
            If ReportName <> "" Then
                theReport = iareporter.MainReport.itemByName(ReportName)
                ' Screen updating is switched off during the reset and redraw. The Finally block
                ' turns it back on even when a reset or draw step throws.
                screenOff()
                Try
                    ' Both the row and column positions go back to the start, whatever the paging
                    ' direction, so the redraw shows the top-left page.
                    theReport.Command_Renamed.ResetToStartRow()
                    theReport.Command_Renamed.ResetToStartColumn()

                    If tbbRowColWhat.Enabled Then 'Can be disabled during toggle state
                        Dim caption As String
                        If isPagingByRow() Then 'Row Paging
                            ' For example, if OnRowPage returns 1, maxRowPages is 5 and
                            ' IACommand.IsPaging is True, the caption reads "Page 1 of 5". With
                            ' IsPaging False it is only "Page 1".
                            caption = "Page " & theReport.Command_Renamed.OnRowPage().ToString
                            If IACommand.IsPaging = True Then
                                caption = caption & " of " & theReport.maxRowPages.ToString
                            End If
                            tbbRowColPage.Text = caption
                        Else
                            caption = "Page " & theReport.Command_Renamed.OnColumnPage().ToString
                            If IACommand.IsPaging = True Then
                                caption = caption & " of " & theReport.maxColPages.ToString
                            End If
                            tbbRowColPage.Text = caption
                        End If
                    End If

                    ' The report's current range is cleared before it is drawn again, so cells
                    ' from the old page do not stay behind under the new one.
                    theReport.clearRange(False)
                    theReport.drawReport(False)
                Finally
                    screenOn()
                End Try
            End If
        End If
    End Sub

#End Region

#Region " EVENT HANDLERS:  Popup Menus "

    ''' <summary>
    ''' Appends controls to Excel's built-in "Cell" command bar, which is the worksheet right-click
    ''' menu. A call replaces popupMenuItems with a new list, so the list holds only the controls
    ''' from the latest call. This method removes no controls that earlier calls added.
    ''' </summary>
    Public Sub createPopupMenu()
        Dim theCellCommandBar As CommandBar
        theCellCommandBar = iareporter.TheApplication.CommandBars("Cell")

        iareporter.popupMenuItems = New ArrayList

        'pumDrillAcross----------------------------------------------------------------
        pumDrillAcross = theCellCommandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        ' Captions go through _MSG_ with the menu text type, so each label appears in the current
        ' terminology. The Missing.Value arguments leave Id, Parameter, Before and Temporary at
        ' their defaults, which puts the control at the end of the bar.
        pumDrillAcross.Caption = _MSG_(TerminologyManager.TextType.menu, "Drill Across")
        pumDrillAcross.Tag = "pumDrillAcross"
        iareporter.popupMenuItems.Add(pumDrillAcross)
        ' BeginGroup draws a separator above Drill Across, which sets the add-in's items apart
        ' from Excel's own.
        pumDrillAcross.BeginGroup = True

        'pumDrillinto------------------------------------------------------------------
        pumDrillInto = theCellCommandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumDrillInto.Caption = _MSG_(TerminologyManager.TextType.menu, "Drill Into")
        pumDrillInto.Tag = "pumDrillInto"
        iareporter.popupMenuItems.Add(pumDrillInto)

        'pumDrillToDetail--------------------------------------------------------------
        pumDrillToDetail = theCellCommandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumDrillToDetail.Caption = _MSG_(TerminologyManager.TextType.menu, "Drill To Detail")
        pumDrillToDetail.Tag = "pumDrillToDetail"
        iareporter.popupMenuItems.Add(pumDrillToDetail)

        'pumDrillMode------------------------------------------------------------------
        pumDrillMode = theCellCommandBar.Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumDrillMode.Caption = _MSG_(TerminologyManager.TextType.menu, "Drill Mode")
        pumDrillMode.Tag = "pumDrillMode"
        iareporter.popupMenuItems.Add(pumDrillMode)

        'pumDrillModeExpand------------------------------------------------------------------
        pumDrillModeExpand = pumDrillMode.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumDrillModeExpand.Caption = _MSG_(TerminologyManager.TextType.menu, "Expand")
        pumDrillModeExpand.Tag = "pumDrillModeExpand"
        iareporter.popupMenuItems.Add(pumDrillModeExpand)

        'pumDrillModeParent------------------------------------------------------------------
        pumDrillModeParent = pumDrillMode.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumDrillModeParent.Caption = _MSG_(TerminologyManager.TextType.menu, "Parent")
        pumDrillModeParent.Tag = "pumDrillModeParent"
        ' Parent starts pressed, so the menu first shows Parent as the drill mode. Each drill-mode
        ' click handler below presses one of the two buttons and releases the other.
        pumDrillModeParent.State = MsoButtonState.msoButtonDown
        iareporter.popupMenuItems.Add(pumDrillModeParent)

        'pumDrillCollapseParent--------------------------------------------------------------
        pumDrillCollapseParent = theCellCommandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumDrillCollapseParent.Caption = _MSG_(TerminologyManager.TextType.menu, "Collapse Parent")
        pumDrillCollapseParent.Tag = "pumDrillCollapseParent"
        iareporter.popupMenuItems.Add(pumDrillCollapseParent)

        'pumReportType------------------------------------------------------------------
        pumReportType = theCellCommandBar.Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumReportType.Caption = _MSG_(TerminologyManager.TextType.menu, "Report Type")
        pumReportType.Tag = "pumReportType"
        pumReportType.BeginGroup = True
        iareporter.popupMenuItems.Add(pumReportType)

        pumReportTypeSatic = pumReportType.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumReportTypeSatic.Caption = _MSG_(TerminologyManager.TextType.menu, "Static")
        ' The tag is spelled "pumReportTypeStatic" even though the field is pumReportTypeSatic.
        ' Any lookup by tag must use the tag's spelling.
        pumReportTypeSatic.Tag = "pumReportTypeStatic"
        iareporter.popupMenuItems.Add(pumReportTypeSatic)

        pumReportTypeDynamic = pumReportType.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumReportTypeDynamic.Caption = _MSG_(TerminologyManager.TextType.menu, "Dynamic")
        pumReportTypeDynamic.Tag = "pumReportTypeDynamic"
        iareporter.popupMenuItems.Add(pumReportTypeDynamic)

        'pumAction------------------------------------------------------------------
        pumAction = theCellCommandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumAction.Caption = _MSG_(TerminologyManager.TextType.menu, "Actions")
        pumAction.Tag = "pumAction"
        pumAction.BeginGroup = True
        iareporter.popupMenuItems.Add(pumAction)
        ' The Actions item is also kept on iareporter, so code there can reach it directly as well
        ' as through popupMenuItems.
        iareporter.TheActionMenuItem = pumAction

        ' The Insert in Report submenu is held only in this local variable. Only its Row and
        ' Column children are stored in fields.
        Dim theInsertInMenuItem As CommandBarPopup
        theInsertInMenuItem = theCellCommandBar.Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        theInsertInMenuItem.Caption = _MSG_(TerminologyManager.TextType.menu, "Insert in Report")
        theInsertInMenuItem.Tag = "pumInsertIn"
        iareporter.popupMenuItems.Add(theInsertInMenuItem)

        pumInsertRow = theInsertInMenuItem.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumInsertRow.Caption = _MSG_(TerminologyManager.TextType.menu, "Row")
        pumInsertRow.Tag = "pumInsertRow"
        iareporter.popupMenuItems.Add(pumInsertRow)

        pumInsertColumn = theInsertInMenuItem.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        pumInsertColumn.Caption = _MSG_(TerminologyManager.TextType.menu, "Column")
        pumInsertColumn.Tag = "pumInsertColumn"
        iareporter.popupMenuItems.Add(pumInsertColumn)
    End Sub

    ''' <summary>
    ''' A drill to detail goes ahead only when the cursor is on a single cell holding a CELLVALUEXY
    ''' formula, inside a connected report whose cube allows drill-through and is not write-enabled.
    ''' The formula must also not point at a subtotal, and no page dimension in the query may have
    ''' more than one member selected.
    ''' </summary>
    Private Sub pumDrillToDetail_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumDrillToDetail.Click
        Dim frmDrillToDetail As IAReportClasses.frmDrillThru
        ' The sync check runs before any cell test. The form object is only created once every
        ' test has passed.
        If iareporter.CheckInSync("") = False Then Exit Sub
        Dim aFormula As String = Nothing
        Dim DrillValid As Boolean = False
        Dim theActiveCell As Microsoft.Office.Interop.Excel.Range = iareporter.TheApplication.ActiveCell
        ' When more than one cell is selected, DrillValid stays False and the user gets the
        ' numeric-cell message.
        If theActiveCell.Cells.Count = 1 Then
            aFormula = theActiveCell.Formula
            If aFormula <> "" Then
                Dim TestFormula As String
                TestFormula = aFormula.ToUpper.Trim
                ' InStr is 1-based, so a result of 1 means the trimmed, upper-cased formula starts
                ' with the function name. For example, " =cellValueXY(1,2)" becomes
                ' "=CELLVALUEXY(1,2)" and passes. "=SUM(CELLVALUEXY(1,2))" gives 6 and fails.
                If InStr(TestFormula, "=CELLVALUEXY") = 1 Then DrillValid = True
            End If
        End If
        If DrillValid Then
            If iareporter.MainReport IsNot Nothing Then
                Dim ReportName As String
                ReportName = iareporter.GetReportAtCell(Nothing)
                Dim theReport As IAReportClasses.clsSubReport = iareporter.MainReport.itemByName(ReportName)
                ' CurrentReport is set before the report is checked for Nothing, so it changes
                ' even when the drill later stops.
                iareporter.CurrentReport = ReportName
                ' If the report is not found or is not connected, the handler ends without showing
                ' a message.
                If theReport IsNot Nothing Then
                    If theReport.connected Then
                        If theReport.session.Cube.DrillThroughEnabled Then
                            ' A write-enabled cube is turned away before the formula and
                            ' page-dimension checks are made.
                            If theReport.session.Cube.WriteAllowed Then
                                MessageBox.Show(_MSG_(TerminologyManager.TextType.errors, "Drilling to detail is not possible when the cube is write enabled"), _MSG_(TerminologyManager.TextType.captions, "Drill Through"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                            If DrillValid Then
                                ' Any occurrence of "[Subtotal]" in the formula text makes InStr
                                ' return a position above zero, which counts as True and stops the
                                ' drill.
                                If InStr(aFormula, "[Subtotal]") Then
                                    MsgBox(_MSG_(TerminologyManager.TextType.errors, "Sub-Totals cannot be drilled to detail"), MsgBoxStyle.OkOnly, _MSG_(TerminologyManager.TextType.captions, "Error"))
                                    Exit Sub
                                End If
                                Dim tCounter As Integer
                                ' Every page (filter) axis selection that takes part in the query
                                ' may hold at most one member. Two or more members in any of them stop
                                ' the drill.
                                For tCounter = 0 To theReport.Command_Renamed.Axes.Item(IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Count - 1
                                    If theReport.Command_Renamed.Axes.Item(IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(tCounter).isInQuery = True Then
                                        If theReport.Command_Renamed.Axes.Item(IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(tCounter).MemberSet.Count > 1 Then
                                            MessageBox.Show(_MSG_(TerminologyManager.TextType.errors, "Drilling to detail is not possible when multiple members are selected in a page dimension"), _MSG_(TerminologyManager.TextType.captions, "Drill Through"), _
                                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            Exit Sub
                                        End If
                                    End If
                                Next
                                ' The form gets the formula as it is read from the active cell at
                                ' this moment, together with the report object it belongs to.
                                frmDrillToDetail = New IAReportClasses.frmDrillThru
                                frmDrillToDetail.aFormula = theActiveCell.Formula
                                frmDrillToDetail.theReport = theReport
                                frmDrillToDetail.ShowDialog()
                                ' A form shown with ShowDialog is not disposed when it closes, so
                                ' it is disposed here by hand.
                                frmDrillToDetail.Dispose()
                            Else
                                MsgBox(_MSG_(TerminologyManager.TextType.errors, "You must select a numeric value from one of the reports to drill to detail"), MsgBoxStyle.OkOnly, _MSG_(TerminologyManager.TextType.captions, "Error"))
                            End If
                        Else
                            MsgBox(_MSG_(TerminologyManager.TextType.errors, "This cube is not Drill Through enabled"), MsgBoxStyle.OkOnly, _MSG_(TerminologyManager.TextType.captions, "Error"))
                        End If
                    End If
                End If
            Else
                ' This path runs when there is no main report. The user sees the same text as for
                ' a cell with no CELLVALUEXY formula.
                MsgBox(_MSG_(TerminologyManager.TextType.errors, "You can only drill to detail on numeric cells"), MsgBoxStyle.OkOnly, _MSG_(TerminologyManager.TextType.captions, "Error"))
            End If
        Else
            MsgBox(_MSG_(TerminologyManager.TextType.errors, "You can only drill to detail on numeric cells"), MsgBoxStyle.OkOnly, _MSG_(TerminologyManager.TextType.captions, "Error"))
        End If
    End Sub

    ''' <summary>
    ''' Stores the new drill mode on the report under the active cell. If the cell is in no report,
    ''' nothing changes. The callers update the menu button states only after this returns without
    ''' an exception.
    ''' </summary>
    Private Sub setDrillMode(ByVal drillmode As IAReportClasses.clsSubReport.eDrillModes)
        Dim ReportName As String
        Dim theReport As IAReportClasses.clsSubReport
        ReportName = iareporter.GetReportAtCell(Nothing)
        If ReportName <> "" Then
            theReport = iareporter.MainReport.itemByName(ReportName)
            theReport.drillMode = drillmode
            ' The active cell is moved only when a single cell is selected. With a range, the mode
            ' changes but the selection stays where it is.
            If iareporter.TheApplication.Selection.Cells.count = 1 Then
                ' Moves the active cell down one row and then back up. Selection is read again
                ' after the first Activate, so the second call starts from the new row and returns
                ' to the original cell. On the sheet's last row there is no cell below, and the
                ' exception goes to the caller's Catch, which reports it.
                iareporter.TheApplication.Cells.item(iareporter.TheApplication.Selection.cells.item(1).row + 1, iareporter.TheApplication.Selection.cells.item(1).Column).Activate()
                iareporter.TheApplication.Cells.item(iareporter.TheApplication.Selection.cells.item(1).row - 1, iareporter.TheApplication.Selection.cells.item(1).Column).Activate()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Switches the report at the cursor to the eAlways mode and shows Expand as the pressed
    ''' button.
    ''' </summary>
    Private Sub pumDrillModeExpand_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumDrillModeExpand.Click
        ' Any error while setting the mode is reported. The button states and the message after
        ' it are then skipped.
        Try
            setDrillMode(IAReportClasses.clsSubReport.eDrillModes.eAlways)
            pumDrillModeParent.State = MsoButtonState.msoButtonUp
            pumDrillModeExpand.State = MsoButtonState.msoButtonDown
            ' SystemModal and MsgBoxSetForeground keep the confirmation in front of Excel until
            ' the user closes it.
            MsgBox(_MSG_(TerminologyManager.TextType.errors, "Drill Mode is now set to 'Expand'"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.SystemModal, _MSG_(TerminologyManager.TextType.captions, "Drill Mode"))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _MSG_(TerminologyManager.TextType.captions, "Drill Mode"))
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the Expand handler. It sets eParentOnly, presses Parent and releases Expand. Errors
    ''' are reported the same way.
    ''' </summary>
    Private Sub pumDrillModeParent_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumDrillModeParent.Click
        Try
            setDrillMode(IAReportClasses.clsSubReport.eDrillModes.eParentOnly)
            pumDrillModeParent.State = MsoButtonState.msoButtonDown
            pumDrillModeExpand.State = MsoButtonState.msoButtonUp
            MsgBox(_MSG_(TerminologyManager.TextType.errors, "Drill Mode is now set to 'Parent Only'"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.SystemModal, _MSG_(TerminologyManager.TextType.captions, "Drill Mode"))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _MSG_(TerminologyManager.TextType.captions, "Drill Mode"))
        End Try

    End Sub



    ''' <summary>
    ''' Edit mode blocks the layout command, as it does for the toolbar button. Otherwise the Excel
    ''' version chooses the layout UI.
    ''' </summary>
    Private Sub pumReportLayout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumReportLayout.Click
        If iareporter.InEditMode Then
            MessageBox.Show(_MSG_(TerminologyManager.TextType.errors, iareporter.EditMessage), _MSG_(TerminologyManager.TextType.captions, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            iareporter.MainReport.reportLayoutVisible = True
            iareporter.CalledFromWeb = False
            ' Application.Version is a string. For example, "11.0" converts to 11, below 12, and
            ' opens the ad hoc form. "12.0" or above opens the layout pane instead.
            If CDbl(iareporter.TheApplication.Version) < 12.0 Then
                iareporter.ShowAdhocForm(-1)
            Else
                iareporter.ShowLayoutPane()
            End If
        End If
    End Sub

    Private Sub pumReportStyles_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumReportStyles.Click
        ' Opens Excel's built-in Apply Style dialog for the current selection. The report code is
        ' not involved.
        iareporter.TheApplication.Dialogs(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogApplyStyle).Show()

    End Sub

    Private Sub pumApplyUserFormat_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumApplyUserFormat.Click
        iareporter.ApplyUserFormat()
    End Sub

    ''' <summary>
    ''' Reuses the main-menu handler for cube-based formatting. It passes Nothing as the control and
    ''' True as the CancelDefault argument.
    ''' </summary>
    Private Sub pumCubeBasedFormat_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumCubeBasedFormat.Click
        mnuIAEditReportFormatCubeBasedFormatting_Click(Nothing, True)
    End Sub

    ''' <summary>
    ''' Opens the action form for the report under the active cell. The form gets a report part
    ''' number converted from the clicked control's Tag. When the cell is in no report, nothing
    ''' opens.
    ''' </summary>
    Private Sub pumAction_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumAction.Click
        Dim ReportName As String
        Dim theReport As IAReportClasses.clsSubReport
        ReportName = iareporter.GetReportAtCell(Nothing)
        If ReportName <> "" Then
            Dim theActionForm As New IAReportClasses.frmRunAction
            theActionForm.theReportPart = CInt(Ctrl.Tag)
            theReport = iareporter.MainReport.itemByName(ReportName)
            theActionForm.theReport = theReport
            theActionForm.ShowDialog()
            theActionForm.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Opens the Drill Into form modally and passes it no report or cell. This handler makes no
    ''' checks before the form opens.
    ''' </summary>
    Private Sub pumDrillInto_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumDrillInto.Click
        Dim frmdrillinto As New IAReportClasses.frmDrillInto
        frmdrillinto.ShowDialog()
        frmdrillinto.Dispose()
    End Sub

    ''' <summary>
    ''' Works like Drill Into. The Drill Across form is shown modally and disposed once it closes.
    ''' </summary>
    Private Sub pumDrillAcross_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumDrillAcross.Click
        Dim frmdrillacross As New IAReportClasses.frmDrillAcross
        frmdrillacross.ShowDialog()
        frmdrillacross.Dispose()
    End Sub


#End Region

End Class
