' Opens report workbooks from a local file or from a central file server, and saves the active
' workbook back to either place. It also seeds per-user registry defaults, pages a sub-report
' through its rows or columns, checks the license through an assembly loaded by reflection, and
' supplies the Excel ribbon XML and callbacks. NewReport dispatches ribbon clicks by control Id to
' the open, save and connect routines and calls ReportDeletedorAdded in a Finally block. Opening
' and saving share the per-user FileRoot registry value as the folder for temporary copies of
' server files; checkRegKeys fills it in when it is blank. ribbonbuttonsstate is set by
' ribbonLoaded, and until then isPagingByRow falls back to tbbRowColWhat.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection
Imports IAService
Imports ValmeVex.Utility
Imports ValmeVex.AdomdProxy

Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase



    ''' <summary>
    ''' Lets the user pick a report in the store dialog, then opens it in Excel: local files are
    ''' opened in place, and server files are first copied into FileRoot\Temp\.
    ''' </summary>
    Private Sub OpenIAReportQuery()

        ' Opening is refused while the reporter is in edit mode; only the edit message is shown.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else


            Try
                Dim store As New IAStore.IAStore
                store.showStore("Reports", "*.xls", TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Please Select Report To Open"), 5, "")

                ' An empty selectedFile after the dialog means nothing was chosen, so nothing
                ' happens.
                If Not store.selectedFile = "" Then
                    If store.selectedLocal Then
                        ' Events are off during Workbooks.Open so workbook event handlers do not
                        ' fire while the file loads, and they are turned back on straight after.
                        iareporter.TheApplication.EnableEvents = False
                        Try
                            Dim theWorkbook As Microsoft.Office.Interop.Excel.Workbook = iareporter.TheApplication.Workbooks.Open(store.selectedFile)
                            iareporter.TheApplication.EnableEvents = True

                            ' Excel does not run Auto_Open macros for a workbook opened through
                            ' automation, so they are run explicitly here before the reporter
                            ' takes the workbook.
                            theWorkbook.RunAutoMacros(Microsoft.Office.Interop.Excel.XlRunAutoMacro.xlAutoOpen)

                            ' The workbook is handed to the reporter before LoadCyclesOnly runs,
                            ' in the same order for the local and the server branch.
                            iareporter.OpenWorkbook(theWorkbook)

                            iareporter.LoadCyclesOnly()
                        Catch ex As Exception
                            ' Events must be switched back on even when opening fails, or Excel
                            ' stays without events for the rest of the session. The failure is
                            ' traced and shown to the user.
                            iareporter.TheApplication.EnableEvents = True
                            Trace.WriteLine(ex.Message)
                            MessageBox.Show(ex.Message, "Sage 200 BI")
                        End Try
                    Else
                        ' The server branch builds the temp folder from FileRoot. For example,
                        ' FileRoot "D:\Lib" becomes "D:\Lib\Temp\", and "D:\Lib\" gives the same
                        ' result because a backslash is added only when it is missing.
                        Dim reportLocation As String
                        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "FileRoot", "", reportLocation)
                        If Not reportLocation.EndsWith("\") Then
                            reportLocation = reportLocation & "\"
                        End If
                        reportLocation = reportLocation & "Temp\"
                        If Not Directory.Exists(reportLocation) Then
                            Try
                                ' A failure to create the folder is ignored here; if the folder is
                                ' still missing, the copy below throws and the outer Catch reports
                                ' it.
                                Directory.CreateDirectory(reportLocation)
                            Catch noFolderException As Exception

                            End Try
                        End If

                        Dim file As String

                        ' Keeps only the part after the last backslash: "\\srv\Reports\Sales.xls"
                        ' gives "Sales.xls". A path with no backslash gives LastIndexOf -1, so the
                        ' whole string is kept.
                        file = store.selectedFile.Substring(store.selectedFile.LastIndexOf("\") + 1)

                        IAEngineServer.IACentralFiles.CopyFromServer(store.selectedFile, reportLocation & file)
                        iareporter.TheApplication.EnableEvents = False

                        ' The local copy is opened read-only, so edits reach the server only
                        ' through SaveReport.
                        Dim theWorkbook As Microsoft.Office.Interop.Excel.Workbook = iareporter.TheApplication.Workbooks.Open(reportLocation & file, ReadOnly:=True)
                        iareporter.TheApplication.EnableEvents = True


                        theWorkbook.RunAutoMacros(Microsoft.Office.Interop.Excel.XlRunAutoMacro.xlAutoOpen)

                        iareporter.OpenWorkbook(theWorkbook)

                        iareporter.LoadCyclesOnly()
                    End If
                End If

            Catch e As Exception
                ' This catch also covers the server branch, which has no inner Try, so events are
                ' re-enabled here if opening fails after they were switched off.
                MessageBox.Show(e.Message, "Sage 200 BI")
                iareporter.TheApplication.EnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the active workbook, either with SaveAs to a local path or as a temporary copy that is
    ''' uploaded to the server. Nothing happens if there is no active workbook or the dialog returns
    ''' no file.
    ''' </summary>
    Private Sub SaveReport()

        Dim location As String

        Dim filename As String = String.Empty

        Dim connectionSheet As Object
        Dim tempfilename As String
        Dim store As IAStore.IAStore
        Dim activeBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

        ' FileRoot is the folder where the temporary copy for a server save is written.
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "FileRoot", "", location)
        If Not location.EndsWith("\") Then
            location = location & "\"
        End If

        activeBook = iareporter.GetActiveWorkbook()
        If activeBook IsNot Nothing Then
            filename = iareporter.GetActiveWorkbook().Name
            ' The suffix check is case-insensitive through ToUpper: "Book1" becomes "Book1.xls",
            ' while "Sales.XLS" is left unchanged.
            If Not filename.ToUpper.EndsWith(".XLS") Then
                filename = filename & ".xls"
            End If

            store = New IAStore.IAStore
            ' The adjusted name is passed to the dialog as its default file name.
            store.showStore("Reports", "*.xls", TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Save Report"), 6, filename)
            If Not store.selectedFile = "" Then
                If store.selectedLocal Then
                    Try
                        ' SaveAs rebinds the open workbook to the chosen path, so later saves go
                        ' to that file.
                        iareporter.GetActiveWorkbook().SaveAs(store.selectedFile)
                    Catch e As Exception
                        ' A failed local save is shown to the user and selectedFile is cleared.
                        store.selectedFile = String.Empty
                        MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, e.Message), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                Else
                    ' A GUID file name keeps the temporary copy from clashing with any report
                    ' already in FileRoot.
                    tempfilename = location & Guid.NewGuid.ToString & ".xls"
                    If Not iareporter.MainReport Is Nothing Then
                        ' When a main report exists, its state is written to the connection sheet
                        ' first, so the copy sent to the server carries it.
                        connectionSheet = iareporter.GetConnectionSheet(Nothing)
                        iareporter.MainReport.saveInfo(connectionSheet, False)
                    End If
                    ' SaveCopyAs writes the file without changing the open workbook's name or
                    ' path.
                    iareporter.GetActiveWorkbook().SaveCopyAs(tempfilename)
                    ' If the server file already exists, the upload only happens when the user
                    ' answers Yes; on No the temporary file is still deleted below.
                    If IAEngineServer.IACentralFiles.FileExists(store.selectedFile) Then
                        If MessageBox.Show(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, "Overwrite {0}?"), store.selectedFile), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Overwrite"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            IAEngineServer.IACentralFiles.CopyToServer(tempfilename, store.selectedFile)
                        End If

                    Else
                        IAEngineServer.IACentralFiles.CopyToServer(tempfilename, store.selectedFile)
                    End If
                    File.Delete(tempfilename)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills in per-user registry settings. The Help path is copied from the machine key when the
    ''' user value is blank, and a blank FileRoot is treated as a first run that seeds every default
    ''' below.
    ''' </summary>
    Private Sub checkRegKeys()
        Dim location As String
        Dim lastLoc As String
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Help", "", location)
        location = location.Trim

        ' The Help value is trimmed before this blank check; FileRoot below is not trimmed.
        If location = "" Then
            iareporter.fReadValue("HKLM", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Help", "", location)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Help", location)
        End If

        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "FileRoot", "", location)
        If location = "" Then
            ' The library root goes under My Documents: "D:\Docs" becomes "D:\Docs\IALibrary\".
            ' The trailing backslash matters because the code appends "Config" to this path
            ' directly.
            location = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            If location.EndsWith("\") Then
                location = location & "IALibrary\"
            Else
                location = location & "\IALibrary\"
            End If

            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "FileRoot", location)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "allowCopy", False)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "AutoFit", True)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "drillDown", True)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "LastCubFile", "")
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "LastLocation", "SERVER")
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "LastServer", "localHost")
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "numServers", 1)

            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Menus", ValmeVex.Branding.BrandingManager.menus)

            ' outputDir points at the Reports subfolder and, unlike FileRoot, has no trailing
            ' backslash.
            lastLoc = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            If lastLoc.EndsWith("\") Then
                lastLoc = lastLoc & "IALibrary\Reports"
            Else
                lastLoc = lastLoc & "\IALibrary\Reports"
            End If
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "outputDir", lastLoc)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "LastProvider", Utilities.MSAdomdClientProvider)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "querySizeDontShow", False)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "querySizeWarn", 0)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "recipCount", 0)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "redraw", True)
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "server1", "localHost")
            iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "NewFormStyle", "TRUE")

            ' The folders are created only on this first-run path and only when not running on a
            ' server; Config is created inside the new library root.
            If Not Directory.Exists(location) Then
                If Not iareporter.onServer Then
                    Directory.CreateDirectory(location)
                    location = location & "Config"
                    If Not Directory.Exists(location) Then
                        Directory.CreateDirectory(location)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when either the ribbon state says to page by row or the row/column combo has
    ''' index 1 selected. Or evaluates both sides, and each side is guarded by its own IsNot Nothing
    ''' check.
    ''' </summary>
    Private Function isPagingByRow() As Boolean
        isPagingByRow = False
        If (ribbonbuttonsstate IsNot Nothing AndAlso _
            ribbonbuttonsstate.PagingByRow) Or _
            (tbbRowColWhat IsNot Nothing AndAlso _
            tbbRowColWhat.ListIndex = 1) Then
            isPagingByRow = True
        End If
    End Function

    ''' <summary>
    ''' Pages the sub-report under the active cell in the given direction, then clears and redraws
    ''' it with screen updating off.
    ''' </summary>
    Private Sub moveSubSet(ByVal direction As eSubSetActions)
        'get the selection
        'find report object 
        If Not iareporter.MainReport Is Nothing Then
            ' An empty name means the active cell is not inside any sub-report, so nothing is
            ' done.
            Dim reportName As String = iareporter.GetReportAtCell(Nothing)
            If reportName <> "" Then
                Dim sub1 As IAReportClasses.clsSubReport
                sub1 = iareporter.MainReport.get_itemByName(reportName)
                Dim ok As Boolean = False
                Me.screenOff()
                Try
                    ' SUB_TOP resets both axes, but only when at least one of them has earlier
                    ' pages; otherwise nothing is redrawn.
                    If direction = eSubSetActions.SUB_TOP Then
                        If sub1.Command_Renamed.PreviousRows Or sub1.Command_Renamed.PreviousColumns Then
                            sub1.Command_Renamed.ResetToStartRow()
                            sub1.Command_Renamed.ResetToStartColumn()
                            ok = True
                        End If
                    ElseIf Me.isPagingByRow() Then
                        Select Case direction
                            Case eSubSetActions.SUB_FIRST
                                If sub1.Command_Renamed.PreviousRows Then
                                    sub1.Command_Renamed.ResetToStartRow()
                                    ok = True
                                End If
                            Case eSubSetActions.SUB_NEXT
                                ' SUB_NEXT always counts as a move; no check is made here that a
                                ' further page exists.
                                sub1.Command_Renamed.AdvanceRows()
                                ok = True
                            Case eSubSetActions.SUB_PREVIOUS
                                If sub1.Command_Renamed.PreviousRows Then
                                    sub1.Command_Renamed.BackStepRows()
                                    ok = True
                                End If
                        End Select
                    Else
                        Select Case direction
                            Case eSubSetActions.SUB_FIRST
                                If sub1.Command_Renamed.PreviousColumns Then
                                    sub1.Command_Renamed.ResetToStartColumn()
                                    ok = True
                                End If
                            Case eSubSetActions.SUB_NEXT
                                sub1.Command_Renamed.AdvanceColumns()
                                ok = True
                            Case eSubSetActions.SUB_PREVIOUS
                                If sub1.Command_Renamed.PreviousColumns Then
                                    sub1.Command_Renamed.BackStepColumns()
                                    ok = True
                                End If
                        End Select
                    End If

                    ' The range is cleared before drawing so cells from the previous page do not
                    ' remain. The redraw only happens when a move took place.
                    If ok Then
                        sub1.clearRange(False)
                        sub1.drawReport(False)
                        ' The ribbon page update is only called when the application version
                        ' number is 12 or higher.
                        If iareporter.TheApplication.Version >= 12 Then
                            UpdateRibbonPageMoved(sub1)
                        End If
                    End If
                Finally
                    ' Screen updating is restored in Finally, even when paging or drawing throws.
                    Me.screenOn()
                End Try
            End If
        End If
    End Sub


#Region "Xl2007 fixes "
    ''' <summary>
    ''' screenOff and screenOn are used as a pair, with screenOn placed in a Finally block so Excel
    ''' never stays frozen.
    ''' </summary>
    Private Sub screenOff()
        iareporter.TheApplication.ScreenUpdating = False

    End Sub
    Private Sub screenOn()
        iareporter.TheApplication.ScreenUpdating = True

    End Sub
    ''' <summary>
    ''' Sets the Excel cursor back to normal; mouseWait below sets the wait cursor.
    ''' </summary>
    Private Sub mouseNormal()
        iareporter.TheApplication.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
    End Sub
    Private Sub mouseWait()
        iareporter.TheApplication.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only if each step succeeds in order: reading the registry path, loading the
    ''' assembly, matching its public key, loading the native library, and running the static
    ''' CheckLicense method without an exception. Every failure shows a message and returns False.
    ''' </summary>
    Private Function CheckLicense() As Boolean
        Dim licenseAssemblyPath As String = String.Empty
        Const licenseTypeName As String = "ValmeVex.License.License"
        Dim asm As Assembly = Nothing
        Dim licensed As Boolean = False
        Try
            ' A return value of 0 from fReadValue is treated as a successful read; any other value
            ' shows the generic license message.
            If iareporter.fReadValue("HKLM", IAServiceCore.IAService.OurKey, "LicenseAssembly", "", licenseAssemblyPath) = 0 Then

                If String.IsNullOrEmpty(licenseAssemblyPath) Then
                    MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, "Unable to find license details from registry."), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                Try
                    asm = Assembly.LoadFrom(licenseAssemblyPath)
                Catch ex As Exception
                    MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, String.Format("Unable to load assembly [{0}].", licenseAssemblyPath)), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End Try

                If asm IsNot Nothing Then
                    ' The key check and LoadSvnfil throw on failure; the general Catch below shows
                    ' their message and leaves licensed False.
                    CheckLicenseAssemblyKey(asm)
                    'load svnfil32.dll
                    LoadSvnfil()
                    Dim licType As Type = asm.GetType(licenseTypeName)
                    ' The lookup asks for a public static CheckLicense method with no parameters,
                    ' so an overload that takes arguments does not match.
                    Dim checkMethod As MethodInfo = licType.GetMethod("CheckLicense", BindingFlags.Public Or BindingFlags.Static, Nothing, New Type() {}, Nothing)
                    ' The license method reports failure by throwing. Invoke wraps that exception
                    ' in a TargetInvocationException, so the matching Catch shows the inner
                    ' message.
                    checkMethod.Invoke(Nothing, New Object() {})
                    licensed = True
                Else
                    MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, "Unable to find license details."), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, "Unable to find license details."), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As TargetInvocationException
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, ex.InnerException.Message), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            licensed = False
        Catch ex As Exception
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, ex.Message), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            licensed = False
        End Try

        Return licensed
    End Function

    ''' <summary>
    ''' Checks that the loaded assembly carries the same public key as the embedded resource. A
    ''' missing key, a different length or any differing byte all throw the same FormatException.
    ''' </summary>
    Private Sub CheckLicenseAssemblyKey(ByVal licenseAssembly As Assembly)
        Dim keyName() As Byte = licenseAssembly.GetName.GetPublicKey()
        Dim signatureName() As Byte = My.Resources.ReportResources.CyraliaBIPublicKey

        If keyName Is Nothing Then
            Throw New FormatException("Unable to find license details as the assembly 'ValmeVex.License.dll' has an invalid format.")
        End If

        ' Checking the lengths first keeps the loop index inside keyName as well as signatureName.
        If keyName.Length <> signatureName.Length Then
            Throw New FormatException("Unable to find license details as the assembly 'ValmeVex.License.dll' has an invalid format.")
        End If

        For i As Integer = 0 To signatureName.Length - 1
            If signatureName(i) <> keyName(i) Then
                Throw New FormatException("Unable to find license details as the assembly 'ValmeVex.License.dll' has an invalid format.")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Loads a native library from a folder read from the machine registry. If that registry read
    ''' fails, nothing is loaded and no error is raised.
    ''' </summary>
    Private Sub LoadSvnfil()
        Dim path As String = String.Empty
        If iareporter.fReadValue("HKLM", "SOFTWARE\Sage\MMS", "ClientInstallLocation", "", path) = 0 Then
            Dim pathToDll As String = String.Format("{0}\\SvnFil32.dll", path)
            ' A flags value of 0 loads the library into the process in the standard way. A zero
            ' handle means the load failed, and this becomes a DllNotFoundException that
            ' CheckLicense shows to the user.
            Dim handle As IntPtr = LoadLibraryEx(pathToDll, IntPtr.Zero, 0)
            If handle = IntPtr.Zero Then
                Throw New DllNotFoundException("Unable to load SvnFil32.dll.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Retrieves the Custom XML part that contains the RibbonX customizations
    ''' </summary>
    ''' <param name="RibbonID">The identifier of the ribbon. Not important - ignore it</param>
    ''' <returns>A full Custom UI XML definition</returns>
    ''' <remarks></remarks>
    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI

        ' When menus are hidden, the basic ribbon is used; otherwise the branding flag chooses
        ' between the two full ribbon definitions.
        If Not iareporter.ShowMenus Then
            GetCustomUI = GetResourceXML("IAReportLib.BasicMIDENIARibbon.xml")
        Else
            Dim resourceName As String
            If brandingIsCyralia Then
                resourceName = "IAReportLib.S200Ribbon.xml"
            Else
                resourceName = "IAReportLib.MIDENIARibbon.xml"
            End If
            GetCustomUI = GetResourceXML(resourceName)
        End If

    End Function


    'Utility
    ''' <summary>
    ''' Loads the XML Resource file into a string
    ''' </summary>
    ''' <param name="resourceName">The name of the resource to load</param>
    ''' <returns>The string containing the xml resource</returns>
    ''' <remarks></remarks>
    Public Function GetResourceXML(ByVal resourceName As String) As String
        ' Resources are read from this executing assembly, so the name must match the embedded
        ' resource name including its namespace prefix.
        Dim xmlResources As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' GetManifestResourceStream returns Nothing for an unknown name, and the StreamReader
        ' constructor then throws an ArgumentNullException.
        Dim xmlStream As System.IO.StreamReader = New System.IO.StreamReader(xmlResources.GetManifestResourceStream(resourceName))
        With xmlStream
            GetResourceXML = .ReadToEnd()
            .Close()
        End With
    End Function

    ''' <summary>
    ''' Stores the ribbon when first loaded
    ''' </summary>
    ''' <param name="ribbon">The IRibbonUI passed by Excel</param>
    ''' <remarks>Sub is called directly from Excel using the onLoad callback</remarks>
    Public Sub ribbonLoaded(ByVal ribbon As Microsoft.Office.Core.IRibbonUI)
        'Save a reference to the ribbon for InvalidateControl
        MIDENIARibbon = ribbon
        'and to the Reporter
        iareporter.MIDENIARibbon = ribbon
        ' The ribbon properties object from UniqueInstance is kept here so isPagingByRow can read
        ' PagingByRow from it.
        ribbonbuttonsstate = IAReportClasses.IARibbonProperties.UniqueInstance()
    End Sub

    ''' <summary>
    ''' Fires when the Ribbon is first loaded by Excel or enabled by the user
    ''' </summary>
    ''' <param name="CTPFactoryInst">A CTPFactory automatically passed by Excel</param>
    ''' <remarks></remarks>
    Public Sub CTPFactoryAvailable(ByVal CTPFactoryInst As Microsoft.Office.Core.ICTPFactory) Implements Microsoft.Office.Core.ICustomTaskPaneConsumer.CTPFactoryAvailable
        ' The task pane factory is passed straight to the reporter, which builds the layout pane
        ' with it.
        iareporter.CreateLayoutPane(CTPFactoryInst)
    End Sub

    ''' <summary>
    ''' Ribbon callback that routes menu clicks by control Id. It is refused in edit mode; otherwise
    ''' any exception is shown and ReportDeletedorAdded runs after every handled click, including
    ''' Ids that match no case.
    ''' </summary>
    Public Sub NewReport(ByVal control As Microsoft.Office.Core.IRibbonControl)
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Message, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.e_S_Title, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Try
                Select Case control.Id
                    ' The new-report and static-report items differ only in the Boolean passed to
                    ' PIAConnect.
                    Case Is = "mnuNewRep"
                        iareporter.PIAConnect(False)
                    Case Is = "mnuStaticRep"
                        iareporter.PIAConnect(True)
                    Case "mnuRepServRep"
                        NewWebServicesReport()
                    ' Saving the whole report and saving a sub-report both go to the same
                    ' SaveReport routine.
                    Case Is = "mnuSave"
                        SaveReport()
                    Case Is = "mnuSaveSub"
                        SaveReport()
                    Case Is = "mnuOpenRep"
                        OpenIAReportQuery()
                    Case Is = "mnuOpenPortal"
                        mnuIAOpenPortal_Click(Nothing, False)

                    ' These Ids are forwarded unchanged, so ShowReportForm decides which form to
                    ' open from the Id.
                    Case "mnuSaveReportView", "mnuQueryOptions", "mnuSaveReportConnection", "mnuBreakLink", "mnuChangeRepConnection"
                        iareporter.ShowReportForm(control.Id)

                End Select

            Catch ex As Exception

                ShowGenericErrorMessage(ex)

            Finally
                ' Runs in Finally, so it runs after both successful and failed actions.
                ReportDeletedorAdded()

            End Try
        End If
    End Sub
End Class
