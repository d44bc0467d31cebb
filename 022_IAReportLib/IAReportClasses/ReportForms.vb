Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports IAEngine.IAUserSession
Imports ValmeVex.Utility

''' <summary>The layout of the report dialogs: a column of labelled fields with OK and Cancel below.</summary>
Public Class ReportDialog
    Inherits Form

    Protected nextTop As Integer = 12
    Protected WithEvents butOK As New Button
    Protected butCancel As New Button

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New System.Drawing.Size(380, 100)
        butOK.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "OK")
        butCancel.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Cancel")
        butOK.DialogResult = DialogResult.OK
        butCancel.DialogResult = DialogResult.Cancel
        AcceptButton = butOK
        CancelButton = butCancel
        Controls.AddRange(New Control() {butOK, butCancel})
    End Sub

    Protected Function AddField(Of T As Control)(ByVal label As String, ByVal field As T, Optional ByVal height As Integer = 22) As T
        Dim lbl As New Label With {.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, label), .Left = 12, .Top = nextTop + 3, .Width = 110}
        field.SetBounds(126, nextTop, 240, height)
        Controls.Add(lbl)
        Controls.Add(field)
        nextTop += height + 8
        ClientSize = New System.Drawing.Size(380, nextTop + 40)
        butOK.SetBounds(206, nextTop + 6, 76, 24)
        butCancel.SetBounds(290, nextTop + 6, 76, 24)
        Return field
    End Function

    Protected Shared ReadOnly Property Reporter() As IAReporterClass
        Get
            Return New IAReporterClass
        End Get
    End Property

    ''' <summary>The report the command works on: the current one, or the one at the active cell.</summary>
    Protected Shared Function CurrentSubReport() As clsSubReport
        If IAReporterClass.MainReport Is Nothing Then Return Nothing
        Dim r As clsSubReport = IAReporterClass.MainReport.itemByName(IAReporterClass.CurrentReport)
        Return If(r, Reporter.GetActiveSubReport())
    End Function

    Protected Shared Function ReportNames(ByVal onSheetOnly As Boolean) As String()
        If IAReporterClass.MainReport Is Nothing Then Return New String() {}
        Dim list As List(Of clsSubReport) = If(onSheetOnly, IAReporterClass.MainReport.ReportsForSheet(), IAReporterClass.MainReport.AllReports)
        Return list.ConvertAll(Function(r) r.name).ToArray()
    End Function
End Class

''' <summary>Picks the report a command works on (CurrentReport); Cancel leaves CurrentReport empty.</summary>
Public Class frmSelectReport
    Inherits ReportDialog
    Private lstReports As ListBox = AddField("Report", New ListBox, 120)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Select Report")
        lstReports.Items.AddRange(ReportNames(False))
        If lstReports.Items.Count > 0 Then lstReports.SelectedIndex = 0
    End Sub

    Private Sub frmSelectReport_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        IAReporterClass.CurrentReport = If(DialogResult = DialogResult.OK AndAlso lstReports.SelectedItem IsNot Nothing, CStr(lstReports.SelectedItem), "")
    End Sub
End Class

''' <summary>Deletes a report of the sheet: its cells are cleared and it leaves the workbook's reports.</summary>
Public Class frmDeleteReport
    Inherits ReportDialog
    Private lstReports As ListBox = AddField("Report", New ListBox, 120)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Delete Report")
        lstReports.Items.AddRange(ReportNames(True))
        For Each wrs As clsWRSReport In IAReporterClass.MainReport.WRSReports
            lstReports.Items.Add(wrs.name)
        Next
        If lstReports.Items.Count > 0 Then lstReports.SelectedIndex = 0
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If lstReports.SelectedItem Is Nothing Then Return
        Dim name As String = CStr(lstReports.SelectedItem)
        Dim main As clsMainReport = IAReporterClass.MainReport
        Dim r As clsSubReport = main.itemByName(name)
        If r IsNot Nothing Then
            r.clearRange(False)
            main.Remove(r)
            main.saveInfo(Reporter.GetConnectionSheet(), False)
        Else
            For Each wrs As clsWRSReport In main.WRSReports
                If wrs.name = name Then main.WRSReports.Remove(wrs) : Reporter.DeleteWRSName(name) : Exit For
            Next
        End If
        If IAReporterClass.CurrentReport = name Then IAReporterClass.CurrentReport = ""
    End Sub
