Imports System.Reflection
Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserSession
Imports IAReportClasses
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel
Imports Control = IAReportLib.Tests.ReportJobsTests.Control

''' <summary>
''' The Calculation Viewer's jobs as Excel drives them: the reporting add-in is started behind its
''' licence check, draws a report from the stand-in cube, and then the viewer connects to the same Excel.
''' </summary>
Public Class CalcVisJobsTests

    Private Shared ReadOnly ReporterKey As String = ValmeVex.Client.Environment.Registry.ReporterTopRegKey
    Private Const ProviderKey As String = "CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}"

    ''' <summary>Every value and subkey under a key (one entry a key, then one a value), to put back later.</summary>
    Private Shared Sub Snapshot(ByVal root As RegistryKey, ByVal path As String, ByVal saved As List(Of Object()))
        Dim key As RegistryKey = root.OpenSubKey(path)
        If key Is Nothing Then Return
        saved.Add(New Object() {root, path, Nothing})
        For Each name As String In key.GetValueNames()
            saved.Add(New Object() {root, path, name, key.GetValue(name), key.GetValueKind(name)})
        Next
        For Each child As String In key.GetSubKeyNames()
            Snapshot(root, path & "\" & child, saved)
        Next
    End Sub

    ''' <summary>
    ''' Runs a step on a registry holding only what the viewer and the add-in are given here: the product's
    ''' user and machine keys empty but for the engine's store and log folders, and the stand-in OLAP provider
    ''' registered. Whatever was there before (saved form sizes, settings) is put back after.
    ''' </summary>
    Private Shared Sub WithSeededRegistry(ByVal library As String, ByVal action As Action)
        Dim keys As New List(Of Object()) From {
            New Object() {Registry.CurrentUser, "Software\BridaTix"},
            New Object() {Registry.LocalMachine, "Software\BridaTix"},
            New Object() {Registry.ClassesRoot, ProviderKey}}
        Dim saved As New List(Of Object())
        For Each k As Object() In keys
            Snapshot(k(0), k(1), saved)
            CType(k(0), RegistryKey).DeleteSubKeyTree(k(1), False)
        Next
        Try
            Dim provider As RegistryKey = Registry.ClassesRoot.CreateSubKey(ProviderKey)
            provider.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider")
            provider.CreateSubKey("ProgID").SetValue("", "MSOLAP.2")
            Dim engine As RegistryKey = IAServiceCore.IAService.OurRootKey.CreateSubKey(IAServiceCore.IAService.OurKey)
            engine.SetValue("FileRoot", library)
            engine.SetValue("LocalLogFile", IO.Path.Combine(library, "Log"))
            action()
        Finally
            For Each k As Object() In keys
                CType(k(0), RegistryKey).DeleteSubKeyTree(k(1), False)
            Next
            For Each entry As Object() In saved
                Dim key As RegistryKey = CType(entry(0), RegistryKey).CreateSubKey(CStr(entry(1)))
                If entry(2) IsNot Nothing Then key.SetValue(CStr(entry(2)), entry(3), CType(entry(4), RegistryValueKind))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Starts 022 behind its check and draws a new report at A1 from the stand-in cube as 022's tests do
    ''' (rows Bikes, Parts; columns Amount, Units), and connects the viewer with the Menus setting on. A message box shown on the way is
    ''' closed, so that no step waits for an answer.
    ''' </summary>
    Private Shared Sub WithReportAndViewer(ByVal action As Action(Of IAXCalcVis.IACalcVis, Excel.Application, IAReportLib.Report))
        Dim library As String = IO.Path.Combine(IO.Path.GetTempPath(), "IAXCalcVisTests")
        WithSeededRegistry(library,
            Sub()
                Using boxes As New Timer With {.Interval = 100}
                    AddHandler boxes.Tick, Sub()
                                               For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox") OrElse f.GetType().Name = "ThreadExceptionDialog").ToList()
                                                   box.Close()
                                               Next
                                           End Sub
                    boxes.Start()
                    Try
                        IAReportLib.Tests.ReportJobsTests.WithNewReport(
                            Sub(report, excel)
                                Registry.CurrentUser.CreateSubKey(ReporterKey).SetValue("Menus", True)
                                Dim viewer As New IAXCalcVis.IACalcVis
                                viewer.OnConnection(excel, ext_ConnectMode.ext_cm_AfterStartup, viewer, New Object() {})
                                action(viewer, excel, report)
                            End Sub)
                    Finally
                        If IO.Directory.Exists(library) Then IO.Directory.Delete(library, True)
                    End Try
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' The report with the session's calculated member Avg Price = Amount / Units (or the formula given) added
    ''' to its columns and recalculated, so that D3 is Avg Price of Bikes (450.5 / 4, or the value given).
    ''' </summary>
    Private Shared Sub WithCalculatedMember(ByVal action As Action(Of Excel.Application), Optional ByVal formula As String = "[Measures].[Amount] / [Measures].[Units]", Optional ByVal value As Double = 112.625)
        WithReportAndViewer(
            Sub(viewer, excel, report)
                Dim query As clsSubReport = IAReporterClass.MainReport.itemByName("Query1")
                Dim avg As IACalcMember = query.session.CalcMembers.CreateCalcMemberFromString(query.session.Dimensions("Measures"), Nothing, "Avg Price",
                    formula, "", 0, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, True, "Avg Price", Nothing)
                query.Command_Renamed.Axes(IAAxisConstants.AXIS_COLUMNS).DimSelections(0).AddMember(avg)
                report.EditReport(New Control("mnuRecalculateRep"))
                Assert.Equal(value, CType(excel.ActiveSheet, Excel.Worksheet).Range("D3").Value)
                action(excel)
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs a step; each form it opens (not those open before) is handed to answer, then closed if still shown.
    ''' </summary>
    Private Shared Sub Answer(ByVal action As Action, ByVal answerForm As Action(Of Form))
        Dim before As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Except(before).ToList()
                        timer.Stop()
                        Try
                            answerForm(f)
                        Finally
                            If f.Visible Then f.Close()
                            timer.Start()
                        End Try
                    Next
                End Sub
            timer.Start()
            action()
        End Using
    End Sub

    ''' <summary>Clicks Calculation Viewer on the cell menu with the cell selected, and hands the viewer to look.</summary>
    Private Shared Sub ViewCalculation(ByVal excel As Excel.Application, ByVal address As String, ByVal look As Action(Of Form))
        CType(excel.ActiveSheet, Excel.Worksheet).Range(address).Select()
        Dim button As CommandBarButton = excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)().OfType(Of CommandBarButton)().Single(Function(c) c.Tag = "mnuViewFormula")
        Dim seen As Boolean = False
        Answer(Sub() button.Execute(), Sub(f) If f.Name = "frmViewCalc" Then look(f) : seen = True)
        Assert.True(seen)
    End Sub

    Private Shared Function Find(Of T As System.Windows.Forms.Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>The rows of one of the viewer's value grids, their cells joined by "|".</summary>
    Private Shared Function Grid(ByVal f As Form, ByVal name As String) As String()
        Dim view As DataView = CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), DataView)
        Return view.Cast(Of DataRowView)().Select(Function(r) String.Join("|", r.Row.ItemArray.Select(Function(v) Convert.ToString(v)))).ToArray()
    End Function

    ''' <summary>Brings the viewer's tab holding the button to the front, as the user does, and presses the button.</summary>
    Private Shared Sub Press(ByVal f As Form, ByVal name As String)
        Dim button As Button = Find(Of Button)(f, name)
        Dim page As System.Windows.Forms.Control = button
        While page IsNot Nothing AndAlso Not TypeOf page Is TabPage
            page = page.Parent
        End While
        If page IsNot Nothing Then Find(Of TabControl)(f, "tabMain").SelectedTab = CType(page, TabPage)
        button.PerformClick()
    End Sub

    <Fact>
    Public Sub ConnectAddsTheViewerToTheCellMenuAndDisconnectResetsIt()
        WithReportAndViewer(
            Sub(viewer, excel, report)
                Assert.Contains(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)(), Function(c) c.Caption = "Calculation Viewer")
                viewer.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, New Object() {})
                Assert.Empty(excel.CommandBars("Cell").Controls.Cast(Of CommandBarControl)())
            End Sub)
    End Sub

    <Fact>
    Public Sub ViewShowsTheTupleBehindAReportCell()
        WithReportAndViewer(
            Sub(viewer, excel, report)
                ViewCalculation(excel, "B3",
                    Sub(f)
                        Dim tree As TreeView = Find(Of TreeView)(f, "trvTuple")
                        Assert.Equal(New String() {"Row", "Column", "Slice"}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                        Assert.Equal("Bikes", tree.Nodes(0).Nodes(0).Text)
                        Assert.Equal("Amount", tree.Nodes(1).Nodes(0).Text)
                    End Sub)
            End Sub)
    End Sub

    ''' <summary>Views the calculated cell D3 and hands the viewer, with Avg Price selected in its tree, to look.</summary>
    Private Shared Sub ViewCalculatedMember(ByVal look As Action(Of Form, TreeView), Optional ByVal formula As String = "[Measures].[Amount] / [Measures].[Units]", Optional ByVal value As Double = 112.625)
        WithCalculatedMember(
            Sub(excel) ViewCalculation(excel, "D3",
                Sub(f)
                    Dim tree As TreeView = Find(Of TreeView)(f, "trvTuple")
                    tree.SelectedNode = tree.Nodes(1).Nodes(0)
                    look(f, tree)
                End Sub), formula, value)
    End Sub

    <Fact>
    Public Sub ViewOfACalculatedMemberShowsItsDependencyTreeFormulaAndValues()
        ViewCalculatedMember(
            Sub(f, tree)
                Dim calc As TreeNode = tree.Nodes(1).Nodes(0)
                Assert.Equal("Avg Price = Amount/Units", calc.Text)
                Assert.Equal(New String() {"Amount", "Units"}, calc.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                Assert.Equal("[Measures].[Amount] / [Measures].[Units]", Find(Of RichTextBox)(f, "txtFormula").Text)
                Assert.Equal("450.50 / 4.00 ", Find(Of RichTextBox)(f, "txtValues").Text)
                Assert.Equal(New String() {"Avg Price|112.625|112.625", "Amount|450.5|450.5", "Units|4|4"}, Grid(f, "dvwEditable"))
            End Sub)
    End Sub

    ''' <summary>Types a new value into a row of the editable grid, as the grid commits it, and presses Submit.</summary>
    Private Shared Sub WhatIf(ByVal f As Form, ByVal row As Integer, ByVal value As String)
        Dim edited As DataRowView = CType(f.GetType().GetProperty("dvwEditable", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), DataView)(row)
        edited(2) = value
        edited.EndEdit()
        Press(f, "butSubmit")
    End Sub

    <Fact>
    Public Sub WhatIfValueIsUsedWhenTheCalculationIsRecalculated()
        ViewCalculatedMember(
            Sub(f, tree)
                ' Units 5 in place of 4: the formula shows it, and Avg Price is worked out again (450.5 / 5).
                WhatIf(f, 2, "5")
                Assert.Equal("450.50 / 5.00 ", Find(Of RichTextBox)(f, "txtValues").Text)
                Assert.Equal("Avg Price|90.1", Grid(f, "dvwEditable")(0).Substring(0, 14))
            End Sub)
    End Sub

    <Fact>
    Public Sub WhatIfOverridesOnlyTheValueEdited()
        ViewCalculatedMember(
            Sub(f, tree)
                ' Only Units is given a new value; Avg Price's new value is the one worked out again.
                WhatIf(f, 2, "5")
                Assert.Equal(New String() {"Avg Price|90.1|90.1", "Amount|450.5|450.5", "Units|4|5"}, Grid(f, "dvwEditable"))
            End Sub)
    End Sub

    <Fact>
    Public Sub WhatIfWithAnEmptyValueLeftAloneIsRecalculated()
        ' Avg Price here adds the Units of Parts in 2024, an empty cell, to the Amount of Bikes.
        ViewCalculatedMember(
            Sub(f, tree)
                Assert.Equal(New String() {"Avg Price|450.5|450.5", "Amount|450.5|450.5", "Units||"}, Grid(f, "dvwEditable"))
                ' Amount 500 in place of 450.5, the empty Units left alone: Avg Price is worked out again.
                WhatIf(f, 1, "500")
                Assert.Equal("500.00 + ([Measures].[Units], [Product].[Parts], [Year].[2024]) ", Find(Of RichTextBox)(f, "txtValues").Text)
                Assert.Equal("Avg Price|500|", Grid(f, "dvwEditable")(0).Substring(0, 14))
            End Sub, "[Measures].[Amount] + ([Measures].[Units], [Product].[Parts], [Year].[2024])", 450.5)
    End Sub

    <Fact>
    Public Sub ResetPutsBackTheValuesReadFromTheCube()
        ViewCalculatedMember(
            Sub(f, tree)
                WhatIf(f, 2, "5")
                Press(f, "butReset")
                Assert.Equal("450.50 / 4.00 ", Find(Of RichTextBox)(f, "txtValues").Text)
                Assert.Equal(New String() {"Avg Price|112.625|112.625", "Amount|450.5|450.5", "Units|4|4"}, Grid(f, "dvwEditable"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ResetWithTheColumnRootSelectedLeavesTheViewerAsItIs()
        ViewCalculatedMember(
            Sub(f, tree)
                tree.SelectedNode = tree.Nodes(1)
                Press(f, "butReset")
                Assert.Same(tree.Nodes(1), tree.SelectedNode)
                Assert.Equal("", Find(Of RichTextBox)(f, "txtValues").Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SingleStepShowsEachInstructionInTheDebugWindow()
        ViewCalculatedMember(
            Sub(f, tree)
                Find(Of CheckBox)(f, "chkDebug").Checked = True
                Dim steps As New List(Of String)
                Using stepper As New Timer With {.Interval = 50}
                    AddHandler stepper.Tick,
                        Sub()
                            For Each d As Form In Application.OpenForms.OfType(Of IAXCalcVis.frmDebug)().Where(Function(x) x.Visible).ToList()
                                Dim shown As String = Find(Of Label)(d, "lblPC").Text & " " & Find(Of Label)(d, "lblInstruction").Text
                                If steps.LastOrDefault() <> shown Then steps.Add(shown)
                            Next
                            Press(f, "butNext")
                        End Sub
                    stepper.Start()
                    Press(f, "butStep")
                End Using
                ' The formula's machine, one instruction a press of Next; then the debug window is closed.
                Assert.Equal(New String() {"0 LD RA, [Measures].[Amount]", "1 PUSH RA", "2 LD RA, [Measures].[Units]", "3 POP RB", "4 DIV RA, RB", "5 RET"}, steps.ToArray())
                Assert.Empty(Application.OpenForms.OfType(Of IAXCalcVis.frmDebug)())
                Assert.True(Find(Of Button)(f, "butStep").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub MemberChangedThroughTheDimensionTreeRedrawsTheCalculation()
        ViewCalculatedMember(
            Sub(f, tree)
                tree.SelectedNode = tree.Nodes(0).Nodes(0)
                Answer(Sub() GetType(System.Windows.Forms.Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, New Object() {EventArgs.Empty}),
                    Sub(d)
                        Dim all As Func(Of System.Windows.Forms.Control, IEnumerable(Of System.Windows.Forms.Control)) = Nothing
                        all = Function(c) c.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(Function(x) New System.Windows.Forms.Control() {x}.Concat(all(x)))
                        Dim trv As IATreeView.IATreeView = all(d).OfType(Of IATreeView.IATreeView)().Single()
                        trv.Nodes(0).Expand()
                        Dim parts As TreeNode = trv.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "Parts")
                        ' A click on the member, as the user picks one in a single-choice tree.
                        trv.SelectedNodes = New ArrayList From {parts}
                        trv.SelectedNode = parts
                        GetType(TreeView).GetMethod("OnAfterSelect", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(trv, New Object() {New TreeViewEventArgs(parts, TreeViewAction.ByMouse)})
                        Find(Of Button)(d, "butOK").PerformClick()
                    End Sub)
                Assert.Equal("Parts", tree.Nodes(0).Nodes(0).Text)
                Assert.Equal("Avg Price = Amount/Units", tree.Nodes(1).Nodes(0).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub CopyWritesTheTreeAndValuesIntoTheSheetAfterOK()
        WithCalculatedMember(
            Sub(excel)
                ViewCalculation(excel, "D3",
                    Sub(f)
                        Dim tree As TreeView = Find(Of TreeView)(f, "trvTuple")
                        tree.SelectedNode = tree.Nodes(1).Nodes(0)
                        Answer(Sub() Press(f, "butCopy"), Sub(d) d.AcceptButton.PerformClick())
                    End Sub)
                Dim sheet As Excel.Worksheet = CType(excel.ActiveSheet, Excel.Worksheet)
                ' The tree, one column deeper per level, then the editable values under their heading.
                Assert.Equal("Avg Price = Amount/Units", sheet.Cells(5, 2).Value)
                Assert.Equal("Amount", sheet.Cells(6, 3).Value)
                Assert.Equal("Units", sheet.Cells(7, 3).Value)
                Assert.Equal("Editable Values", sheet.Cells(11, 1).Value)
                Assert.Equal(New Object() {"Avg Price", 112.625, 112.625}, New Object() {sheet.Cells(13, 1).Value, sheet.Cells(13, 2).Value, sheet.Cells(13, 3).Value})
            End Sub)
    End Sub

End Class
