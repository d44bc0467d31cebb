' Handles the Excel add-in's connect and disconnect lifecycle and restores saved toolbar layouts.
' OnConnection builds the shared iareporter object and runs a fixed sequence, aborting through
' iareporter.ShutDown when a check fails. The sequence checks the licence, detects embedded mode
' from a private message queue, starts the engine under en-US culture, checks for OLAP providers,
' syncs the registry version, rebuilds menus, verifies the user library folder, shows the start
' screen and opens the active workbook. OnDisconnection reads the OldCulture and TheApplication
' values that OnConnection stored, so it undoes that setup. loadTBDetails applies a command bar's
' stored position and size from the registry's Toolbars subkey.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports System
Imports System.Type ' use System's type
Imports System.Messaging
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Globalization
Imports System.Security.Principal

Imports Extensibility

Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Imports IA35Compatibility.Compatibility
Imports IAEngine
Imports IAReportClasses
Imports IAForms
Imports IAService
Imports DrameVo

Imports ValmeVex.Utility
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Collections
Imports ValmeVex.Branding
Imports ValmeVex.Client
Imports ValmeVex.Client.AddIns
Imports Office = Microsoft.Office.Core
Imports System.Drawing
Imports IARepServ
#End Region

Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase
    Implements Extensibility.IDTExtensibility2
    Implements IRibbonExtensibility
    Implements ICustomTaskPaneConsumer

