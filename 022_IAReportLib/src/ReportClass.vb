' Handles the add-in's command-bar menu clicks inside the partial Report class, which derives from
' the add-in base and implements the Office extensibility, ribbon and custom task pane interfaces.
' Each handler works on reports through the shared iareporter object: its MainReport collection,
' the CurrentReport name and the edit-mode flag. Most handlers first refuse to run while
' InEditMode is set. They then check that reports exist, settle CurrentReport either through a
' modal selection dialog or by taking the only report, and finally act on that report. Dialogs are
' created, shown modally and disposed within one handler, and screenOff/screenOn bracket sheet
' redraws. Option Strict Off lets Object locals such as numRepsSh and savedReport be compared with
' numbers and strings through late binding.
Option Strict Off
Option Explicit On

Imports Extensibility
Imports IAReportClasses.DT_Report
Imports Microsoft.Office.Core
Imports ValmeVex.Utility

Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase
    Implements IDTExtensibility2, _
                          IRibbonExtensibility, _
                          ICustomTaskPaneConsumer

	
	''' <summary>
	''' Placeholder handler: it only shows the localized "No Action" message and changes no report
	''' state.
	''' </summary>
	Private Sub mnuIAOpenCube_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOpenCube.Click
		MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "No Action"))
	End Sub
	
	''' <summary>
	''' Same placeholder behaviour as the open-cube handler, showing only the localized "No Action"
	''' message.
	''' </summary>
	Private Sub mnuIAOpenDataLoadingProfile_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOpenDataLoadingProfile.Click
        MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "No Action"))
    End Sub
	
	Private Sub mnuIAEditReportQueryDelete_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryDelete.Click
		
		Dim frmDeleteReport As IAReportClasses.frmDeleteReport
		
		' Every editing handler below starts with this guard, showing iareporter.EditMessage and
		' leaving before any report state is read or changed.
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
		End If
		
		' Sheet reports and the WRSReports collection are added together, so either one alone
		' enables deletion. For example, 0 sheet reports plus 2 WRS reports gives 2, and the
		' delete form opens. Only 0 + 0 reaches the message.
		If (iareporter.MainReport.countForSheet + iareporter.MainReport.WRSReports.Count) > 0 Then
			' The delete form takes no arguments, so it gets whatever it needs from shared
			' reporter state rather than from this handler.
			frmDeleteReport = New IAReportClasses.frmDeleteReport
            frmDeleteReport.ShowDialog()
            frmDeleteReport.Dispose()
		Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports on this sheet to delete"), MsgBoxStyle.Exclamation, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If
	End Sub
	
	Private Sub mnuIAEditReportQueryRename_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryRename.Click
		
		Dim savedReport As Object
		Dim numRepsSh As Object
		Dim frmRen As IAReportClasses.frmRename
		Dim frmSel As IAReportClasses.frmSelectReport
		Dim newName As String
		Dim newTitle As String
		
		'check if not in edit mode
		If iareporter.inEditMode = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
		End If
		
		' CurrentReport is about to be overwritten by the selection logic, so it is saved here and
		' restored at the end, leaving the user's active report unchanged after a rename.
		savedReport = iareporter.CurrentReport
		
		If Not iareporter.mainReport Is Nothing Then
			If iareporter.MainReport.totalCount > 0 Then
				' Called before countForSheet is read, so the per-sheet count reflects the active
				' worksheet.
				iareporter.MainReport.setWorksheet()
				
				numRepsSh = iareporter.MainReport.countForSheet
				' With more than one report the user picks one, and the selection dialog is
				' expected to leave its choice in CurrentReport. An empty name afterwards means
				' nothing was chosen, and the handler leaves before the restore further down, so
				' CurrentReport stays empty.
				If numRepsSh > 1 Then
					frmSel = New IAReportClasses.frmSelectReport
                    frmSel.ShowDialog()
                    frmSel.Dispose()
					If iareporter.CurrentReport = "" Then
						Exit Sub
					End If
				ElseIf numRepsSh = 0 Then 
					iareporter.CurrentReport = ""
				Else
					iareporter.CurrentReport = iareporter.MainReport.item(1).name
				End If
				
				If iareporter.CurrentReport <> "" Then
					frmRen = New IAReportClasses.frmRename
					' The rename form receives the report object itself. Only if its renamed flag
					' is set afterwards are the edited name and title fields read back.
					frmRen.theRep = iareporter.MainReport.itemByName(iareporter.CurrentReport)
					frmRen.ShowDialog()
					If frmRen.renamed Then
						newName = frmRen.edtName.Text
						newTitle = frmRen.edtTitle.Text
						screenOff()
						' The report is looked up under its old name before CurrentReport is moved
						' to the new one, because after renameQuery the old name no longer
						' identifies it. screenOff/screenOn hide the sheet repaint during the
						' rename.
						iareporter.MainReport.itemByName(iareporter.CurrentReport).renameQuery(newName, newTitle)
						screenOn()
						' Keeps the later restore pointing at the right report. If saved "A" is
						' the report renamed to "B", savedReport becomes "B". If another report
						' "C" was renamed instead, savedReport stays "A".
						If savedReport = iareporter.CurrentReport Then
							savedReport = newName
						End If
						iareporter.CurrentReport = newName
						' The ad hoc view is refreshed only when the active sheet's report is
						' shown there. Application versions below 12 re-run setupAdhoc on the
						' form, and later versions show the layout pane instead.
						If iareporter.ActiveSheetContainReportInAdhoc() Then
							If iareporter.TheApplication.Version < 12 Then
								iareporter.TheAdHocForm.setupAdhoc(False)
							Else
								iareporter.ShowLayoutPane()
							End If
						End If
					End If
					frmRen.Dispose()
				Else
                    MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports in this sheet"), MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal + MsgBoxStyle.MsgBoxSetForeground, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
                End If
				
				' This restores the value saved before the dialogs; if that report was renamed, the
				' saved value already holds its new name.
				iareporter.CurrentReport = savedReport
			Else
                ' This message and the outer one below repeat the inner one. They cover a
                ' MainReport with no reports at all and a missing MainReport.
                MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports in this sheet"), MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal + MsgBoxStyle.MsgBoxSetForeground, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
            End If
		Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports in this sheet"), MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal + MsgBoxStyle.MsgBoxSetForeground, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If
		
	End Sub
	
	Private Sub mnuIAEditReportQueryRefresh_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryRefresh.Click
		
		Dim theR As IAReportClasses.clsSubReport
		Dim numRepsSh As Object
		Dim frmS As IAReportClasses.frmSelectReport
		
		'check if not in edit mode
		If iareporter.inEditMode = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
		End If
		
		' Unlike rename, MainReport is used here without a Nothing check, so this handler assumes
		' it exists.
		numRepsSh = iareporter.MainReport.countForSheet
		If numRepsSh > 0 Then
			' The selection dialog opens only when the total count across sheets exceeds one.
			' Otherwise totalItem(1), the first report overall, becomes current without asking.
			If iareporter.MainReport.totalCount > 1 Then
                frmS = New IAReportClasses.frmSelectReport
                frmS.ShowDialog()
                frmS.Dispose()
			Else
                iareporter.CurrentReport = iareporter.MainReport.totalItem(1).name
            End If
			
			If iareporter.CurrentReport <> "" Then
                screenOff()
				theR = iareporter.MainReport.itemByName(iareporter.CurrentReport)
				' If the chosen name no longer resolves to a report, the handler falls back to the
				' main report, resetting both CurrentReport and theR to it.
				If theR Is Nothing Then
					iareporter.CurrentReport = iareporter.MainReport.getMainReport().name
					theR = iareporter.MainReport.itemByName(iareporter.CurrentReport)
				End If
                ' Data-only reports are left untouched. For the others, firstDraw is set and the
                ' command is re-executed before drawing, so the report shows freshly fetched data.
                If Not theR.dataOnly Then
                    theR.firstDraw = True
                    theR.executeCommand(False)
                    ' Navigation reports are recalculated in place. Every other type has its range
                    ' cleared and is then redrawn.
                    If theR.reportType() = IAReportClasses.clsSubReport.eReportType.reportNavigation Then
                        theR.calculateReport()
                    Else
                        theR.clearRange(False)
                        theR.drawReport(False)
                    End If
                End If
                screenOn()
			End If
		Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports on this sheet"), MsgBoxStyle.Exclamation, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If
		
	End Sub
	
	Private Sub mnuIAEditReportQueryRecreate_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryRecreate.Click
		
		Dim theR As IAReportClasses.clsSubReport
		Dim activeRange As String
		Dim numRepsSh As Object
		Dim frmS As IAReportClasses.frmSelectReport
		'check if not in edit mode
		If iareporter.inEditMode = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
		End If
		
		' Starts as Cancel, so nothing is redrawn unless a later branch explicitly produces Yes.
		Dim result As DialogResult = Windows.Forms.DialogResult.Cancel
		
		numRepsSh = iareporter.MainReport.countForSheet
		If numRepsSh > 0 Then
			' The report at the current cell takes priority. When the cursor sits inside a report,
			' that name becomes current without the selection dialog.
			activeRange = iareporter.GetReportAtCell(Nothing)
			If activeRange <> "" Then
				iareporter.CurrentReport = activeRange
			Else
				If iareporter.MainReport.totalCount > 1 Then
					frmS = New IAReportClasses.frmSelectReport
                    frmS.ShowDialog()
                    frmS.Dispose()
				Else
					iareporter.CurrentReport = iareporter.MainReport.totalItem(1).name
				End If
			End If
			
			If iareporter.CurrentReport <> "" Then
				theR = iareporter.MainReport.itemByName(iareporter.CurrentReport)
				' Uses the same main-report fallback as refresh for a name that no longer
				' resolves.
				If theR Is Nothing Then
					iareporter.CurrentReport = iareporter.MainReport.getMainReport().name
					theR = iareporter.MainReport.itemByName(iareporter.CurrentReport)
				End If
				' Set even when the user later declines, so firstDraw may be left True without a
				' redraw.
				theR.firstDraw = True
				
				' Confirmation is asked only when the report came from a selection rather than
				' from the active cell. A cell-based pick is treated as an implicit Yes.
				If activeRange = "" Then
					' The ad hoc form is sent back while the confirmation box is up and brought
					' forward again afterwards, so the question is not shown behind it.
					iareporter.AdhocToBack()
					result = MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Really redraw {0}"), theR.title), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
					iareporter.AdhocToFront()
				Else
					result = DialogResult.Yes
				End If
				
                screenOff()
				
                ' Both conditions must hold: a Yes answer and a report that is not data-only.
                ' Unlike refresh, recreation only clears and redraws and does not re-execute the
                ' command.
                If (result = DialogResult.Yes) And Not theR.dataOnly Then
                    theR.clearRange(False)
                    theR.drawReport(False)
                End If
                screenOn()
			End If
		Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports on this sheet"), MsgBoxStyle.Exclamation, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If
		
	End Sub
	
	Private Sub mnuIAEditReportQueryActivate_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryActivate.Click
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Connection messages are switched on before the sheet-change processing, so any
        ' connection prompts it raises are shown to the user.
        iareporter.ShowConnectMessages = True
        iareporter.PSheetChange()
        ' setWorkbook and LoadCyclesOnly need a MainReport, so they are skipped when the sheet
        ' change left none.
        If Not iareporter.MainReport Is Nothing Then
            iareporter.MainReport.setWorkbook()
            iareporter.LoadCyclesOnly()
        End If
    End Sub
	
	Private Sub mnuIAEditReportLayout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportLayout.Click
		'check if not in edit mode
        If iareporter.InEditMode = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The layout-visible flag and the web-call flag are set before the ad hoc form opens, so
        ' the form starts in report-layout mode for a desktop call. -1 is the argument passed to
        ' ShowAdhocForm.
        iareporter.MainReport.reportLayoutVisible = True
        iareporter.CalledFromWeb = False

        iareporter.ShowAdhocForm(-1) 'Show adhocToolbar
    End Sub
	
	Private Sub mnuIAEditReportQueryLinksQueryLinks_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryLinksQueryLinks.Click
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' After the edit-mode guard, query-link editing is handed over entirely to the reporter.
        iareporter.querylinks()
    End Sub
	
	Private Sub mnuIAEditReportQueryLinksMainQuery_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryLinksMainQuery.Click
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The set-main-report dialog takes no arguments and is disposed as soon as it closes.
        Dim frmSetMain As New IAReportClasses.frmSetMainReport
        frmSetMain.ShowDialog()
        frmSetMain.Dispose()
    End Sub
	
	Private Sub mnuIAEditReportSetDefinition_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportSetDefinition.Click
		Dim frmC As IAReportClasses.frmReportGeneration
		Dim pFilter As Boolean
		Dim pDim As IAEngine.IAUserCommand.IADimSelection
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Both a report collection and a live connection are needed, and mouseNormal resets the
        ' cursor on each early exit.
        If (iareporter.MainReport Is Nothing) OrElse Not iareporter.connected Then
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no active reports from which to define a report set"), MsgBoxStyle.OkOnly, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
            mouseNormal()
            Exit Sub
        End If

        pFilter = False

        ' Scans the dimension selections on axis 0 of the main report's command and stops at the
        ' first one flagged isInQuery. That one match is enough to allow a report set.
        For Each pDim In iareporter.MainReport.getMainReport().Command_Renamed.Axes.Item(0).DimSelections
            If pDim.isInQuery Then
                pFilter = True
                Exit For
            End If
        Next pDim

        If Not pFilter Then
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no filters that are required to define a report set."), MsgBoxStyle.OkOnly, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
            mouseNormal()
            Exit Sub
        End If

        ' Checks that axis 0 has any dimension selections at all, each failure leaving with its
        ' own message.
        If iareporter.MainReport.getMainReport().Command_Renamed.Axes.Item(0).DimSelections.Count = 0 Then
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no background dimensions that are required to define a report set"), MsgBoxStyle.OkOnly, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
            mouseNormal()
            Exit Sub
        End If

        ' The generation form opens only with an active sheet and at least one report. If this
        ' guard fails, the handler returns silently with no message.
        If Not iareporter.TheApplication.ActiveSheet Is Nothing AndAlso Not iareporter.MainReport Is Nothing AndAlso iareporter.MainReport.count > 0 Then
            frmC = New IAReportClasses.frmReportGeneration
            frmC.ShowDialog()
            frmC.Dispose()
        End If
    End Sub
	
	Private Sub mnuIAEditReportSetOutputOptions_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportSetOutputOptions.Click
		Dim frmO As IAReportClasses.frmOutputOptions
		
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Output options need at least one report in MainReport, and otherwise the handler shows
        ' the "no reports on this sheet" message.
        If Not iareporter.MainReport Is Nothing AndAlso iareporter.MainReport.count > 0 Then
            frmO = New IAReportClasses.frmOutputOptions
            frmO.ShowDialog()
            frmO.Dispose()
        Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports on this sheet"), MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal + MsgBoxStyle.MsgBoxSetForeground, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If
	End Sub
	
	Private Sub mnuIAEditReportSetReportNames_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportSetReportNames.Click
		
		Dim frmN As IAReportClasses.frmNaming
		Dim ax As IAEngine.IAUserCommand.IAAxis
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Not iareporter.MainReport Is Nothing AndAlso iareporter.MainReport.count > 0 Then
            ' The naming form works on axis 0 of the main report's command, which is handed to it
            ' before the dialog opens.
            ax = iareporter.MainReport.getMainReport().Command_Renamed.Axes.Item(0)
            frmN = New IAReportClasses.frmNaming
            frmN.Axis = ax
            frmN.ShowDialog()
            frmN.Dispose()
        Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports on this sheet"), MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal + MsgBoxStyle.MsgBoxSetForeground, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If

    End Sub
	
	''' <summary>
	''' This handler has no Handles clause and forwards to ApplyUserFormat, the same routine as the
	''' apply-user-format menu item.
	''' </summary>
	Private Sub mnuUndo_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
		iareporter.ApplyUserFormat()
	End Sub
	
	''' <summary>
	''' This handler has no Handles clause and forwards to MnuViewUserFormats, the same routine as
	''' the view-user-formats menu item.
	''' </summary>
	Private Sub mnuRedo_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
		iareporter.MnuViewUserFormats()
	End Sub
	
	Private Sub mnuIAEditReportFormatReportStyles_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportFormatReportStyles.Click
		' Opens Excel's built-in Apply Style dialog directly. This is one of the few handlers with
		' no edit-mode guard.
		iareporter.TheApplication.Dialogs(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogApplyStyle).Show()
	End Sub
	
	Private Sub mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat.Click
		' Runs without an edit-mode check and delegates all work to the reporter.
		iareporter.ApplyUserFormat()
	End Sub
	
	Private Sub mnuIAEditReportFormatUserDefinedFormatsViewUserFormats_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportFormatUserDefinedFormatsViewUserFormats.Click
		' Runs without an edit-mode check and delegates all work to the reporter.
		iareporter.MnuViewUserFormats()
	End Sub
	
	Private Sub mnuIAEditReportFormatCubeBasedFormatting_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportFormatCubeBasedFormatting.Click
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim frmF As IAReportClasses.frmCubeFormats

        ' Requires reports on the sheet. The selection dialog appears only when MainReport.count
        ' exceeds one, and otherwise the existing CurrentReport is used as it stands.
        If iareporter.MainReport.countForSheet > 0 Then
            If iareporter.MainReport.count > 1 Then
                Dim frmSel As IAReportClasses.frmSelectReport
                frmSel = New IAReportClasses.frmSelectReport
                frmSel.ShowDialog()
                frmSel.Dispose()
            End If

            ' The formats dialog opens only if a report name is current, whether just chosen or
            ' left over from earlier.
            If iareporter.CurrentReport <> "" Then
                frmF = New IAReportClasses.frmCubeFormats
                frmF.ShowDialog()
                frmF.Dispose()
            End If
        Else
            MsgBox(TerminologyManager._MSG_(TerminologyManager.TextType.Message, "You have no reports on this sheet"), MsgBoxStyle.Exclamation, TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"))
        End If
    End Sub
	
	Private Sub mnuIASave_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIASave.Click
		'check if not in edit mode
		If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' After saving, a visible ad hoc form is made topmost so it stays above the workbook
        ' window.
        SaveReport()

        If (iareporter.TheAdHocForm IsNot Nothing) AndAlso iareporter.TheAdHocForm.Visible Then
            iareporter.TheAdHocForm.TopMost = True
        End If
    End Sub
	
	Private Sub mnuIASaveIPAD_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIASaveIPAD.Click
		Dim strForIPAD As String
        Dim ipadFileName As String
        Dim fileIPAD As System.IO.StreamWriter
        Dim frmSave As SaveFileDialog
        'check if not in edit mode
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The export text is built before the save dialog appears, so it is generated even if the
        ' user then cancels.
        strForIPAD = iareporter.MainReport.saveInfoForIPAD()

        ipadFileName = iareporter.GetActiveWorkbook.Name
        ' The suggested name is the workbook name with its extension replaced. For example,
        ' "Book1.xlsx" becomes "Book1.XDA".
        ipadFileName = System.IO.Path.ChangeExtension(ipadFileName, ".XDA")

        frmSave = New SaveFileDialog
        frmSave.FileName = ipadFileName


        If frmSave.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The writer is flushed and closed right after the single Write. Nothing is written
            ' when the dialog returns anything other than OK.
            fileIPAD = New System.IO.StreamWriter(frmSave.FileName)
            fileIPAD.Write(strForIPAD)
            fileIPAD.Flush()
            fileIPAD.Close()
        End If

        If (iareporter.TheAdHocForm IsNot Nothing) AndAlso iareporter.TheAdHocForm.Visible Then
            iareporter.TheAdHocForm.TopMost = True
        End If
    End Sub
	
	Private Sub mnuIARunLocalReportSet_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIARunLocalReportSet.Click
		'check if not in edit mode
		If iareporter.InEditMode = True Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' After the edit-mode guard, the local report set run is handed over entirely to the
        ' reporter.
        iareporter.RunReport()
    End Sub
	
    Private Sub mnuIARunServerReportSet_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIARunServerReportSet.Click

        ' Sets the wait cursor at once, and mouseNormal at the end restores it whether or not the
        ' server checks pass.
        mouseWait()
        ' Retrieve the report set from the server (IA Portal)
        ' --------------------------------------------------------------------------------------------------------
        Dim theStore As IAStore.IAStore
        Dim today As String


        ' Both named services must pass the check, and AndAlso skips the second check if the first
        ' fails. When either fails, the store is never shown.
        If IACheckServer.IACheckServer.checkServer("IAApplicationLibraryServices") AndAlso _
            IACheckServer.IACheckServer.checkServer("IAWebDeploymentServices") Then
            theStore = New IAStore.IAStore()
            iareporter.TheApplication.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
            ' The current time string is made usable in a name: " PM" is removed and every slash
            ' and colon becomes an underscore. It is then passed to the store as the last argument
            ' of the run-report action.
            today = Date.Now.ToString()

            today = today.Replace(" PM", "")
            today = today.Replace("/", "_")
            today = today.Replace(":", "_")
            ' The store is opened on "Reports" filtered to "*.xls", and Excel's own cursor is held
            ' at wait until it returns.
            theStore.showStore("Reports", "*.xls", TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Please Select Report To Run"), IAStore.eActions.RunReport, today)
            iareporter.TheApplication.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End If

        mouseNormal()

    End Sub
	
	Private Sub mnuIAOpenPortal_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOpenPortal.Click
		Dim fPl As IAReportClasses.frmPortal
		' The portal dialog is created, shown modally and disposed, without an edit-mode guard.
		fPl = New IAReportClasses.frmPortal
		fPl.ShowDialog()
		fPl.Dispose()
	End Sub
	
	Private Sub mnuPersonalise_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAPersonalise.Click
		Dim fP As IAReportClasses.frmPersonalise
		' The personalisation dialog is shown modally and disposed, with no report state checked
		' first.
		fP = New IAReportClasses.frmPersonalise
        fP.ShowDialog()
        fP.Dispose()

    End Sub
	
	Private Sub mnuIAOrganiseLibraries_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOrganiseLibraries.Click
		Dim theStore As IAStore.IAStore
		
		' The store opens in administration mode with an empty folder and tag and an "*.*" filter,
		' so every file type is listed.
		theStore = New IAStore.IAStore
        theStore.showStore("", "*.*", TerminologyManager._MSG_(TerminologyManager.TextType.Caption, "Organize Local and Central Libraries"), IAStore.eActions.Administration, "")
	End Sub
	
	Private Sub mnuIAOrganiseConnections_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOrganiseConnections.Click
		Dim frmConn As IAReportClasses.frmConnectionManager
		frmConn = New IAReportClasses.frmConnectionManager
		' forEdit is set before ShowDialog, so the connection manager opens for editing.
		frmConn.forEdit = True
        frmConn.ShowDialog()
        frmConn.Dispose()
    End Sub
	
	Private Sub mnuIAHelpContents_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAHelpContents.Click
		' Help is shown by the reporter, and no state is checked first.
		iareporter.InvokeHelp()
	End Sub
	
	Private Sub mnuIAHelpAbout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAHelpAbout.Click
		Dim frmH As ValmeVex.Client.UI.HelpAboutForm
        ' The about form receives the product licence flags, the reporter's registry key, HGUID
        ' and the forms collection. Unlike the other dialogs here, it is not disposed after
        ' ShowDialog.
        frmH = New ValmeVex.Client.UI.HelpAboutForm(iareporter.ProductIsFull, iareporter.ProductIsEval, iareporter.ProductInExtendPeriod, ValmeVex.Client.Environment.Registry.ReporterTopRegKey, iareporter.HGUID, iareporter.TheIAForms)
        frmH.ShowDialog()
	End Sub
	
End Class
