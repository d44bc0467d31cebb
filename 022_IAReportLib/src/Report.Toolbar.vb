' Builds the add-in's three legacy Office command bars and handles their button and box events for
' the report. addToolbar first deletes any bars left from an earlier run. It then creates the
' main, slice-navigation and row/column paging bars, gives each button an icon through
' setToolbarIcon, and stores several control references on iareporter so other code can enable
' them and read their state. Slice handlers find the member behind the active cell, call
' CallBeforeSliceChange, replace that hierarchy's filter-axis selection with one member, then call
' DoChangeSlice. Paging handlers move the report's row or column page and redraw it.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Imports IAEngine
Imports IAReportClasses
Imports ValmeVex.Client
Imports ValmeVex.Branding
Imports ValmeVex.Utility
Imports ad = ValmeVex.AdomdProxy

Partial Public NotInheritable Class Report
	Inherits AddInBase

	Implements Extensibility.IDTExtensibility2
    Implements IRibbonExtensibility
    Implements ICustomTaskPaneConsumer

    ''' <summary>
    ''' Recreates the main, slice and row/column command bars each time it runs, so a second call
    ''' does not leave duplicate bars behind. Controls are added left to right in the order shown.
    ''' The Handles clauses below require these fields to be WithEvents, so assigning them here is
    ''' what connects the Click and Change handlers.
    ''' </summary>
    Private Sub addToolbar(ByVal x As Boolean)

        Dim i As Integer
        Dim doit As Boolean = False
        Dim TBS As CommandBar
        'removing the old toolbar

        For i = iareporter.TheApplication.CommandBars.Count To 1 Step -1
            ' Walks from Count down to 1 because Delete removes the bar and shifts the indices of
            ' later bars; counting upward would skip the bar after each deleted one. Bars named by
            ' BrandingManager and any whose name begins with IAWRS are removed.
            doit = False
            If iareporter.TheApplication.CommandBars(i).Name = BrandingManager.mainToolbar Then doit = True
            If iareporter.TheApplication.CommandBars(i).Name = BrandingManager.sliceToolbar Then doit = True
            If iareporter.TheApplication.CommandBars(i).Name = BrandingManager.rowColToolbar Then doit = True
            If iareporter.TheApplication.CommandBars(i).Name.StartsWith("IAWRS") Then doit = True

            If doit Then iareporter.TheApplication.CommandBars(i).Delete()
        Next

        ' The main bar holds New Report, Report Wizard and Report Layout; only the last two are
        ' also published on iareporter.
        TBS = iareporter.TheApplication.CommandBars.Add(BrandingManager.mainToolbar)

        tbbNew = TBS.Controls.Add

        With tbbNew
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "New Report") 'CAI00000102
        End With
        ' The last argument of setToolbarIcon is a built-in FaceId used only on older hosts;
        ' Wizard and Layout both pass 995, so on such versions they show the same face.
        setToolbarIcon(tbbNew, "newreport.bmp", "newreport_mask.bmp", 498)


        tbbWizard = TBS.Controls.Add

        With tbbWizard
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Report Wizard") 'CAI00000102
            .Enabled = True
        End With
        setToolbarIcon(tbbWizard, "wizard.bmp", "wizard_mask.bmp", 995)
        iareporter.tbbLayoutWizard = tbbWizard

        tbbLayout = TBS.Controls.Add

        With tbbLayout
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Report Layout")
            .Enabled = True
        End With
        setToolbarIcon(tbbLayout, "reportlayout.bmp", "reportlayout_mask.bmp", 995)
        iareporter.tbbTheRepLayout = tbbLayout

        Dim SLTBS As CommandBar

        ' The slice bar reference goes to iareporter.TheSliceToolbar; its four navigation buttons
        ' and the Member edit box all start disabled.
        SLTBS = iareporter.TheApplication.CommandBars.Add(BrandingManager.sliceToolbar)

        iareporter.TheSliceToolbar = SLTBS

        tbbPrevious = SLTBS.Controls.Add

        With tbbPrevious
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Previous Sibling")
            .Enabled = False
        End With
        setToolbarIcon(tbbPrevious, "left.bmp", "left_mask.bmp", 132)

        tbbNext = SLTBS.Controls.Add

        With tbbNext
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Next Sibling")
            .Enabled = False
        End With
        setToolbarIcon(tbbNext, "right.bmp", "right_mask.bmp", 133)

        tbbUp = SLTBS.Controls.Add

        With tbbUp
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Parent Member")
            .Enabled = False
        End With
        setToolbarIcon(tbbUp, "up.bmp", "up_mask.bmp", 134)

        tbbDown = SLTBS.Controls.Add

        With tbbDown
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Child Member")
            .Enabled = False
        End With
        setToolbarIcon(tbbDown, "down.bmp", "down_mask.bmp", 135)

        ' msoControlEdit gives a free-text box whose Change event passes the typed text to
        ' SliceMemberChange in tbbSliceName_Change.
        tbbSliceName = SLTBS.Controls.Add(MsoControlType.msoControlEdit)

        With tbbSliceName
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Member")
            .Enabled = False
        End With

        Dim COLTBS As CommandBar

        ' The row/column bar carries the Rows/Columns selector, four paging buttons and the
        ' page-number box, all created disabled.
        COLTBS = iareporter.TheApplication.CommandBars.Add(BrandingManager.rowColToolbar)

        iareporter.TheRowColToolbar = COLTBS

        'Create PUCOL now!
        tbbRowColWhat = COLTBS.Controls.Add(MsoControlType.msoControlDropdown)

        ' ListIndex on a command bar combo box is 1-based, so 1 selects Rows; tbbRowColPage_Change
        ' treats ListIndex 1 as rows and any other value as columns.
        With tbbRowColWhat
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Navigate by Rows/Columns")
            .AddItem("Rows")
            .AddItem("Columns")
            .ListIndex = 1
            .Enabled = False
        End With

        'Assign this puCOL to the Report Globals
        iareporter.TheRowColToolbarDropdown = tbbRowColWhat

        tbbFirst = COLTBS.Controls.Add

        With tbbFirst
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Top Page")
            setToolbarIcon(tbbFirst, "topPage.bmp", "topPage_mask.bmp", 573)
            .Enabled = False
        End With

        tbbFirstSubSet = COLTBS.Controls.Add

        With tbbFirstSubSet
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "First Page")
            setToolbarIcon(tbbFirstSubSet, "first.bmp", "first_mask.bmp", 154)
            .Enabled = False
        End With
        ' The first, previous and next page buttons are published on iareporter; the Top Page
        ' button is not.
        iareporter.gtbbFirstSubSet = tbbFirstSubSet

        tbbPreviousSubSet = COLTBS.Controls.Add

        With tbbPreviousSubSet
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Previous Page")
            setToolbarIcon(tbbPreviousSubSet, "previous.bmp", "previous_mask.bmp", 155)
            .Enabled = False
        End With
        iareporter.gtbbPreviousSubSet = tbbPreviousSubSet


        tbbNextSubSet = COLTBS.Controls.Add

        With tbbNextSubSet
            .Style = MsoButtonStyle.msoButtonIcon
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Next Page")
            setToolbarIcon(tbbNextSubSet, "next.bmp", "next_mask.bmp", 156)
            .Enabled = False
        End With
        iareporter.gtbbNextSubSet = tbbNextSubSet

        'Create the page number box and add it to the Excel toolbar
        tbbRowColPage = COLTBS.Controls.Add(MsoControlType.msoControlEdit)

        With tbbRowColPage
            .Caption = TerminologyManager._MSG_(TerminologyManager.TextType.TT6_CAPTION, "Current Page Number")
            .Enabled = False
            ' Width 130 leaves room for text such as "Page 12 of 140", which tbbRowColPage_Change
            ' writes back into this box.
            .Width = 130
        End With
        iareporter.TheRowColPageEdit = tbbRowColPage
        'End New Column Paging Comboboxes

        loadTBDetails(COLTBS)
        ' Each finished bar goes through loadTBDetails, the row/column bar first and the main bar
        ' last.
        loadTBDetails(SLTBS)
        loadTBDetails(TBS)

    End Sub