End Class

''' <summary>Renames a report: its name and title (theRep; renamed tells whether OK was pressed).</summary>
Public Class frmRename
    Inherits ReportDialog
    Public theRep As clsSubReport
    Public renamed As Boolean
    Public edtName As TextBox = AddField("Name", New TextBox)
    Public edtTitle As TextBox = AddField("Title", New TextBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Rename Report")
    End Sub

    Private Sub frmRename_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If theRep IsNot Nothing AndAlso edtName.Text = "" Then
            edtName.Text = theRep.name
            edtTitle.Text = theRep.title
        End If
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        renamed = edtName.Text.Trim() <> ""
    End Sub
End Class

''' <summary>Defines the report set: the members of the main report's first filter that a run goes through.</summary>
Public Class frmReportGeneration
    Inherits ReportDialog
    Private lstMembers As CheckedListBox = AddField("Members", New CheckedListBox, 160)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Report Set")
        Dim main As clsSubReport = IAReporterClass.MainReport.getMainReport()
        For Each selection As IADimSelection In main.Command_Renamed.Axes(IAAxisConstants.AXIS_FILTER).DimSelections
            If Not selection.isInQuery Then Continue For
            Dim level As IAMember = main.session.LookupMember(selection.Dimension.DefaultHierarchy.DefaultMember.UniqueName)
            For Each m As IAMember In level.GetChildren()
                lstMembers.Items.Add(m.UniqueName, IAReporterClass.MainReport.reportSetMembers.Contains(m.UniqueName))
            Next
            Exit For
        Next
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        IAReporterClass.MainReport.reportSetMembers.Clear()
        For Each item As Object In lstMembers.CheckedItems
            IAReporterClass.MainReport.reportSetMembers.Add(CStr(item))
        Next
    End Sub
End Class

''' <summary>Makes a report of the sheet the main report (the one the report set and links follow).</summary>
Public Class frmSetMainReport
    Inherits ReportDialog
    Private lstReports As ListBox = AddField("Main report", New ListBox, 120)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Main Report")
        lstReports.Items.AddRange(ReportNames(False))
        Dim main As clsSubReport = If(IAReporterClass.MainReport Is Nothing, Nothing, IAReporterClass.MainReport.getMainReport())
        If main IsNot Nothing Then lstReports.SelectedItem = main.name
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If lstReports.SelectedItem IsNot Nothing Then IAReporterClass.MainReport.setMainReport(IAReporterClass.MainReport.itemByName(CStr(lstReports.SelectedItem)))
    End Sub
End Class

''' <summary>Where a run of the report set writes its workbooks (HKCU outputDir).</summary>
Public Class frmOutputOptions
    Inherits ReportDialog
    Private edtFolder As TextBox = AddField("Output folder", New TextBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Output Options")
        Dim folder As Object = ""
        Reporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "outputDir", "", folder)
        edtFolder.Text = CStr(folder)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Reporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "outputDir", edtFolder.Text)
    End Sub
End Class

