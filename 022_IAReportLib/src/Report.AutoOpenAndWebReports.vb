' Handles add-in menu commands and startup setup for an Excel report add-in, sharing state through
' the iareporter object, chiefly TheApplication and MainReport. Several menu handlers refuse to
' act while iareporter is in edit mode, and then open modal forms. The report-options command also
' prompts for the main report's Excel password when one is set. Auto_Open checks licence flags,
' disables menus and command bars for unlicensed installs, and sets list separators and the clsApp
' wrapper. NewWebServicesReport renders a chosen server report, moves its sheets into the active
' workbook, rewrites drill cells as IADRILLRS formulas and defines a name on the first moved
' sheet.
Imports System.Messaging
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports office = Microsoft.Office.Core
Imports Extensibility

Imports IARepServ
Imports IAEngine
Imports IAEngine.IAEngineEnum

Imports ValmeVex.Utility
Imports ValmeVex.Client
Imports ValmeVex.Utility.IOUtility

Imports ValmeVex.Client.UI
Imports ValmeVex.AdomdProxy

Imports IACheckServer.clsIASecurity
Imports IAStore


Imports IAReportClasses

Partial Public NotInheritable Class Report
    Inherits AddInBase
    Implements IDTExtensibility2
    Implements office.IRibbonExtensibility
    Implements office.ICustomTaskPaneConsumer


    'Excel application

    Private Sub mnuIAEditReportOptions_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportOptions.Click
        ' While iareporter is in edit mode, the localized edit message is shown and the options
        ' dialog is never reached.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_, iareporter.EditMessage), _
                            TerminologyManager._MSG_(TerminologyManager.TextType.LABELS_, "Error"), _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim aFrmRepOptions As IAReportClasses.frmReportOptions

        Dim frmOpenFile As IAReportClasses.frmProtection
        ' An empty excelPassword skips the prompt and jumps straight to the options dialog.
        If iareporter.MainReport.excelPassword = "" Then
            'no need to verify password
            GoTo OpenDialog
        End If

        Dim passwordOK As Boolean
        ' Each pass builds a fresh frmProtection. A matching entry leaves the loop, and a wrong
        ' one shows an error and prompts again. A Chr(1) result leaves the handler without opening
        ' the options dialog.
        Do Until passwordOK = True
            frmOpenFile = New IAReportClasses.frmProtection
            frmOpenFile.lblPass.Text = TerminologyManager._MSG_(TerminologyManager.TextType.FORMS_, "Please enter the password")
            frmOpenFile.ShowDialog()
            'verify password
            If frmOpenFile.thePassword = iareporter.MainReport.excelPassword Then
                'password OK
                passwordOK = True
            ElseIf frmOpenFile.thePassword = Chr(1) Then
                passwordOK = True
                Exit Sub
            Else
                MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_, "Invalid password"), _
                                TerminologyManager._MSG_(TerminologyManager.TextType.LABELS_, "Error"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Loop

OpenDialog:
        ' Forms shown with ShowDialog are not disposed when closed, so Dispose is called
        ' explicitly.
        aFrmRepOptions = New IAReportClasses.frmReportOptions
        aFrmRepOptions.ShowDialog()
        aFrmRepOptions.Dispose()
    End Sub

    Private Sub mnuWizard_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuWizard.Click
        Call ShowLayoutWizard()
    End Sub
    Private Sub mnuIANewWebServicesReport_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIANewWebServicesReport.Click
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_, iareporter.EditMessage), _
                            TerminologyManager._MSG_(TerminologyManager.TextType.LABELS_, "Error"), _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Call NewWebServicesReport()
    End Sub
    Private Sub mnuIAHelpRegister_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAHelpRegister.Click
        Dim pageAddress As String
        ' The page address is read from the RegisterPage value under the reporter's HKLM key. An
        ' empty or blank value does nothing; otherwise Process.Start opens it with the shell's
        ' default handler.
        iareporter.fReadValue("HKLM", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "RegisterPage", "", pageAddress)
        pageAddress = pageAddress.Trim
        If pageAddress <> "" Then
            Process.Start(pageAddress)
        End If
    End Sub

