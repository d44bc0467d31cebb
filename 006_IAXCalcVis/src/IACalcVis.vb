' Acts as an Excel COM add-in that registers itself on connection, fills the shared state in
' CalcVis and adds a "Calculation Viewer" button to the cell right-click menu. Clicking that
' button maps the active cell to a tuple and its report session. When any page dimension resolves
' to other than exactly one member, it refuses; otherwise it opens frmViewCalc modally with that
' tuple and session. theApplication must be assigned before AddMenu runs, because both AddMenu and
' the click handler read it. Disconnection resets the whole Cell command bar and drops the shared
' references.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports Extensibility
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports IAEngine
Imports IAEngine.IAUserSession
#End Region

''' <summary>
''' ProgId and ComVisible let Excel find and load the class through COM by that name.
''' </summary>
<ProgId("IAXCalcVis.IACalcVis"), ComVisible(True)> _
Public NotInheritable Class IACalcVis
    Inherits ValmeVex.Client.AddInBase
    Implements IDTExtensibility2

#Region "Private Variables"

    ' Add the CommandBarButtons here for the menu;
    Public WithEvents mnuViewFormula As Microsoft.Office.Core.CommandBarButton

    Public WithEvents mnuCVHelpAbout As Microsoft.Office.Core.CommandBarButton

#End Region

#Region "Event Methods"

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements IDTExtensibility2.OnBeginShutdown

    End Sub

#End Region

#Region "Methods"

    Public Overrides ReadOnly Property AddInType() As ValmeVex.Client.AddIns.AddInEnum
        Get
            Return ValmeVex.Client.AddIns.AddInEnum.IACalcVis
        End Get
    End Property

    Public Overrides ReadOnly Property AddInAssembly() As System.Reflection.Assembly
        Get
            Return Reflection.Assembly.GetExecutingAssembly
        End Get
    End Property

    ''' <summary>
    ''' The order matters: the add-in registers, creates the shared objects and casts the host to
    ''' theApplication, and only then calls AddMenu, which reads theApplication. If AddMenu returns
    ''' False, the product flags keep their default False values.
    ''' </summary>
    Public Sub OnConnection(ByVal xlApplication As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection
        Try
            IADebug.WriteLine("IACalcVis:OnConnection, CalcVis Addin OnConnection Starting")

            ValmeVex.Client.AddIns.RegisterAddIn(Me)

            theForms = New IAForms.IAForms
            theApplication = CType(xlApplication, Microsoft.Office.Interop.Excel.Application)
            iaf = New IAReportClasses.IAFunctions

            If Not (AddMenu()) Then
                Exit Sub
            Else
                productIsEval = False
                productIsFull = True
            End If

        Catch ex As Exception
            ' Any failure is first shown to the user with its stack trace and then reported. The
            ' exception is not rethrown, so Excel's connect call returns normally.
            System.Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            IAReport.__e(ex, Me, IAEngineEnum.IAExceptionCodes.VBRichTextError, "IAXCalcvis.vb", "OnConnection", True)
        End Try
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection
        Try
            ' There is no way to determine who the actual owner of the cell's menu is if several XLAs use it,
            ' So we play it safe and remove all our modifications
            theApplication.CommandBars.Item("Cell").Reset()
            theApplication = Nothing
            theForms = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements IDTExtensibility2.OnStartupComplete

    End Sub

    ''' <summary>
    ''' Returns True only after the button has been added. Before Excel 12, it requires the branded
    ''' main menu on the first command bar, matched by caption or by the tag "mnuIA" and searched
    ''' from last to first. From Excel 12 on, it requires the registry "Menus" value to be true.
    ''' </summary>
    Private Function AddMenu() As Boolean
        Dim i As Integer
        Dim ctb As Microsoft.Office.Core.CommandBar
        Dim mnuHelp As Microsoft.Office.Core.CommandBarControl

        If theApplication.Version < 12 Then
            ' Find Altalix Menu 
            For i = theApplication.CommandBars.Item(1).Controls.Count To 1 Step -1
                If theApplication.CommandBars.Item(1).Controls.Item(i).Caption = ValmeVex.Branding.BrandingManager.mainMenu OrElse theApplication.CommandBars.Item(1).Controls.Item(i).Tag = "mnuIA" Then
                    mnuHelp = theApplication.CommandBars.Item(1).Controls.Item(i)
                    Exit For
                End If
            Next
            ' Exit Function returns the default False, so OnConnection stops without setting the
            ' product flags. mnuHelp serves only as a presence check.
            If mnuHelp Is Nothing Then Exit Function

        Else

            Dim iar As New IAReportClasses.IAReporterClass
            ' The value is written into iar.ShowMenus by reference with a default of False, so a
            ' missing "Menus" value keeps the menu hidden.
            iar.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Menus", False, iar.ShowMenus)
            If Not (iar.ShowMenus) Then
                Return False
            End If

        End If


        ' Create a new sub menu
        ctb = theApplication.CommandBars.Item("Cell")
        ' A new button is added on every successful connection. OnDisconnection's Reset is what
        ' removes it again.
        mnuViewFormula = ctb.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton)
        mnuViewFormula.Caption = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.QA, "Calculation Viewer")
        mnuViewFormula.Tag = "mnuViewFormula"

        Return True
    End Function

    Private Sub mnuViewFormula_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuViewFormula.Click
        ' Make sure they really clicked on a cell in the report
        Dim theCell As Excel.Range = theApplication.ActiveCell
        ' The tuple comes from ActiveCell, but any multi-cell selection makes the handler exit
        ' silently.
        If theApplication.Selection.Cells.Count <> 1 Then
            Exit Sub
        End If
        ' Get the tuple for the cell clicked on
        Dim iaf As New IAReportClasses.IAFunctions
        Dim theTuple As Object() = iaf.TupleForCell(theCell)

        If Not (theTuple Is Nothing) Then

            'Modify so that the multiple page members will break the functionality here.  We don't want this to
            'occur so the above code was introduced to tell the user and skip their request
            Dim theRpt As String = iaf.reportAtCell(theCell)
            Dim theSess As IAEngine.IAUserSession.IASession = iaf.getSession(theRpt)
            ' In the tuple, index 8 holds the page dimension count and the member names sit every
            ' third slot from index 10. For example, a count of 2 reads indices 10 and 13.
            Dim pageDimCount As Integer = theTuple(8)

            Dim Mult As Boolean = False
            For i As Integer = 0 To pageDimCount - 1
                Dim pageMemberName As String = theTuple((i * 3) + 10)
                Dim pageMember As IAEngine.IAUserSession.IAMember = theSess.FindSchemaMemberByName(pageMemberName)
                ' A name that is not a schema member is treated as a named set. A missing set, an
                ' exception, or a set whose expression resolves to a count other than 1 sets Mult.
                ' For example, a named set of 3 members blocks the viewer.
                If pageMember Is Nothing Then
                    'if we are here, then the page member we pulled from the page dimension is named set
                    Try

                        Dim theNamedSet As IANamedSet = theSess.NamedSets.Item(pageMemberName)     'REFERENCING NAMESETS ON A REPORT SESSION THROWS EXECPTION
                        If Not (theNamedSet Is Nothing) Then
                            Dim theMemberSet As IAMemberSet = theSess.CreateMemberSetFromString(theNamedSet.ExpressionString)
                            If theMemberSet.Count <> 1 Then
                                Mult = True
                            End If
                        Else
                            Mult = True
                        End If
                    Catch ex As Exception
                        Mult = True
                    End Try
                End If

            Next


            'Test move to Make sure we are using one member at a time 
            If Mult Then
                System.Windows.Forms.MessageBox.Show(ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Exception, "You cannot use the calculation viewer when you have multiple members selected in the page"), ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Error, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If


            Dim frm As frmViewCalc

            ' The tuple is assigned before setSession, and ShowDialog blocks Excel until the
            ' viewer closes.
            frm = New frmViewCalc
            frm.theTuple = theTuple
            frm.setSession(theSess)
            frm.ShowDialog()
        Else
            ' A Nothing tuple means the cell is not a report data cell.
            System.Windows.Forms.MessageBox.Show(ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Exception, "Please select a data cell to view formulas"), ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Error, "View Formula"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
    End Sub

    Private Sub mnuCVHelpAbout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuCVHelpAbout.Click
    End Sub

#End Region

End Class