''' <summary>Shows the names a report set gives its workbooks: one per filter member of the axis.</summary>
Public Class frmNaming
    Inherits ReportDialog
    Public Axis As IAAxis
    Private lstNames As ListBox = AddField("Names", New ListBox, 120)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Report Names")
    End Sub

    Private Sub frmNaming_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim book As String = IO.Path.GetFileNameWithoutExtension(IAReporterClass.TheApplication.ActiveWorkbook.Name)
        For Each memberName As String In IAReporterClass.MainReport.reportSetMembers
            lstNames.Items.Add(book & "_" & IAReporterClass.MainReport.getMainReport().session.LookupMember(memberName).Caption & ".xls")
        Next
    End Sub
End Class

''' <summary>The cube's own formats: whether the current report is drawn with the cube's number formats.</summary>
Public Class frmCubeFormats
    Inherits ReportDialog
    Public chkCubeFormats As CheckBox = AddField("Cube formats", New CheckBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Cube Formats")
        Dim r As clsSubReport = CurrentSubReport()
        chkCubeFormats.Checked = r IsNot Nothing AndAlso r.cubeFormats
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Dim r As clsSubReport = CurrentSubReport()
        If r Is Nothing Then Return
        r.cubeFormats = chkCubeFormats.Checked
        r.clearRange(False)
        r.drawReport(False)
    End Sub
End Class

''' <summary>Opens the portal page the registry names (HKCU Portal) in the browser.</summary>
Public Class frmPortal
    Inherits ReportDialog
    Private edtAddress As TextBox = AddField("Portal", New TextBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Portal")
        Dim address As Object = ""
        Reporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Portal", "", address)
        edtAddress.Text = CStr(address)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Reporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Portal", edtAddress.Text)
        If edtAddress.Text <> "" Then Process.Start(edtAddress.Text)
    End Sub
End Class

''' <summary>The user's own settings: start screen, menus.</summary>
Public Class frmPersonalise
    Inherits ReportDialog
    Private chkStartup As CheckBox = AddField("Show start screen", New CheckBox)
    Private chkMenus As CheckBox = AddField("Show menus", New CheckBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Personalise")
        Dim value As Object = True
        Reporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "showStartup", True, value)
        chkStartup.Checked = CBool(value)
        value = True
        Reporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Menus", True, value)
        chkMenus.Checked = CBool(value)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Reporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "showStartup", chkStartup.Checked)
        Reporter.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Menus", chkMenus.Checked)
    End Sub
End Class

