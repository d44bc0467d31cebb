' Context-menu handlers for a report add-in in Excel: viewing formats, collapsing a drill-down to
' the parent member, switching a sub-report between dynamic and static, and inserting rows or
' columns. Each handler except the formats one first finds the sub-report under the active cell
' with GetReportAtCell and looks it up by name in MainReport, doing nothing if no name comes back.
' Redraws follow one order: screenOff, clearRange, drawReport, screenOn.
Imports Extensibility

Imports IAEngine
Imports IAReportClasses
Imports ValmeVex.Utility.TerminologyManager


Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase


#Region "Add-In Express Menu/Toolbar items"
#End Region

    
#Region "Command Event"

    ''' <summary>
    ''' Hands the request straight to the reporter; no sub-report lookup is needed.
    ''' </summary>
    Private Sub pumViewFormats_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumViewFormats.Click
        iareporter.MnuViewUserFormats()
    End Sub

    ''' <summary>
    ''' Replaces the header member in the active cell with its parent member and redraws the
    ''' sub-report, so the view climbs one level up the hierarchy.
    ''' </summary>
    Private Sub pumDrillCollapseParent_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumDrillCollapseParent.Click
        Dim sFormula As String
        Dim sPrefix As String
        Dim sCodePrefix As String
        Dim sMemberCode As String
        Dim sOrigName As String
        Dim sPOVs As String


        Dim rngActive As Microsoft.Office.Interop.Excel.Range
        Dim origMember As IAUserSession.IAMember

        rngActive = iareporter.TheApplication.ActiveCell
        ' A multi-cell selection has no single header formula to decompose, so the handler quits.
        If iareporter.TheApplication.Selection.Cells.Count <> 1 Then
            Exit Sub
        End If
        sOrigName = iareporter.GetReportAtCell(Nothing)

        If sOrigName <> "" Then
            Dim args As ArrayList
            Dim currentSubReport As clsSubReport = iareporter.MainReport.itemByName(sOrigName)
            ' Sub-reports without drill-down enabled are left unchanged.
            If currentSubReport.drillDown = True Then
                sFormula = rngActive.Formula

                iareporter.DecomposeFormula(sFormula, sCodePrefix, sMemberCode, sPOVs, False, sPrefix, False, "", "", False)
                ' Only the six row and column header prefixes name a member; data-cell formulas
                ' fall through and nothing happens.
                If sPrefix = "ROWMEMBERNAME" OrElse sPrefix = "ROWMEMBERCODE" OrElse sPrefix = "BLANKROWCELL" OrElse sPrefix = "COLMEMBERNAME" OrElse sPrefix = "COLMEMBERCODE" OrElse sPrefix = "BLANKCOLCELL" Then
                    ' An empty member code means the member name came back in sPOVs, so the lookup
                    ' uses that instead.
                    If sMemberCode <> "" Then
                        origMember = currentSubReport.session.FindMemberByName(sMemberCode)
                    Else
                        origMember = currentSubReport.session.FindMemberByName(sPOVs)
                    End If

                    ' A member with no parent is already at the top, so there is nothing to
                    ' collapse to.
                    If origMember IsNot Nothing AndAlso origMember.ParentMember IsNot Nothing Then
                        args = New ArrayList
                        args.Add(iareporter.CurrentReport)
                        ' The before event fires before doDrillDown is tried, so listeners see it
                        ' even when the drill-down is refused; the after event fires only on
                        ' success.
                        iareporter.RaiseIAEvent("onBeforeQueryDrillDown", args)
                        ' Rebuilds the header formula with the parent's name, e.g. prefix
                        ' ROWMEMBERNAME, code prefix "A" and parent "Total" give
                        ' =ROWMEMBERNAME("A","Total").
                        sFormula = "=" & sPrefix & "(" & """" & sCodePrefix & """" & "," & """" & origMember.ParentMember.Name & """" & ")"


                        If currentSubReport.doDrillDown(sFormula) = True Then
                            screenOff()
                            currentSubReport.clearRange(False)
                            ' Level lookups are dropped before drawReport so they are built again
                            ' from the new member set.
                            currentSubReport.destroyLevelLookups()
                            currentSubReport.drawReport(False)
                            screenOn()
                            args = New ArrayList
                            args.Add(iareporter.CurrentReport)
                            iareporter.RaiseIAEvent("onAfterQueryDrillDown", args)
                        End If
                        ' Puts the cursor back on the clicked cell, and the Escape keystroke
                        ' leaves any edit or copy mode.
                        If iareporter.isValidRange(rngActive) Then
                            rngActive.Select()
                            iareporter.TheApplication.SendKeys("{ESC}")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' bDynamic only picks the branch: True leaves dataOnly False (dynamic, the command is rerun
    ''' and style is always applied), and False leaves dataOnly True (static, no forced styling).
    ''' </summary>
    Private Sub setReportType(ByVal bDynamic As Boolean)
        Dim sOrigName As String
        Dim currentSubReport As clsSubReport


        sOrigName = iareporter.GetReportAtCell(Nothing)
        If sOrigName <> "" Then
            screenOff()
            currentSubReport = iareporter.MainReport.itemByName(sOrigName)
            currentSubReport.clearRange(False)
            currentSubReport.dataOnly = bDynamic
            If currentSubReport.dataOnly = True Then
                currentSubReport.dataOnly = False
                ' Marking the selection out of sync makes executeCommand query again rather than
                ' reuse the previous result.
                currentSubReport.Command_Renamed.SelectionOutOfSync = True
                currentSubReport.executeCommand(False)
                currentSubReport.alwaysApplyStyle = True
            Else
                currentSubReport.dataOnly = True
                currentSubReport.alwaysApplyStyle = False
            End If
            currentSubReport.drawReport(False)
            screenOn()

            ' The message is based on the final dataOnly value, not on bDynamic.
            If currentSubReport.dataOnly = True Then
                '--- Change Static Report Style to "Static"
                MsgBox(_MSG_(TextType.Message, "Report Type is now set to " & "'Static'"), MsgBoxStyle.OkOnly Or MsgBoxStyle.SystemModal Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Information, _MSG_(TextType.Caption, "Report Type"))

            Else
                '--- Change Static Report Style to "Dynamic"
                MsgBox(_MSG_(TextType.Message, "Report Type is now set to " & "'Dynamic'"), MsgBoxStyle.OkOnly Or MsgBoxStyle.SystemModal Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Information, _MSG_(TextType.Caption, "Report Type"))


            End If
            ' A visible ad hoc form is set up again so it shows the new report type.
            If iareporter.TheAdHocForm IsNot Nothing Then
                If iareporter.TheAdHocForm.Visible = True Then
                    iareporter.TheAdHocForm.setupAdhoc(False)
                End If
            End If

            ' Activating the cell below changes Selection to that cell, so the second step returns
            ' to the original row and column; the cursor moves down and back to the same cell.
            If iareporter.TheApplication.Selection.Cells.count = 1 Then
                iareporter.TheApplication.Cells.item(iareporter.TheApplication.Selection.cells.item(1).row + 1, iareporter.TheApplication.Selection.cells.item(1).Column).Activate()
                iareporter.TheApplication.Cells.item(iareporter.TheApplication.Selection.cells.item(1).row - 1, iareporter.TheApplication.Selection.cells.item(1).Column).Activate()
            End If


        End If

    End Sub

    Private Sub pumReportTypeDynamic_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumReportTypeDynamic.Click
        setReportType(True)
        ' Only the button for the type not in force stays enabled.
        pumReportTypeDynamic.Enabled = False
        pumReportTypeSatic.Enabled = True
    End Sub

    Private Sub pumReportTypeSatic_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumReportTypeSatic.Click
        setReportType(False)
        pumReportTypeDynamic.Enabled = True
        pumReportTypeSatic.Enabled = False
    End Sub

    ''' <summary>
    ''' If the sub-report already has inserted rows or columns, a row is inserted at the active cell
    ''' directly; otherwise the tuple dialog asks for one in row mode (True).
    ''' </summary>
    Private Sub pumInsertRow_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumInsertRow.Click
        Dim dlg As frmInsertTuple
        Dim currentSubReport As clsSubReport
        Dim sOrigName As String
        Dim sErrorMessage As String

        If iareporter.MainReport Is Nothing = True Then
            Return
        End If

        sOrigName = iareporter.GetReportAtCell(Nothing)
        If sOrigName <> "" Then
            currentSubReport = iareporter.MainReport.itemByName(sOrigName)
            If currentSubReport.insertedRows.Count + currentSubReport.insertedColumns.Count > 0 Then
                currentSubReport.insertRow(iareporter.TheApplication.ActiveCell)
            Else
                dlg = New frmInsertTuple(True, "", Nothing)
                sErrorMessage = ""
                ' CanInsertTuple fills sErrorMessage when insertion is not possible; the dialog is
                ' then not shown and the message is displayed instead.
                If dlg.CanInsertTuple(sErrorMessage) Then
                    If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        screenOff()
                        currentSubReport.clearRange(False)
                        currentSubReport.drawReport(False)
                        screenOn()
                    End If
                Else
                    MessageBox.Show(sErrorMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                ' The dialog is disposed in both the shown and the refused case.
                dlg.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same flow as pumInsertRow_Click with insertColumn and the dialog in column mode (False);
    ''' either inserted rows or inserted columns send it down the direct path.
    ''' </summary>
    Private Sub pumInsertColumn_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles pumInsertColumn.Click
        Dim dlg As frmInsertTuple
        Dim currentSubReport As clsSubReport
        Dim sOrigName As String
        Dim sErrorMessage As String

        If iareporter.MainReport Is Nothing = True Then
            Return
        End If
        sOrigName = iareporter.GetReportAtCell(Nothing)
        If sOrigName <> "" Then
            currentSubReport = iareporter.MainReport.itemByName(sOrigName)
            If currentSubReport.insertedRows.Count + currentSubReport.insertedColumns.Count > 0 Then
                currentSubReport.insertColumn(iareporter.TheApplication.ActiveCell)
            Else
                dlg = New frmInsertTuple(False, "", Nothing)
                sErrorMessage = ""
                If dlg.CanInsertTuple(sErrorMessage) Then
                    If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        screenOff()
                        currentSubReport.clearRange(False)
                        currentSubReport.drawReport(False)
                        screenOn()

                    End If
                Else
                    MessageBox.Show(sErrorMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                dlg.Dispose()
            End If
        End If
    End Sub


#End Region


End Class