#Region "Edit menu"

    Private Sub mnuIAEditReportQueryLinksIAToRSLinks_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditReportQueryLinksIAToRSLinks.Click
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_, iareporter.EditMessage), _
                            TerminologyManager._MSG_(TerminologyManager.TextType.LABELS_, "Error"), _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Follows the same edit-mode guard, then runs the links form modally and disposes it.
        Dim linksFrm As New frmIARSLinks
        linksFrm.ShowDialog()
        linksFrm.Dispose()
    End Sub

    Private Sub mnuIAEditWRSReports_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAEditWRSReports.Click
        Dim frmPage As New frmWRSProperties
        frmPage.ShowDialog()
        frmPage.Dispose()
    End Sub

#End Region

    ' get the slice member referenced by the active cell
    Private Function getSliceMemberFromCell(ByRef thisRep As IAReportClasses.clsSubReport) As IAEngine.IAUserSession.IAMember
        ' Besides the member, this sets the caller's thisRep to the sub-report named in the
        ' formula whenever that report exists. Nothing is returned when the cell can't be read, no
        ' report name is parsed, or the function is neither PAGEVALUE nor DIMENSIONNAME.
        Dim memberName As String, repName As String, dimName As String, funcName As String
        Dim activeCell As Microsoft.Office.Interop.Excel.Range
        Dim sliceMember As IAEngine.IAUserSession.IAMember = Nothing
        Dim theFormula As String

        ' Any exception while reading the active cell or its formula makes the function return
        ' Nothing.
        Try
            activeCell = iareporter.TheApplication.ActiveCell
            theFormula = CStr(activeCell.Formula)
        Catch ex As Exception
            Return Nothing
        End Try

        ' DecomposeFormula splits the formula into report, dimension, member and function names.
        ' For example, report R1, dimension Time and function PAGEVALUE yields MemberSet(0) of
        ' Time on R1's filter axis.
        iareporter.DecomposeFormula(theFormula, repName, dimName, memberName, False, funcName, False, "", "", False)
        If repName <> "" Then
            thisRep = iareporter.MainReport.itemByName(repName)
            If Not thisRep Is Nothing Then
                ' PAGEVALUE and DIMENSIONNAME both return the first member selected for that
                ' dimension on the filter (pages) axis; any other function returns Nothing.
                If funcName = "PAGEVALUE" AndAlso dimName <> "" Then
                    ' This relies on dimName being present in the filter axis's DimSelections and
                    ' having at least one member.
                    sliceMember = thisRep.Command_Renamed.Axes(IAAxisConstants.AXIS_FILTER).DimSelections(dimName).MemberSet(0)
                    getSliceMemberFromCell = sliceMember
                End If
                If funcName = "DIMENSIONNAME" AndAlso dimName <> "" Then
                    sliceMember = thisRep.Command_Renamed.Axes(IAAxisConstants.AXIS_FILTER).DimSelections(dimName).MemberSet(0)
                    getSliceMemberFromCell = sliceMember
                End If
            End If
        End If
        Return sliceMember
    End Function

    ' update toolbar
    Private Sub UpdateToolbaronReportOpen()
        Dim queriesInSheetCount As Integer

        ' Toolbar changes are made only when Application.Version is below 12; on later versions
        ' the sub does nothing.
        If CDbl(iareporter.TheApplication.Version) < 12 Then
            'get dataprovider in current sheet
            queriesInSheetCount = iareporter.QueriesInThisSheet().Count
            ' With no queries on the active sheet, the adhoc form is hidden and both layout
            ' buttons are disabled.
            If queriesInSheetCount = 0 Then
                iareporter.HideAdhocForm()
                iareporter.tbbTheRepLayout.Enabled = False
                iareporter.tbbLayoutWizard.Enabled = False
                Exit Sub
            End If

            iareporter.tbbTheRepLayout.Enabled = True
            iareporter.tbbLayoutWizard.Enabled = True

            ' The buttons are enabled whenever queries exist, but the adhoc form is shown only
            ' when AllConnected is true.
            If iareporter.AllConnected Then
                iareporter.ShowAdhocForm()
            End If
        End If
    End Sub
    Private Sub addAddin()
        Dim xlAI As AddIn
        Dim cnt As Integer
        Dim firstWB As Microsoft.Office.Interop.Excel.Workbook = Nothing
        'create new wb if last is closing
        If iareporter.TheApplication.Workbooks.Count = 0 Then
            firstWB = iareporter.CreateNewWorkbook()
        End If

        Dim xllAddInFound As Boolean = False
        'check if the XLL add-in is activated
        For cnt = 1 To iareporter.TheApplication.AddIns.Count
            xlAI = iareporter.TheApplication.AddIns.Item(cnt)
            Try
                If (xlAI.Name.ToUpper = "IAREPORTER.XLL") Or (xlAI.Title.ToUpper = "VELVIBEX.XLLFUNCTIONS") Then
                    xlAI.Installed = False
                    xlAI.Installed = True
                    xllAddInFound = True
                    Exit For
                End If
            Catch ex As Exception
                ' A failure on one add-in is logged, and the scan continues with the next.
                IAEngine.IAReport.__e("EXCEPTION: Report.addAddin. First re-install", ex)
            End Try
            xlAI = Nothing
        Next
        ' When no match was found, the functions add-in is registered with AddIns.Add. It is then
        ' located by the same title the first scan checks and reloaded with the same Installed
        ' toggle.
        If Not xllAddInFound Then
            Dim installedProduct As String
            iareporter.fReadValue("HKLM", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "InstalledProduct", "", installedProduct)
            If (Not installedProduct.EndsWith("\")) Then installedProduct += "\"
            Try
                iareporter.TheApplication.AddIns.Add("VelviBex.XLLFunctions", True)
                For cnt = 1 To iareporter.TheApplication.AddIns.Count
                    xlAI = iareporter.TheApplication.AddIns.Item(cnt)
                    If xlAI.Title.ToUpper = "VELVIBEX.XLLFUNCTIONS" Then
                        xlAI.Installed = False
                        xlAI.Installed = True
                        GoTo finishE
                    End If
                    xlAI = Nothing
                Next
            Catch ex As Exception
                ' An exception in the registration step is logged, and control still falls through
                ' to finishE.
                IAEngine.IAReport.__e("EXCEPTION: Report.addAddin. Re-install after registering XL AddIn", ex)
            End Try
        End If
finishE:
        If Not iareporter.onServer AndAlso Not firstWB Is Nothing Then
            firstWB.Close()
        End If

        ' Forces a collection so the COM wrappers set to Nothing in the loops above can be
        ' released.
        GC.Collect()
    End Sub

    Private Sub Auto_Open()
        Dim i As Integer

        Dim theEval As New IAReportClasses.IAEvaluation

        ' The licence flags are tested right after this call, so it must run first.
        theEval.getLicenseInfo()

        ' When the product is neither full nor eval, every tagged item in both menu lists is
        ' disabled. The top menu, Help and About are then re-enabled; that order matters, because
        ' the loops would otherwise switch them off.
        If iareporter.ProductIsFull = False And iareporter.ProductIsEval = False Then
            'if not registered disable all menus but the main, Help and About menus
            For i = 0 To iareporter.MenuItems.Count - 1
                iareporter.SetMenu(CStr(iareporter.MenuItems(i).tag), False)
            Next i
            For i = 0 To iareporter.popupMenuItems.Count - 1
                iareporter.SetMenu(CStr(iareporter.popupMenuItems(i).tag), False)
            Next i
            iareporter.DisabledMenus = True

            iareporter.SetMenu("mnuIA", True)
            iareporter.SetMenu("mnuIAHelp", True)
            iareporter.SetMenu("mnuIAHelpAbout", True)


            ' Each command bar is disabled in its own Try, so a missing bar does not stop the
            ' others.
            Try
                iareporter.TheApplication.CommandBars("BridaTix").Enabled = False
            Catch
            End Try

            Try
                iareporter.TheApplication.CommandBars("BridaTix Pages").Enabled = False
            Catch
            End Try

            Try
                iareporter.TheApplication.CommandBars("BridaTix Rows and Columns").Enabled = False
            Catch
            End Try

        End If

        'check list separator
        iareporter.ListSeperator1 = iareporter.ListSeperator
        iareporter.RealListSeperator = iareporter.ListSeperator1
        If Val(iareporter.TheApplication.Version) >= 11 Then
            iareporter.ListSeperator1 = ","
        End If
        ' Only indexes 1 and 2 of reportTypesDesc are filled here.
        iareporter.reportTypesDesc(1) = "Variable Rows & Columns Report"
        iareporter.reportTypesDesc(2) = "Fixed Rows & Columns Report"

        ' clsApp is created last and bound to the same Excel application object.
        iareporter.TheApp = New IAReportClasses.clsApp

        iareporter.TheApp.XlApp = iareporter.TheApplication

    End Sub


    Private Sub deleteQueryFromHSheet(ByVal qName As String)
        ' delete the query's column
        Dim hWS As Object
        Dim i As Integer

        ' Row 1 of the connection sheet is read as query names. Only columns 1 to 50 are compared
        ' by displayed text, and the first match's whole column is deleted; no match leaves the
        ' sheet unchanged.
        hWS = iareporter.GetConnectionSheet()

        For i = 1 To 50
            If hWS.Cells(1, i).text = qName Then
                hWS.Columns(i).delete()
                Exit For
            End If
        Next i

    End Sub
    Public Sub unhandledError(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        ' The screen is restored before the web check, so web calls also get it back but never see
        ' the crash dialog.
        screenOn()
        If iareporter.CalledFromWeb Then
            Exit Sub
        End If
        Dim theCrashDialog As New frmCrash()
        ' The dialog receives the exception's message and stack trace.
        theCrashDialog.message = e.Exception.Message
        theCrashDialog.stack = e.Exception.StackTrace
        theCrashDialog.ShowDialog()
    End Sub

    Private Sub NewWebServicesReport()
        ' A workbook is created first so the moved sheets have an active workbook to land in.
        If iareporter.GetActiveWorkbook() Is Nothing Then
            iareporter.CreateNewWorkbook()
        End If

        Dim theWB As Microsoft.Office.Interop.Excel.Workbook
        Dim wrsReport As IAReportClasses.clsWRSReport
        Dim col As Integer
        Dim firstSheetName As String
        Dim drillCells As ArrayList
        Dim lastSheet As String
        Dim renderedFile As String
        Dim idx As Integer
        Dim cellInfo() As Object
        Dim param2 As String
        Dim param1 As String
        Dim row As Integer
        Dim sheetName As Object
        Dim targetSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim renderedWB As Microsoft.Office.Interop.Excel.Workbook
        Dim repServ As New IARepServ.IARepServ
        ' The user picks a report in this directory dialog; when theFilename stays empty, the
        ' method does nothing.
        repServ.showDirectory(True)
        System.Windows.Forms.Application.DoEvents()
        Dim theSheet As Object
        Dim sheetNm As String
        ' The rendered sheets' names and the names they take in the workbook (a clash gets " (2)").
        Dim movedNames As New System.Collections.Generic.Dictionary(Of String, String)

        If repServ.theFilename <> "" Then
            screenOff()
            ' MainReport is created on demand when none exists.
            If iareporter.MainReport Is Nothing Then
                iareporter.MainReport = New IAReportClasses.clsMainReport
            End If
            wrsReport = New IAReportClasses.clsWRSReport
            ' The generated name is used both for the workbook defined name and as the first
            ' IADRILLRS argument.
            wrsReport.name = iareporter.MainReport.getNextWRSName()
            wrsReport.serverFilename = repServ.theFilename
            wrsReport.serverURL = repServ.theURL
            iareporter.MainReport.WRSReports.Add(wrsReport)
            wrsReport.theRS.Report = repServ.theFilename
            wrsReport.theRS.Url = repServ.theURL
            ' An empty path from render takes the failure branch below.
            renderedFile = wrsReport.render("", "", drillCells)

            If renderedFile <> "" Then
                theWB = iareporter.GetActiveWorkbook()
                ' Marking the workbook unsaved makes Excel offer to save the added sheets.
                theWB.Saved = False
                renderedWB = iareporter.TheApplication.Workbooks.Open(renderedFile)
                firstSheetName = ""
                'move the rendered sheets into the active workbook
                For Each theSheet In renderedWB.Worksheets
                    Try
                        ' Each used cell's formula is written back onto itself; errors here are
                        ' ignored.
                        theSheet.UsedRange.Formula = theSheet.UsedRange.Formula
                    Catch
                    End Try
                    sheetNm = CStr(theSheet.Name)
                    theSheet.Move(After:=theWB.Sheets(theWB.Sheets.Count))
                    ' Move can rename a sheet that clashes with an existing one, for example
                    ' "Sheet1" to "Sheet1 (2)". movedNames maps the rendered name to the workbook
                    ' name so drill cells can find their sheet.
                    movedNames(sheetNm) = CStr(theSheet.Name)
                    sheetNm = CStr(theSheet.Name)
                    If firstSheetName = "" Then
                        ' Excel sheet names are limited to 31 characters.
                        If sheetNm.Length > 31 Then
                            sheetNm = sheetNm.Substring(0, 31)
                        End If
                        firstSheetName = sheetNm
                    End If
                Next
                theWB.Activate()

                'replace the drill cells with drill formulas
                If drillCells IsNot Nothing Then
                    lastSheet = ""
                    For idx = 0 To drillCells.Count - 1
                        cellInfo = CType(drillCells(idx), Object())
                        row = CInt(cellInfo(0) + 1)
                        col = CInt(cellInfo(1) + 1)
                        sheetName = cellInfo(2)
                        param1 = CStr(cellInfo(3))
                        param2 = CStr(cellInfo(4))
                        ' An empty sheet name means the active sheet. Otherwise the sheet is
                        ' looked up only when its name differs from the previous entry, so
                        ' consecutive entries reuse targetSheet.
                        If sheetName = "" Then
                            targetSheet = CType(iareporter.TheApplication.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
                        ElseIf lastSheet <> sheetName Then
                            targetSheet = CType(iareporter.TheApplication.Sheets(movedNames(CStr(sheetName))), Microsoft.Office.Interop.Excel.Worksheet)
                        End If
                        ' The hyperlink is removed, and the cell's displayed text plus both
                        ' parameters become string arguments with embedded quotes doubled. For
                        ' example, Ab"c becomes "Ab""c", giving
                        ' =IADRILLRS("name","Ab""c","p1","p2").
                        targetSheet.Cells(row, col).hyperlinks.delete()
                        targetSheet.Cells(row, col).formula = "=IADRILLRS(""" & wrsReport.name & """" & "," & """" + Microsoft.VisualBasic.Strings.Replace(CStr(targetSheet.Cells(row, col).text), """", """""") + Chr(34) + "," + Chr(34) + Microsoft.VisualBasic.Strings.Replace(param1, """", """""") + Chr(34) + "," + Chr(34) + Microsoft.VisualBasic.Strings.Replace(param2, """", """""") + Chr(34) + ")"
                        lastSheet = CStr(sheetName)
                    Next
                End If

                ' The name is deleted before it is created, pointing at A1 of the first moved
                ' sheet.
                iareporter.DeleteWRSName(wrsReport.name)
                iareporter.CreateWRSName(wrsReport.name, firstSheetName, theWB.Sheets(firstSheetName).cells(1, 1))
                Try
                    ' The rendered workbook is closed before its file is deleted, since Windows
                    ' won't delete a file Excel still holds open; close errors are ignored.
                    renderedWB.Close()
                Catch
                End Try
                System.IO.File.Delete(renderedFile)
                wrsReport.createParamToolbar()
                theWB.Sheets(firstSheetName).activate()
            Else
                ' When rendering fails, the report stays in WRSReports and gets a blank new sheet,
                ' a defined name and a toolbar before the error is shown.
                theWB = iareporter.GetActiveWorkbook()
                theWB.Saved = False
                theSheet = theWB.Sheets.Add()
                iareporter.DeleteWRSName(wrsReport.name)
                iareporter.CreateWRSName(wrsReport.name, CStr(theSheet.Name), theWB.Sheets(theSheet.Name).cells(1, 1))
                wrsReport.createParamToolbar()
                theWB.Sheets(theSheet.Name).activate()
                ' The screen is restored before the message box so the user can see it.
                screenOn()
                MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_, "Unable to render report"), _
                                TerminologyManager._MSG_(TerminologyManager.TextType.LABELS_, "Error"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' On success, screen updating and the default cursor are restored after all sheet work
            ' is done.
            screenOn()
            iareporter.TheApplication.Cursor = XlMousePointer.xlDefault
        End If
    End Sub

End Class