#Region "Com Visable methods"
    ''' <summary>
    ''' Each abort path calls iareporter.ShutDown. The early Returns skip the XlApp assignment at
    ''' the end of the method, but the desktop branch of the outer Catch falls through to it.
    ''' </summary>
    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        IALog.Debug("MESAGE: (OnConnection): Beginning XL AddOn Initialization")

        iareporter = New IAReportClasses.IAReporterClass

        ' Application is a late-bound Object, so visible is resolved at run time. A hidden Excel
        ' window marks the add-in as called from the web.
        iareporter.CalledFromWeb = (Not Application.visible)

        brandingIsCyralia = BrandingManager.IAProductName = "ValmeVex For Sage 200"

        ' The licence is checked before the queue, engine or menus are touched, so a failed check
        ' leaves none of them set up.
        If Not CheckLicense() Then
            ' abort
            iareporter.ShutDown()
            Return
        End If

        Dim folderRoot As String

        Dim ok As Boolean

        Dim folderName As String

        Dim path As String

        Dim qTools As MessageQueue

        Dim sMsg As StringBuilder

        Dim olapSource As IAEngine.IASource
        Dim msg As String

        Dim outputDir As String
        Dim wb As Workbook

        Dim frmCrash As IAReportClasses.frmCrash
        Dim testFile As System.IO.FileStream
        Dim useVisualStyles As Boolean

        ' Visual styles have to be enabled before any form is created, so this runs ahead of the
        ' start form and the crash dialog.
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "EnableVisualStyles", True, useVisualStyles)
        If useVisualStyles = True Then
            System.Windows.Forms.Application.EnableVisualStyles()
        End If

        IADebug.WriteLine("IAReporter/OnConnection, Excel Addin OnConnection Starting")
        ValmeVex.Client.AddIns.RegisterAddIn(Me)

        ' A local private queue is used as a signal: a waiting message means this Excel instance
        ' is embedded.
        path = ".\Private$\ValmeVexExcel"

        Try

            If MessageQueue.Exists(path) Then

                ' get queue
                qTools = New MessageQueue(path)
                qTools.Formatter = New BinaryMessageFormatter
                ' set permissions so that everyone can read and write
                Try
                    ' A failure to set the access list is swallowed so that missing rights do not
                    ' stop startup.
                    qTools.SetPermissions("Everyone", MessageQueueAccessRights.WriteMessage Or MessageQueueAccessRights.PeekMessage Or MessageQueueAccessRights.ReceiveMessage, AccessControlEntryType.Set)
                Catch ex As MessageQueueException
                End Try

                ' is there a message to get?
                Try
                    ' A zero TimeSpan makes Peek return at once. On an empty queue it raises
                    ' MessageQueueException, which the inner Catch absorbs, so embedded mode is
                    ' set only when a message is present. Receive consumes that message so a later
                    ' start does not see it too.
                    If qTools.Peek(New System.TimeSpan(0)) Is Nothing Then
                    Else
                        ' get it
                        qTools.Receive()
                        iareporter.SetAsEmbedded(True)
                    End If
                Catch ex As MessageQueueException
                End Try
            End If
        Catch exc As Exception
            ' This outer Catch handles any other failure, such as the queue service being
            ' unavailable, and forces non-embedded mode.
            iareporter.SetAsEmbedded(False)
        End Try

        Try
            IAEngine.IAEngine.Startup()

            ' The local culture name and the original CultureInfo are kept before switching.
            ' OnDisconnection restores OldCulture.
            IAEngine.IAEngine.LocalCulture = Thread.CurrentThread.CurrentCulture.Name
            iareporter.OldCulture = Thread.CurrentThread.CurrentCulture

            ' ensure we use USA / ENGLISH for machine format i.e. 12/30/93
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

            ' currently 11.0 for XL 2003
            ' 12 - 2007 
            IAEngine.IAEngine.ApplicationVersion = Application.version


            ' From here on, code uses iareporter.TheApplication rather than the Application
            ' parameter.
            iareporter.TheApplication = Application


            ' in an embedded workspace we add the IA addin on the fly
            ' the first time
            If iareporter.onServer() Then
                addAddin()
            End If

            'add the terminology stuff
            checkRegKeys()
            TerminologyManager.TerminologyEnabled = ValmeVex.Client.Environment.Terminology.TerminologyEnabled

            olapSource = New IASource()

            'check the oledb for olap providers are available
            If olapSource.Providers.Count = 0 Then
                sMsg = New StringBuilder(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "Unable to find any OLE DB for OLAP providers"))
                sMsg.AppendLine()
                sMsg.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "BridaTix will not be available."))
                msg = sMsg.ToString
                MessageBox.Show(msg, TerminologyManager._MSG_(TerminologyManager.TextType.Core, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                iareporter.ShutDown()
                Return
            End If

            'the dlls that control the API are versioned together, check if the version has changed between registry keys
            'this answers if the api has been updated through an early version
            Dim oRegistryAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

            Dim regValue As String
            iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "version", "", regValue)

            ' The registry value is empty on a first run, so it always differs from the assembly
            ' version then. On a mismatch the stored Forms values are cleared, the new version is
            ' written and showStartup is set to False, so the start form stays hidden after an
            ' upgrade.
            If regValue <> oRegistryAsm.GetName().Version.ToString() Then

                ' reset the forms history so they don't try and create the first version
                iareporter.fDeleteKeyValues("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Forms")

                iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "version", oRegistryAsm.GetName().Version.ToString())
                iareporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "showStartup", False)
            End If

            'remove our top menu if any exist
            Dim i As Integer
            ' Command bar controls are 1-based. Exit For stops after the first caption match, so
            ' only one leftover menu is removed per start.
            For i = 1 To iareporter.TheApplication.CommandBars(1).Controls.Count
                If iareporter.TheApplication.CommandBars(1).Controls(i).Caption = BrandingManager.mainMenu Then
                    iareporter.TheApplication.CommandBars(1).Controls(i).Delete()
                    Exit For
                End If
            Next

            Try
                ' Resetting the Cell context menu drops any items from an earlier session; errors
                ' are ignored.
                iareporter.TheApplication.CommandBars("Cell").Reset()
            Catch
            End Try
            iareporter.TheIAForms = New IAForms.IAForms()

            iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Menus", False, iareporter.ShowMenus)

            ' CInt parses the version string, for example "11.0" becomes 11. This relies on the
            ' en-US culture set above, where "." is the decimal separator. Only versions below 12
            ' get command-bar menus, as full or basic menus depending on the Menus setting.
            If iareporter.ShowMenus Then
                ' only add the menus before excel 2007
                If (CInt(iareporter.TheApplication.Version) < 12) Then
                    addMenu()
                End If
            Else
                ' only add the menus before excel 2007
                If (CInt(iareporter.TheApplication.Version) < 12) Then
                    addBasicMenu()
                End If
            End If
            ' The popup menu is created for every Excel version, unlike the menus and toolbar.
            createPopupMenu()

            ' add our toolbar
            If (CInt(iareporter.TheApplication.Version) < 12) Then
                addToolbar(iareporter.ShowMenus)
            End If

            Auto_Open()


            ' excel 2010 doesn't permit listseperator and decimal symbol as semi-colons.
            If iareporter.ListSeperator = "*****" Then
                ' When ListSeperator holds the "*****" marker, the add-in reports the semicolon
                ' clash and shuts down.
                sMsg = New StringBuilder(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "BridaTix is unable to run when your list seperator and decimal symbol are both semi-colons"))
                msg = sMsg.ToString
                MessageBox.Show(msg, TerminologyManager._MSG_(TerminologyManager.TextType.Core, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                iareporter.ShutDown()
                Return
            End If

#Region "User dir determination"
            ' add in personalisation code
            iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "FileRoot", "", folderRoot)


            ' A trailing backslash is ensured, so "C:\Lib" becomes "C:\Lib\". An empty setting
            ' becomes "\".
            If Not folderRoot.EndsWith("\") Then
                ' add on the extra slash
                folderRoot = folderRoot & "\"
            End If


            ' check we have access
            If Not iareporter.onServer() Then
                ' The write test creates, closes and deletes a file named by a fresh GUID. Any
                ' exception stops startup with a message naming the folder. The test is skipped on
                ' a server.
                folderName = System.Guid.NewGuid().ToString()
                Try
                    testFile = File.Create(folderRoot + folderName)
                    testFile.Close()
                    File.Delete(folderRoot + folderName)
                Catch e As Exception
                    sMsg = New StringBuilder(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "BridaTix was unable to access your local library and is unable to run."))
                    sMsg.AppendLine(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "Please verify you can access the directory: {0 } and then try again."), folderRoot))
                    msg = sMsg.ToString
                    MessageBox.Show(msg, TerminologyManager._MSG_(TerminologyManager.TextType.Core, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    iareporter.ShutDown()
                    Return
                End Try
            End If

            ' For example, "C:\Lib\" becomes "C:\Lib\connections". Failures when creating the
            ' directory are ignored.
            folderRoot = folderRoot & "connections"
            iareporter.StoredConnPath = folderRoot

            If Not Directory.Exists(iareporter.StoredConnPath) Then
                Try
                    Directory.CreateDirectory(iareporter.StoredConnPath)
                Catch
                End Try
            End If

#End Region

            ' ok decides whether the start screen appears. It is cleared when the active
            ' workbook's name contains a dot, when the window is hidden, when running on a server,
            ' or when the workbook has a saved path.
            iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "showStartup", True, ok)


            If (Not iareporter.GetActiveWorkbook() Is Nothing) AndAlso (iareporter.GetActiveWorkbook().Name.IndexOf(".") <> -1) Then
                ' this is an xls template saved as xla file
                ok = False
            End If

            If Not iareporter.WindowVisible Then
                ok = False
            End If

            If iareporter.onServer Then
                ok = False
            End If

            If (Not iareporter.GetActiveWorkbook() Is Nothing) AndAlso (iareporter.GetActiveWorkbook().Path <> "") Then
                ok = False
            End If

            ' thread error handler added, allows for unknown errors on control creation.
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf unhandledError

            'get the start up screen going ASAP
            If (iareporter.ShowMenus) Then
                ' The start form needs menus shown, ok still True and menus not disabled.
                If ok AndAlso Not iareporter.DisabledMenus Then
                    iareporter.StartForm = New IAReportClasses.frmStart

                    iareporter.StartForm.Show()
                End If
            End If


            ' get active workbook and open it
            wb = iareporter.GetActiveWorkbook()

            ' Only workbooks that exist on disk are handled. For a non-add-in workbook, the
            ' IAAuto_Open macro is run by a quoted name such as 'Book1.xls'!IAAuto_Open. Macro
            ' errors are ignored, and OpenWorkbook still runs.
            If (Not wb Is Nothing AndAlso File.Exists(wb.FullName)) Then
                Try
                    If (wb.IsAddin = False) Then
                        iareporter.TheApplication.Run("'" & wb.Name & "'!IAAuto_Open")
                    End If
                Catch e As Exception
                End Try

                iareporter.OpenWorkbook(wb)
            End If

            ' grab default path from registry
            If iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "outputDir", "", outputDir) = 0 AndAlso Directory.Exists(outputDir) Then
                iareporter.TheApplication.DefaultFilePath = outputDir
            End If

        Catch E As Exception
            ' The six-slot array (indices 0 to 5) carries the exception, this instance, the error
            ' code, the file and method names and a flag to IAReport.__e.
            Dim args(5) As Object
            args(0) = E
            args(1) = Me
            args(2) = IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_REPORTER
            args(3) = "Report.vb"
            args(4) = "OnConnection"
            args(5) = True

            IAReport.__e(args)

            ' On the desktop a crash dialog shows the message and stack trace, then ShutDown runs.
            ' On a server the error is rethrown with both, so ShutDown and the XlApp assignment
            ' are not reached.
            If Not iareporter.onServer() Then
                frmCrash = New IAReportClasses.frmCrash
                frmCrash.message = String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "{0} failed to initialise"), BrandingManager.IAProductName) & vbCrLf & E.Message
                frmCrash.stack = E.StackTrace
                frmCrash.ShowDialog()
            Else
                Throw New Exception(String.Format(TerminologyManager._MSG_(TerminologyManager.TextType.Critical, "{0} failed to initialise"), BrandingManager.IAProductName) & vbCrLf & E.Message & vbCrLf & E.StackTrace)
            End If

            iareporter.ShutDown()
        End Try

        ' This is reached after a normal startup or after the crash dialog, but not after an early
        ' Return.
        XlApp = CType(iareporter.TheApplication, Microsoft.Office.Interop.Excel.Application)

    End Sub

    ''' <summary>
    ''' ShutDown runs first, then the reference style and culture are restored, and only then is the
    ''' COM reference released.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        ' shut down everything!
        iareporter.ShutDown()

        iareporter.ResetReferenceStyle()

        ' reset back to where we started
        If (iareporter.OldCulture IsNot Nothing) Then
            Thread.CurrentThread.CurrentCulture = iareporter.OldCulture
        End If

        ' Releasing the COM object, clearing the field, then collecting and waiting for finalizers
        ' drops the runtime's hold on Excel so it can exit.
        If System.Runtime.InteropServices.Marshal.IsComObject(iareporter.TheApplication) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(iareporter.TheApplication)
        iareporter.TheApplication = Nothing

        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' This lifecycle event needs no work here.
        Exit Sub
    End Sub
#End Region

#Region "IAReportLib Functions"

    ''' <summary>
    ''' Each setting is read from the Toolbars subkey under the name "&lt;bar
    ''' name&gt;_&lt;setting&gt;".
    ''' </summary>
    Private Sub loadTBDetails(ByVal tb As CommandBar)
        Dim ok As Boolean
        Dim screenHint As Integer
        Dim screenHint1 As String
        Dim pos As MsoBarPosition

        ' The default is "msoBarTop" and the value is upper-cased before comparing, so case does
        ' not matter. An unrecognised string leaves pos at its zero default.
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_position", "msoBarTop", screenHint1)

        screenHint1 = screenHint1.ToUpper()
        If screenHint1 = "MSOBARBOTTOM" Then
            pos = MsoBarPosition.msoBarBottom
        ElseIf screenHint1 = "MSOBARFLOATING" Then
            pos = MsoBarPosition.msoBarFloating
        ElseIf screenHint1 = "MSOBARLEFT" Then
            pos = MsoBarPosition.msoBarLeft
        ElseIf screenHint1 = "MSOBARMENUBAR" Then
            pos = MsoBarPosition.msoBarMenuBar
        ElseIf screenHint1 = "MSOBARPOPUP" Then
            pos = MsoBarPosition.msoBarPopup
        ElseIf screenHint1 = "MSOBARRIGHT" Then
            pos = MsoBarPosition.msoBarRight
        ElseIf screenHint1 = "MSOBARTOP" Then
            pos = MsoBarPosition.msoBarTop
        End If

        tb.Position = pos


        ' Left and top are always applied, defaulting to 0.
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_left", 0, screenHint)
        tb.Left = screenHint
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_top", 0, screenHint)
        tb.Top = screenHint


        ' Width and height are read only for a floating bar.
        If tb.Position = MsoBarPosition.msoBarFloating Then
            iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_width", 0, screenHint)
            tb.Width = screenHint
            iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_height", 0, screenHint)
            tb.Height = screenHint
        End If

        ' The row index defaults to 2 and visibility defaults to True.
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_rowIndex", 2, screenHint)
        tb.RowIndex = screenHint
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey & "\Toolbars", tb.Name & "_visible", True, ok)
        tb.Visible = ok
    End Sub

#End Region

End Class