#Region " Commandbars Handlers "

    ''' <summary>
    ''' Chooses how a button gets its icon from the host version string. For "10.0", or any version
    ''' whose numeric prefix is 11 or more (Val("12.0") gives 12), it loads the named bitmap and
    ''' mask from this assembly's embedded resources and converts them with
    ''' ImageAxHost.ImageToPictureDisp. Otherwise it sets FaceId to xl2000Index, and -1 leaves the
    ''' face unchanged.
    ''' </summary>
    Private Sub setToolbarIcon(ByVal tbb As CommandBarButton, ByVal bitmap As String, ByVal mask As String, ByVal xl2000Index As Integer)

        If iareporter.TheApplication.Version = "10.0" _
       OrElse Val(iareporter.TheApplication.Version) >= 11 _
       Then
            Dim assy As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' FullName reads "Name, Version=..., Culture=...", so the text before the first comma
            ' is the simple name. Resources are looked up as that name, a dot, then the file, e.g.
            ' "<simple name>.left.bmp". The bitmap must be embedded under exactly that name, or
            ' GetManifestResourceStream returns Nothing and Image.FromStream throws.
            Dim assemblyName As String = assy.FullName.Substring(0, assy.FullName.IndexOf(","))

            Dim resourceStream As System.IO.Stream = assy.GetManifestResourceStream(assemblyName & "." & bitmap)
            ' The images are not disposed: a picture may keep its image (ImageAxHost's managed picture).
            Dim img As System.Drawing.Image
            img = System.Drawing.Image.FromStream(resourceStream)
            tbb.Picture = ImageAxHost.ImageToPictureDisp(img)
            resourceStream.Close()

            ' The mask bitmap is loaded the same way into Mask; it supplies the icon's transparent
            ' areas, so Picture and Mask are set as a pair.
            resourceStream = assy.GetManifestResourceStream(assemblyName & "." & mask)
            img = System.Drawing.Image.FromStream(resourceStream)
            tbb.Mask = ImageAxHost.ImageToPictureDisp(img)
            resourceStream.Close()
        Else
            If xl2000Index <> -1 Then tbb.FaceId = xl2000Index
        End If

    End Sub

    ' Main toolbar click handlers
    Private Sub tbbNew_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbNew.Click
        ' In edit mode the message text is iareporter.EditMessage passed through
        ' TerminologyManager; otherwise the click goes straight to iareporter.PIAConnect with
        ' False.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            iareporter.PIAConnect(False)
        End If
    End Sub

    'Navigate Down
    Private Sub tbbDown_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbDown.Click
        Dim member As IAUserSession.IAMember
        Dim memberSet As IAUserSession.IAMemberSet
        Dim r As clsSubReport

        ' r is not set in this handler; it is passed to getSliceMemberFromCell, and everything
        ' after uses r.session and r.Command_Renamed. That call must therefore supply the
        ' sub-report for the active cell along with its slice member.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage)), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            member = getSliceMemberFromCell(r)
            If IsNothing(member) Then
                MessageBox.Show(My.Resources.ReportResources.SliceNavigationNoSliceSelected, My.Resources.ReportResources.SliceMemberNavigation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' With no children, as on a leaf member, the selection is left alone and an
            ' information box is shown instead. CallBeforeSliceChange is called before the filter
            ' selection is replaced, so it runs while the current member is still selected.
            If member.GetChildrenCount() > 0 Then
                iareporter.CallBeforeSliceChange(r)

                'Gets the 1st child of the current member
                member = member.GetChildren(0, 1).Item(0)
                ' A fresh member set from the report's own session holds only the child, so the
                ' slice becomes exactly one member. The DimSelections entry is keyed by the
                ' child's hierarchy name, which is the same hierarchy as the original member.
                memberSet = r.session.CreateMemberSet()
                'Adds the child to a set
                memberSet.Add(member)
                'Changes the selection
                r.Command_Renamed.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(member.Hierarchy.Name).MemberSet = memberSet
                iareporter.DoChangeSlice(r)
            Else
                MessageBox.Show(My.Resources.ReportResources.SliceNavigationNoChild, My.Resources.ReportResources.SliceMemberNavigation, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    'Navigate in next position on this level
    Private Sub tbbNext_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbNext.Click
        Dim member As IAUserSession.IAMember
        Dim newMember As IAUserSession.IAMember
        Dim memberSet As IAUserSession.IAMemberSet
        Dim newMemberSet As IAUserSession.IAMemberSet
        Dim r As clsSubReport

        ' Next and Previous follow the same steps and differ only in Lead(1) versus Lag(1).
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            member = getSliceMemberFromCell(r)

            If Not IsNothing(member) Then
                ' The neighbour comes from a set expression built around member.Name: for a member
                ' named N the string is "{N.Lead(1)}", the next member on the same level. At the
                ' last member the set is empty, Count is not 1, and the click changes nothing and
                ' shows no message. SetupPagingButtons is called after the change, which the Up
                ' and Down handlers do not do.
                newMemberSet = r.session.CreateMemberSetFromString("{" & member.Name & ".Lead(1)}")
                If newMemberSet.Count = 1 Then
                    newMember = newMemberSet(0)
                    memberSet = r.session.CreateMemberSet()
                    'Adds the member to a set
                    memberSet.Add(newMember)
                    ' The before-change hook only runs once a neighbour exists. The hierarchy's
                    ' selection on the filter axis is then replaced by that single member before
                    ' DoChangeSlice applies it.
                    iareporter.CallBeforeSliceChange(r)
                    'Changes the selection
                    r.Command_Renamed.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(member.Hierarchy.Name).MemberSet = memberSet
                    iareporter.DoChangeSlice(r)
                    iareporter.SetupPagingButtons()
                End If

            Else
                MessageBox.Show(My.Resources.ReportResources.SliceNavigationNoSliceSelected, My.Resources.ReportResources.SliceMemberNavigation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
    End Sub

    'Navigate in previous position on this level
    Private Sub tbbPrevious_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbPrevious.Click
        Dim member As IAUserSession.IAMember
        Dim newMember As IAUserSession.IAMember
        Dim memberSet As IAUserSession.IAMemberSet
        Dim newMemberSet As IAUserSession.IAMemberSet
        Dim r As clsSubReport

        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            member = getSliceMemberFromCell(r)

            If Not IsNothing(member) Then
                ' Lag(1) yields the member before this one on the same level; at the first member
                ' the set is empty and nothing changes.
                newMemberSet = r.session.CreateMemberSetFromString("{" & member.Name & ".Lag(1)}")
                If newMemberSet.Count = 1 Then
                    newMember = newMemberSet(0)
                    memberSet = r.session.CreateMemberSet()
                    memberSet.Add(newMember)
                    iareporter.CallBeforeSliceChange(r)
                    r.Command_Renamed.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(member.Hierarchy.Name).MemberSet = memberSet
                    iareporter.DoChangeSlice(r)
                    iareporter.SetupPagingButtons()
                End If

            Else
                MessageBox.Show(My.Resources.ReportResources.SliceNavigationNoSliceSelected, My.Resources.ReportResources.SliceMemberNavigation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
    End Sub

    'Navigate Up
    Private Sub tbbUp_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbUp.Click
        Dim member As IAUserSession.IAMember
        Dim memberSet As IAUserSession.IAMemberSet
        Dim r As clsSubReport

        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            member = getSliceMemberFromCell(r)
            If IsNothing(member) Then
                MessageBox.Show(My.Resources.ReportResources.SliceNavigationNoSliceSelected, My.Resources.ReportResources.SliceMemberNavigation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' At the top of the hierarchy ParentMember is Nothing, and a no-parent message is
            ' shown instead. The hook runs before member is reassigned to the parent, and the
            ' hierarchy name for the DimSelections key is then read from the parent.
            If Not (member.ParentMember Is Nothing) Then
                iareporter.CallBeforeSliceChange(r)
                member = member.ParentMember
                memberSet = r.session.CreateMemberSet()
                memberSet.Add(member)
                r.Command_Renamed.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(member.Hierarchy.Name).MemberSet = memberSet
                iareporter.DoChangeSlice(r)
            Else
                MessageBox.Show(My.Resources.ReportResources.SliceNavigationNoParent, My.Resources.ReportResources.SliceMemberNavigation, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

#Region "SubSet Navigation commands"

    'First Page Click
    Private Sub tbbFirstSubSet_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbFirstSubSet.Click
        ' The three page buttons share one shape: refuse in edit mode, move the subset with
        ' moveSubSet, then call SetupPagingButtons so the buttons' state follows the new position.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            moveSubSet(eSubSetActions.SUB_FIRST)
            iareporter.SetupPagingButtons()
        End If
    End Sub

    'Next Page Click
    Private Sub tbbNextSubSet_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbNextSubSet.Click
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            moveSubSet(eSubSetActions.SUB_NEXT)
            iareporter.SetupPagingButtons()
        End If
    End Sub

    'Previous Page Click
    Private Sub tbbPreviousSubSet_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles tbbPreviousSubSet.Click
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        Else
            moveSubSet(eSubSetActions.SUB_PREVIOUS)
            iareporter.SetupPagingButtons()
        End If
    End Sub

#End Region

    'Slice Toolbar
    Private Sub tbbSliceName_Change(ByVal Ctrl As CommandBarComboBox) Handles tbbSliceName.Change
        ' Unlike the other handlers there is no edit-mode check here. Empty text returns at once;
        ' when SliceMemberChange returns True the box is emptied.
        If tbbSliceName.Text = "" Then Exit Sub 'do nothing

        'if SliceMemberChange fails then clear the dropdown
        If SliceMemberChange(tbbSliceName.Text) Then tbbSliceName.Text = ""
    End Sub

    'New Column Combobox Handlers
    Private Sub tbbRowColPage_Change(ByVal Ctrl As CommandBarComboBox) Handles tbbRowColPage.Change

        ' Edit mode blocks page changes as it does for the buttons. The text is then read as a
        ' page number, applied to rows or columns according to tbbRowColWhat, and written back in
        ' "Page N" form.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.TT5_MESSAGE, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'CAI00000101
            Exit Sub
        End If


        Dim pagetext As String
        Dim newtext As String
        Dim PageString As String
        Dim thisReport As String

        'For Interactive Insert Sheet code use activeSheet
        'Set the report object as the activesheet, Page Toolbar Edit Combo only matters when
        'the active sheet contains an IA Report, use the Activesheet Object
        Dim pageno As Integer
        Dim l_Report As clsSubReport
        ' newtext and tbbRowColPage.Text hold the same string; the prefix test reads the box, and
        ' the substring is taken from newtext.
        newtext = tbbRowColPage.Text

        If tbbRowColPage.Text = "" Then Exit Sub

        'if there is a report at the active cell
        thisReport = iareporter.GetReportAtCell(Nothing)
        ' An empty name means the active cell is not inside a report, so the typed page is ignored
        ' and the box keeps what was typed.
        If thisReport = "" Then
            'Selected a blank cell
            Exit Sub
        End If

        ' The sub-report is looked up by that name in iareporter.MainReport.
        l_Report = iareporter.MainReport.itemByName(thisReport)
        Try
            'Takes Care of truncation for display
            'strip of Page and return the remainder to page no.
            If UCase(Left(tbbRowColPage.Text, 4)) = "PAGE" Then
                ' The prefix test is case-insensitive and the cut drops the first four characters,
                ' so "page 7" becomes " 7". Convert.ToInt32 accepts the leading space, giving 7. A
                ' remainder that is not a plain integer throws, and the Catch below shows the
                ' message.
                PageString = newtext.Substring(4)
                pageno = Convert.ToInt32(PageString)
            Else
                pageno = Convert.ToInt32(tbbRowColPage.Text)
            End If
            'if Rows is selected then change the page on the rows
            'otherwise we are working with columns

            If tbbRowColWhat.ListIndex = 1 Then
                'Rows
                If (pageno < 0) Then pageno = 0

                ' Negative pages are clamped to 0 before this test. The report is cleared and
                ' redrawn only when the page differs from OnRowPage, with screenOff and screenOn
                ' around the redraw. Example: on row page 2, typing "5" calls AdvanceToRowPage(5)
                ' and redraws. If OnRowPage then reads 5, the box shows "Page 5", or "Page 5 of 9"
                ' when IACommand.IsPaging is set and maxRowPages is 9.
                If pageno <> (l_Report.Command_Renamed.OnRowPage) Then
                    l_Report.Command_Renamed.AdvanceToRowPage(pageno) 'Change Current Row Page Number
                    screenOff()
                    l_Report.clearRange(False)
                    l_Report.drawReport(False)
                    screenOn()
                End If
                ' The text is rebuilt from OnRowPage read after the move, not from the typed
                ' number, so the box shows the page the command itself reports.
                pagetext = "Page " + l_Report.Command_Renamed.OnRowPage().ToString
                If IAUserCommand.IACommand.IsPaging Then
                    pagetext = pagetext + " of " + l_Report.maxRowPages.ToString
                End If
                tbbRowColPage.Text = pagetext
            Else

                'Columns
                If (pageno < 0) Then pageno = 0
                ' The column branch mirrors the row branch, using OnColumnPage,
                ' AdvanceToColumnPage and maxColPages.
                If pageno <> l_Report.Command_Renamed.OnColumnPage Then
                    l_Report.Command_Renamed.AdvanceToColumnPage(pageno)
                    screenOff()
                    l_Report.clearRange(False)
                    l_Report.drawReport(False)
                    screenOn()
                End If
                pagetext = "Page " + l_Report.Command_Renamed.OnColumnPage.ToString
                If IAUserCommand.IACommand.IsPaging Then
                    pagetext = pagetext + " of " + l_Report.maxColPages.ToString
                End If
                tbbRowColPage.Text = pagetext

            End If

        Catch ex As Exception
            ' screenOn runs here as well, so a failure between screenOff and screenOn does not
            ' leave screen updating off; the exception's own message is shown as-is.
            screenOn()
            MessageBox.Show(ex.Message, TerminologyManager._MSG_(TerminologyManager.TextType.TT4_ERROR, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try


    End Sub

#End Region

End Class
