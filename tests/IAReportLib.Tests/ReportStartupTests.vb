Imports System.Reflection
Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports IAReportClasses
Imports ValmeVex.Branding
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Excel add-in's start-up and shutdown, as the Excel host drives them. The licence library the
''' registry names always refuses, so start-up ends in the add-in's refusal; the start-up steps behind
''' the check are run one after another as OnConnection runs them.
''' </summary>
Public Class ReportStartupTests

    Private Shared ReadOnly ReporterKey As String = ValmeVex.Client.Environment.Registry.ReporterTopRegKey
    Private Const ProviderKey As String = "CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}"

    <Fact>
    Public Sub StartUpEndsInTheLicenceRefusal()
        Dim licenceKey As String = IAServiceCore.IAService.OurKey
        Dim oldLicence As Object = Registry.LocalMachine.CreateSubKey(licenceKey).GetValue("LicenseAssembly")
        Registry.LocalMachine.CreateSubKey(licenceKey).SetValue("LicenseAssembly", GetType(ValmeVex.License.License).Assembly.Location)
        Try
            Dim excel As New Excel.Application("11.0")
            excel.Workbooks.Add()
            Dim addIn As New IAReportLib.Report
            Dim messages As List(Of String) = AnswerMessageBoxes(Sub() addIn.OnConnection(excel, ext_ConnectMode.ext_cm_Startup, addIn, New Object() {}))

            ' One message, the refusal; then nothing of the add-in is left in Excel.
            Assert.Equal("Unable to find license details as the assembly 'ValmeVex.License.dll' has an invalid format.", messages.Single())
            Assert.Empty(excel.CommandBars(1).Controls.Cast(Of CommandBarControl)().Where(Function(c) c.Caption = BrandingManager.mainMenu))
            Assert.Null(excel.CommandBars(BrandingManager.mainToolbar))
            Assert.Empty(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)())
        Finally
            If oldLicence Is Nothing Then Registry.LocalMachine.CreateSubKey(licenceKey).DeleteValue("LicenseAssembly", False) Else Registry.LocalMachine.CreateSubKey(licenceKey).SetValue("LicenseAssembly", oldLicence)
        End Try
    End Sub

    <Fact>
    Public Sub StartUpBehindTheCheckBuildsTheMenusAndSettings()
        WithCleanSettings(
            Sub()
                Dim excel As Excel.Application = Nothing
                Dim addIn As IAReportLib.Report = StartBehindTheCheck(excel)

                ' Registry defaults for a first run, the ribbon and the cell popup menu.
                Dim settings As RegistryKey = Registry.CurrentUser.OpenSubKey(ReporterKey)
                Assert.Equal("localHost", settings.GetValue("LastServer"))
                Assert.Equal("localHost", settings.GetValue("server1"))
                Assert.EndsWith("IALibrary\", CStr(settings.GetValue("FileRoot")))
                Dim ribbon As XDocument = XDocument.Parse(addIn.GetCustomUI("Microsoft.Excel.Workbook"))
                Assert.Equal("ribbonLoaded", CStr(ribbon.Root.Attribute("onLoad")))
                Assert.Contains(ribbon.Descendants().Where(Function(e) e.Name.LocalName = "button"), Function(e) CStr(e.Attribute("id")) = "mnuNewRep" AndAlso CStr(e.Attribute("onAction")) = "NewReport")
                Dim popup As CommandBarControl() = excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)().ToArray()
                Assert.Contains(popup, Function(c) c.Tag = "pumDrillAcross")

                ' Unlicensed: the popup items are disabled, and so no start form is shown.
                Assert.All(popup, Sub(c) Assert.False(c.Enabled))
                Assert.True(IAReporterClass.DisabledMenus)
            End Sub)
    End Sub

    <Fact>
    Public Sub ShutdownRemovesTheMenus()
        WithCleanSettings(
            Sub()
                Dim excel As Excel.Application = Nothing
                Dim addIn As IAReportLib.Report = StartBehindTheCheck(excel)
                Assert.NotEmpty(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)())

                addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, New Object() {})

                Assert.Empty(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)())
                Assert.Null(IAReporterClass.TheApplication)
            End Sub)
    End Sub

    ''' <summary>
    ''' The steps of OnConnection after the licence check, in its order, on an Excel 2007 stand-in
    ''' (the ribbon and the cell popup menu) with the full menus; then Excel loads the ribbon.
    ''' </summary>
    Friend Shared Function StartBehindTheCheck(ByRef excel As Excel.Application) As IAReportLib.Report
        excel = New Excel.Application("12.0")
        excel.Workbooks.Add()
        ' Setup installs the worksheet functions that answer the reports' formulas.
        excel.AddIns.Add("VelviBex.XLLFunctions").Installed = True
        Dim addIn As New IAReportLib.Report
        Dim reporter As New IAReporterClass
        GetType(IAReportLib.Report).GetField("iareporter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(addIn, reporter)
        IAEngine.IAEngine.Startup()
        IAReporterClass.OldCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        IAReporterClass.TheApplication = excel
        Invoke(addIn, "checkRegKeys")
        Assert.NotEqual(0, New IAEngine.IASource().Providers.Count)
        IAReporterClass.TheIAForms = New IAForms.IAForms()
        IAReporterClass.ShowMenus = True
        addIn.createPopupMenu()
        Invoke(addIn, "Auto_Open")
        addIn.ribbonLoaded(Nothing)
        Return addIn
    End Function

    Private Shared Sub Invoke(ByVal addIn As Object, ByVal name As String, ByVal ParamArray args() As Object)
        Try
            GetType(IAReportLib.Report).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(addIn, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    ''' <summary>
    ''' Runs a step with the reporter's settings and library folder absent (a first run) and the stand-in OLAP provider
    ''' registered, then puts back what was there.
    ''' </summary>
    Friend Shared Sub WithCleanSettings(ByVal action As Action)
        Dim settings As RegistryKey = Registry.CurrentUser.CreateSubKey(ReporterKey)
        Dim saved As New Dictionary(Of String, Object)
        For Each name As String In settings.GetValueNames()
            saved(name) = settings.GetValue(name)
            settings.DeleteValue(name)
        Next
        Dim library As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "IALibrary")
        Dim hadLibrary As Boolean = IO.Directory.Exists(library)
        Dim hadProvider As Boolean = Registry.ClassesRoot.OpenSubKey(ProviderKey) IsNot Nothing
        If Not hadProvider Then
            Dim provider As RegistryKey = Registry.ClassesRoot.CreateSubKey(ProviderKey)
            provider.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider")
            provider.CreateSubKey("ProgID").SetValue("", "MSOLAP.2")
        End If
        Try
            action()
        Finally
            settings = Registry.CurrentUser.CreateSubKey(ReporterKey)
            For Each name As String In settings.GetValueNames()
                settings.DeleteValue(name)
            Next
            For Each pair As KeyValuePair(Of String, Object) In saved
                settings.SetValue(pair.Key, pair.Value)
            Next
            If Not hadProvider Then Registry.ClassesRoot.DeleteSubKeyTree(ProviderKey)
            If Not hadLibrary AndAlso IO.Directory.Exists(library) Then IO.Directory.Delete(library, True)
        End Try
    End Sub

    ''' <summary>Runs a step, answering each message box it shows with OK; returns their texts (Mono's box keeps it in msgbox_text).</summary>
    Friend Shared Function AnswerMessageBoxes(ByVal action As Action) As List(Of String)
        Dim messages As New List(Of String)
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                        messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    Next
                End Sub
            answer.Start()
            action()
        End Using
        Return messages
    End Function

End Class