''' <summary>
''' The saved connections (FileRoot\connections\*.conn: the connection string on the first line, the
''' cube on the second). For a new report one is picked; for editing one is added, changed or removed.
''' </summary>
Public Class frmConnectionManager
    Inherits ReportDialog
    Public forEdit As Boolean
    Public selectedConnection As String = ""
    Public selectedCube As String = ""
    ''' <summary>The name of the saved connection picked or saved.</summary>
    Public selectedName As String = ""
    Private WithEvents lstConnections As ListBox = AddField("Connections", New ListBox, 100)
    Private edtName As TextBox = AddField("Name", New TextBox)
    Private edtConnection As TextBox = AddField("Connection", New TextBox)
    Private edtCube As TextBox = AddField("Cube", New TextBox)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Connections")
        If IO.Directory.Exists(IAReporterClass.ConnectionsFolder()) Then
            For Each file As String In IO.Directory.GetFiles(IAReporterClass.ConnectionsFolder(), "*.conn")
                lstConnections.Items.Add(IO.Path.GetFileNameWithoutExtension(file))
            Next
        End If
        If lstConnections.Items.Count > 0 Then lstConnections.SelectedIndex = 0
    End Sub

    ''' <summary>The manager opened on a report's connection, to save it under the name given.</summary>
    Public Sub New(ByVal connection As String, ByVal cube As String)
        Me.New()
        edtName.Text = cube
        edtConnection.Text = connection
        edtCube.Text = cube
    End Sub

    ''' <summary>A saved connection's string and cube, or Nothing when there is no such file.</summary>
    Public Shared Function ReadConnection(ByVal name As String) As String()
        Dim file As String = IO.Path.Combine(IAReporterClass.ConnectionsFolder(), name & ".conn")
        If Not IO.File.Exists(file) Then Return Nothing
        Dim lines As String() = IO.File.ReadAllLines(file)
        Return New String() {lines(0), If(lines.Length > 1, lines(1), "")}
    End Function

    Private Sub lstConnections_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstConnections.SelectedIndexChanged
        If lstConnections.SelectedItem Is Nothing Then Return
        Dim saved As String() = ReadConnection(CStr(lstConnections.SelectedItem))
        edtName.Text = CStr(lstConnections.SelectedItem)
        edtConnection.Text = saved(0)
        edtCube.Text = saved(1)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If edtName.Text.Trim() <> "" AndAlso edtConnection.Text <> "" Then
            IO.Directory.CreateDirectory(IAReporterClass.ConnectionsFolder())
            IO.File.WriteAllLines(IO.Path.Combine(IAReporterClass.ConnectionsFolder(), edtName.Text.Trim() & ".conn"), New String() {edtConnection.Text, edtCube.Text})
        End If
        selectedConnection = edtConnection.Text
        selectedCube = edtCube.Text
        selectedName = edtName.Text.Trim()
    End Sub
End Class

''' <summary>The workbook's settings: its password (clsMainReport.excelPassword).</summary>
Public Class frmReportOptions
    Inherits ReportDialog
    Public edtPassword As TextBox = AddField("Password", New TextBox With {.UseSystemPasswordChar = True})

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Workbook Settings")
        If IAReporterClass.MainReport IsNot Nothing Then edtPassword.Text = IAReporterClass.MainReport.excelPassword
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If IAReporterClass.MainReport Is Nothing Then IAReporterClass.MainReport = New clsMainReport
        IAReporterClass.MainReport.excelPassword = edtPassword.Text
        If IAReporterClass.TheApplication.ActiveWorkbook IsNot Nothing Then IAReporterClass.MainReport.saveInfo(Reporter.GetConnectionSheet(), False)
    End Sub
End Class

''' <summary>Asks for the workbook's password; thePassword is Chr(1) when the user cancels.</summary>
Public Class frmProtection
    Inherits ReportDialog
    Public lblPass As New Label
    Public edtPassword As TextBox = AddField("", New TextBox With {.UseSystemPasswordChar = True})
    Public thePassword As String = Chr(1)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Password")
        lblPass.SetBounds(12, nextTop, 356, 20)
        Controls.Add(lblPass)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        thePassword = edtPassword.Text
    End Sub
End Class

''' <summary>Drill through: the cube's detail rows behind the data cell of the report.</summary>
Public Class frmDrillThru
    Inherits ReportDialog
    Public aFormula As String = ""
    Public theReport As clsSubReport
    Private grdRows As DataGridView = AddField("Detail", New DataGridView With {.ReadOnly = True}, 200)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Drill Through")
    End Sub

    Private Sub frmDrillThru_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim cell As Microsoft.Office.Interop.Excel.Range = IAReporterClass.TheApplication.ActiveCell
        Dim rs As IARecordSet = theReport.Command_Renamed.Result.ResultGrid.GetDrillThrough(cell.Row - theReport.topRow - theReport.headerRows, cell.Column - theReport.leftColumn - theReport.headerColumns, 1000)
        If rs Is Nothing Then Return
        For Each f As IAField In rs.Fields
            grdRows.Columns.Add(f.Name, f.Name)
        Next
        While Not rs.EOF
            Dim values As New List(Of Object)
            For Each f As IAField In rs.Fields
                values.Add(f.Value)
            Next
            grdRows.Rows.Add(values.ToArray())
            rs.MoveNext()
        End While
    End Sub
End Class

''' <summary>Drill into: the member of the header cell is drilled in the report's drill mode.</summary>
Public Class frmDrillInto
    Inherits ReportDialog
    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Drill Into")
        AddField("", New Label With {.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Drill into the member at the active cell")})
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Dim r As clsSubReport = Reporter.GetActiveSubReport()
        If r IsNot Nothing Then DrillAtCell(r.drillMode)
    End Sub

    Friend Shared Sub DrillAtCell(ByVal mode As clsSubReport.eDrillModes)
        Dim r As clsSubReport = Reporter.GetActiveSubReport()
        If r Is Nothing Then Return
        Dim cell As Microsoft.Office.Interop.Excel.Range = IAReporterClass.TheApplication.ActiveCell
        Dim member As IAMember = r.session.FindMemberByName(r.memberAtCell(cell))
        If member Is Nothing Then Return
        Dim axis As IAAxisConstants = If(cell.Row < r.topRow + r.headerRows, IAAxisConstants.AXIS_COLUMNS, IAAxisConstants.AXIS_ROWS)
        Dim oldMode As clsSubReport.eDrillModes = r.drillMode
        r.drillMode = mode
        r.clearRange(False)
        r.drillOnMember(member, axis)
        r.drillMode = oldMode
        r.drawReport(False)
    End Sub
End Class

''' <summary>Drill across: the member of the header cell is drilled in parent-only mode.</summary>
Public Class frmDrillAcross
    Inherits ReportDialog
    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Drill Across")
        AddField("", New Label With {.Text = TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Show the member at the active cell with its children")})
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        frmDrillInto.DrillAtCell(clsSubReport.eDrillModes.eParentOnly)
    End Sub
End Class

''' <summary>The cube's actions on the member of the cell; the chosen one is run (a URL action opens).</summary>
Public Class frmRunAction
    Inherits ReportDialog
    Public theReportPart As Integer
    Public theReport As clsSubReport
    Private lstActions As ListBox = AddField("Actions", New ListBox, 120)
    Private actions As IAActions

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Actions")
    End Sub

    Private Sub frmRunAction_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        actions = New IAActions(theReport.session, theReport.memberAtCell(IAReporterClass.TheApplication.ActiveCell))
        For Each a As IAAction In actions
            lstActions.Items.Add(a.Name)
        Next
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        For Each a As IAAction In actions
            If a.Name = CStr(lstActions.SelectedItem) Then Process.Start(CStr(a.Content))
        Next
    End Sub
End Class

''' <summary>Inserts a row (or column) tuple: the member named is added to the report's axis.</summary>
Public Class frmInsertTuple
    Inherits ReportDialog
    Private isRow As Boolean
    Public edtMember As TextBox = AddField("Member", New TextBox)

    Public Sub New(ByVal forRow As Boolean, ByVal memberName As String, ByVal hint As Object)
        isRow = forRow
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, If(forRow, "Insert Row", "Insert Column"))
        edtMember.Text = memberName
    End Sub

    ''' <summary>A tuple can be inserted at a header cell of a report; otherwise the message says why.</summary>
    Public Function CanInsertTuple(ByRef message As String) As Boolean
        Dim r As clsSubReport = Reporter.GetActiveSubReport()
        If r Is Nothing OrElse Not r.connected Then
            message = TerminologyManager._MSG_(TerminologyManager.TextType.MESSAGE, "Select a cell of a report first")
            Return False
        End If
        If edtMember.Text = "" Then edtMember.Text = r.memberAtCell(IAReporterClass.TheApplication.ActiveCell)
        Return True
    End Function

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        Dim r As clsSubReport = Reporter.GetActiveSubReport()
        Dim member As IAMember = r.session.FindMemberByName(edtMember.Text)
        If member Is Nothing Then DialogResult = DialogResult.None : Return
        Dim axis As IAAxisConstants = If(isRow, IAAxisConstants.AXIS_ROWS, IAAxisConstants.AXIS_COLUMNS)
        Dim selection As IADimSelection = r.Command_Renamed.Axes(axis).DimSelections(member.Hierarchy.UniqueName)
        If selection Is Nothing Then DialogResult = DialogResult.None : Return
        r.pushUndo()
        selection.AddMember(member)
        If isRow Then r.insertedRows.Add(member.UniqueName) Else r.insertedColumns.Add(member.UniqueName)
        r.Command_Renamed.SelectionOutOfSync = True
    End Sub
End Class

''' <summary>
''' The links of the report at the active cell to the reporting-services (WRS) reports: OK links a
''' dimension of the report to a parameter of a WRS report, so that a slice change renders that report
''' with the member; Remove takes the listed link away.
''' </summary>
Public Class frmIARSLinks
    Inherits ReportDialog
    Public lstLinks As ListBox = AddField("Links", New ListBox, 100)
    Public WithEvents butRemove As Button = AddField("", New Button With {.Text = TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Remove")})
    Public cboDimension As ComboBox = AddField("Dimension", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Public WithEvents cboReport As ComboBox = AddField("Report", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Public cboParameter As ComboBox = AddField("Parameter", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Public edtPairs As TextBox = AddField("Members", New TextBox With {.Multiline = True}, 60)
    Private theReport As clsSubReport = CurrentSubReport()
    Private shownLinks As New List(Of AlteRo.RSLinking)

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Report Links")
        If theReport Is Nothing Then Return
        For Each d As IADimension In theReport.session.Dimensions
            If Not d.MeasureType Then cboDimension.Items.Add(d.UniqueName)
        Next
        For Each wrs As clsWRSReport In IAReporterClass.MainReport.WRSReports
            cboReport.Items.Add(wrs.name)
        Next
        ShowLinks()
    End Sub

    Private Function WRSReport() As clsWRSReport
        Return CType(IAReporterClass.MainReport.WRSReports(cboReport.SelectedIndex), clsWRSReport)
    End Function

    Private Sub ShowLinks()
        lstLinks.Items.Clear()
        shownLinks.Clear()
        For Each wrs As clsWRSReport In IAReporterClass.MainReport.WRSReports
            Dim links As AlteRo.RSLinking() = AlteRo.RSLinking.FindLinksToRS(theReport.session.Cube.CatalogName, theReport.cubeName, wrs.theRS.Report)
            If links Is Nothing Then Continue For
            For Each link As AlteRo.RSLinking In links
                shownLinks.Add(link)
                lstLinks.Items.Add(link.Dimension & " -> " & wrs.name & " " & link.ParameterName)
            Next
        Next
    End Sub

    Private Sub cboReport_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboReport.SelectedIndexChanged
        cboParameter.Items.Clear()
        cboParameter.Items.AddRange(WRSReport().theRS.ParametersForReport())
    End Sub

    Private Sub butRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butRemove.Click
        If lstLinks.SelectedIndex < 0 Then Return
        AlteRo.RSLinking.DeleteLinkToRS(shownLinks(lstLinks.SelectedIndex))
        ShowLinks()
    End Sub

    ''' <summary>The members go to the parameter by the pairs "member,value" (one a line), or as they are when there are none.</summary>
    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If theReport Is Nothing OrElse cboDimension.SelectedItem Is Nothing OrElse cboReport.SelectedItem Is Nothing OrElse cboParameter.SelectedItem Is Nothing Then Return
        Dim wrs As clsWRSReport = WRSReport()
        Dim link As AlteRo.RSLinking = wrs.theRS.CreateLinkToParameter(theReport.session.Cube.CatalogName, theReport.cubeName, CStr(cboDimension.SelectedItem), wrs.theRS.Report, CStr(cboParameter.SelectedItem))
        link.UseExactMatch = edtPairs.Text.Trim() = ""
        If Not link.UseExactMatch Then link.LinkListPairFromText(edtPairs.Text)
    End Sub
End Class

''' <summary>The properties of the WRS report on the active sheet: its server, report path and parameters ("Name=value;..."); OK renders it again with them.</summary>
Public Class frmWRSProperties
    Inherits ReportDialog
    Public edtServer As TextBox = AddField("Server", New TextBox)
    Public edtReport As TextBox = AddField("Report", New TextBox)
    Public edtParameters As TextBox = AddField("Parameters", New TextBox)
    Private theWRS As clsWRSReport = Reporter.GetWRSReportAtCell()

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Web Report Properties")
        If theWRS Is Nothing Then Return
        edtServer.Text = theWRS.serverURL
        edtReport.Text = theWRS.serverFilename
        Dim values As Hashtable = theWRS.theRS.CurrentParameters()
        If values Is Nothing Then Return
        For Each pair As DictionaryEntry In values
            edtParameters.Text &= CStr(pair.Key) & "=" & CStr(pair.Value) & ";"
        Next
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOK.Click
        If theWRS Is Nothing Then Return
        If edtServer.Text <> theWRS.serverURL Then
            theWRS.serverURL = edtServer.Text
            theWRS.theRS.Url = edtServer.Text
        End If
        If edtReport.Text <> theWRS.serverFilename Then
            theWRS.serverFilename = edtReport.Text
            theWRS.theRS.ChangeReportPath(edtReport.Text)
        End If
        Reporter.RenderWRSReport(theWRS, edtParameters.Text)
    End Sub
End Class

''' <summary>
''' The layout pane: the dimensions on each axis of the report at the active cell. A dimension picked
''' in a list is moved to rows, columns or the filter with the buttons; it comes with its top member
''' (its children on rows and columns, the member itself as the filter), and the report is drawn again.
''' </summary>
Public Class frmLayout
    Inherits Form
    Public lstFilter As New ListBox
    Public lstRows As New ListBox
    Public lstColumns As New ListBox
    Public WithEvents butToRows As New Button With {.Text = "Rows"}
    Public WithEvents butToColumns As New Button With {.Text = "Columns"}
    Public WithEvents butToFilter As New Button With {.Text = "Filter"}
    Private theReport As clsSubReport

    Public Sub New()
        Text = TerminologyManager._MSG_(TerminologyManager.TextType.CAPTION, "Report Layout")
        ClientSize = New System.Drawing.Size(300, 364)
        lstFilter.SetBounds(8, 8, 284, 100)
        lstRows.SetBounds(8, 116, 284, 100)
        lstColumns.SetBounds(8, 224, 284, 100)
        butToFilter.SetBounds(8, 332, 90, 24)
        butToRows.SetBounds(105, 332, 90, 24)
        butToColumns.SetBounds(202, 332, 90, 24)
        Controls.AddRange(New Control() {lstFilter, lstRows, lstColumns, butToFilter, butToRows, butToColumns})
    End Sub

    ''' <summary>Fills the pane from the report at the active cell.</summary>
    Public Sub setupAdhoc(ByVal reset As Boolean)
        lstRows.Items.Clear() : lstColumns.Items.Clear() : lstFilter.Items.Clear()
        theReport = New IAReporterClass().GetActiveSubReport()
        If theReport Is Nothing OrElse theReport.Command_Renamed Is Nothing Then Return
        Text = theReport.title
        Fill(lstRows, theReport.Command_Renamed.Axes(IAAxisConstants.AXIS_ROWS))
        Fill(lstColumns, theReport.Command_Renamed.Axes(IAAxisConstants.AXIS_COLUMNS))
        Fill(lstFilter, theReport.Command_Renamed.Axes(IAAxisConstants.AXIS_FILTER))
    End Sub

    Private Shared Sub Fill(ByVal list As ListBox, ByVal axis As IAAxis)
        For Each selection As IADimSelection In axis.DimSelections
            list.Items.Add(selection.Dimension.UniqueName)
        Next
    End Sub

    Private Sub butToRows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butToRows.Click
        MoveSelected(IAAxisConstants.AXIS_ROWS)
    End Sub

    Private Sub butToColumns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butToColumns.Click
        MoveSelected(IAAxisConstants.AXIS_COLUMNS)
    End Sub

    Private Sub butToFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butToFilter.Click
        MoveSelected(IAAxisConstants.AXIS_FILTER)
    End Sub

    Private Shared Function OnAxis(ByVal axis As IAAxis, ByVal dimensionName As String) As IADimSelection
        For Each selection As IADimSelection In axis.DimSelections
            If selection.Dimension.UniqueName = dimensionName Then Return selection
        Next
        Return Nothing
    End Function

    Private Sub MoveSelected(ByVal axis As IAAxisConstants)
        Dim picked As Object = If(lstFilter.SelectedItem, If(lstRows.SelectedItem, lstColumns.SelectedItem))
        If theReport Is Nothing OrElse picked Is Nothing Then Return
        Dim command As IACommand = theReport.Command_Renamed
        theReport.clearRange(False)
        theReport.pushUndo()
        If OnAxis(command.Axes(axis), CStr(picked)) Is Nothing Then command.MoveDimension(CStr(picked), axis, 0, Nothing)
        Dim selection As IADimSelection = OnAxis(command.Axes(axis), CStr(picked))
        Dim top As IAMember = selection.Dimension.DefaultHierarchy.DefaultMember
        selection.isInQuery = True
        selection.RemoveAll()
        ' The filter (slice) member is held in the selection's member set, where the slice navigation reads it.
        If axis = IAAxisConstants.AXIS_FILTER Then
            Dim slice As IAMemberSet = command.Session.CreateMemberSet()
            slice.Add(top)
            selection.MemberSet = slice
        Else
            selection.AddChildren(top)
        End If
        command.SelectionOutOfSync = True
        theReport.drawReport(False)
        setupAdhoc(False)
    End Sub
End Class
