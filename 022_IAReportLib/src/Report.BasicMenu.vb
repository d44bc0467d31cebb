' Builds the add-in's classic Excel menu and handles clicks on its menu buttons for creating and
' opening reports. addBasicMenu first removes any earlier copy of the top popup from the first
' command bar. It then rebuilds the tree of popups and buttons under that popup, tagging each
' control with its own name and recording it in iareporter.MenuItems. Three handlers check
' iareporter.InEditMode first and stop with a message when it is set; otherwise they pass the work
' to iareporter through PIAConnect or Open35Report. Opening a saved report query runs
' OpenIAReportQuery followed by UpdateToolbaronReportOpen.
Imports IAReportClasses
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports ValmeVex.Utility
Imports ValmeVex.Branding

Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase
    Implements Extensibility.IDTExtensibility2, IRibbonExtensibility, ICustomTaskPaneConsumer

    ' Excel Toolbar Menu Option Command Bar Objects

    Private Sub addBasicMenu()

        ' lCount is the lowest index the cleanup loop visits, since command bar controls are
        ' numbered from 1.
        Dim lCount As Integer
        Dim i As Integer
        'mnuIA
        lCount = 1

        ' The loop walks from the last index down to 1, so deleting a control never shifts an
        ' index still to be visited; walking upward would skip the control after each deleted one.
        ' For example, with 5 controls where 3 and 5 are tagged, 5 is deleted first, then 3,
        ' leaving 3 controls.
        For i = iareporter.TheApplication.CommandBars.Item(1).Controls.Count To lCount Step -1
            If iareporter.TheApplication.CommandBars.Item(1).Controls(i).Tag = "mnuIA" Then
                iareporter.TheApplication.CommandBars.Item(1).Controls(i).Delete()
            End If
        Next

        ' MenuItems is replaced rather than cleared, so afterwards it holds only the controls made
        ' by this call, appended in creation order.
        iareporter.MenuItems = New ArrayList

        ' Before is set to the current control count, so the popup goes in just ahead of the bar's
        ' last control: with 10 controls it lands at position 10 and the old tenth moves to 11.
        ' Temporary True makes Office drop the popup when Excel closes, so it must be built again
        ' on the next start.
        mnuIA = iareporter.TheApplication.CommandBars.Item(1).Controls.Add(MsoControlType.msoControlPopup, , , iareporter.TheApplication.CommandBars.Item(1).Controls.Count, True)

        mnuIA.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, BrandingManager.mainMenu)
        ' The cleanup loop above looks for this tag, so changing it would leave a duplicate menu
        ' each time this method runs again.
        mnuIA.Tag = "mnuIA"
        mnuIA.OnAction = "menuClicked"
        iareporter.MenuItems.Add(mnuIA)

        ' Controls added without a position go to the end of their parent, so the order of the
        ' blocks below is the order seen on screen.
        mnuIAEdit = mnuIA.Controls.Add(MsoControlType.msoControlPopup, , , , )
        mnuIAEdit.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Edit")
        mnuIAEdit.Tag = "mnuIAEdit"
        iareporter.MenuItems.Add(mnuIAEdit)


        ' This nested Report popup under Edit holds only the Rename button.
        mnuIAEditReportQuery = mnuIAEdit.Controls.Add(MsoControlType.msoControlPopup, , , , )
        mnuIAEditReportQuery.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Report")
        mnuIAEditReportQuery.Tag = "mnuIAEditReportQuery"
        iareporter.MenuItems.Add(mnuIAEditReportQuery)

        mnuIAEditReportQueryRename = mnuIAEditReportQuery.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAEditReportQueryRename.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Rename")
        mnuIAEditReportQueryRename.Tag = "mnuIAEditReportQueryRename"
        iareporter.MenuItems.Add(mnuIAEditReportQueryRename)

        mnuWizard = mnuIAEdit.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuWizard.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Report Wizard")
        mnuWizard.Tag = "mnuWizard"
        iareporter.MenuItems.Add(mnuWizard)

        mnuIAEditReportLayout = mnuIAEdit.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAEditReportLayout.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Report Layout")
        mnuIAEditReportLayout.Tag = "mnuIAEditReportLayout"
        iareporter.MenuItems.Add(mnuIAEditReportLayout)

        mnuIAEditReportOptions = mnuIAEdit.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAEditReportOptions.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Workbook Settings")
        mnuIAEditReportOptions.Tag = "mnuIAEditReportOptions"
        iareporter.MenuItems.Add(mnuIAEditReportOptions)

        mnuIAEditReportFormat = mnuIAEdit.Controls.Add(MsoControlType.msoControlPopup, , , , )
        mnuIAEditReportFormat.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Report Format")
        mnuIAEditReportFormat.Tag = "mnuIAEditReportFormat"
        iareporter.MenuItems.Add(mnuIAEditReportFormat)

        ' Member Formats is a third-level popup under Report Format that holds the Apply and View
        ' buttons.
        mnuIAEditReportFormatUserDefinedFormats = mnuIAEditReportFormat.Controls.Add(MsoControlType.msoControlPopup, , , , )
        mnuIAEditReportFormatUserDefinedFormats.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Member Formats")
        mnuIAEditReportFormatUserDefinedFormats.Tag = "mnuIAEditReportFormatUserDefinedFormats"
        iareporter.MenuItems.Add(mnuIAEditReportFormatUserDefinedFormats)

        mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat = mnuIAEditReportFormatUserDefinedFormats.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Apply")
        mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat.Tag = "mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat"
        iareporter.MenuItems.Add(mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat)

        mnuIAEditReportFormatUserDefinedFormatsViewUserFormats = mnuIAEditReportFormatUserDefinedFormats.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAEditReportFormatUserDefinedFormatsViewUserFormats.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "View")
        mnuIAEditReportFormatUserDefinedFormatsViewUserFormats.Tag = "mnuIAEditReportFormatUserDefinedFormatsViewUserFormats"
        iareporter.MenuItems.Add(mnuIAEditReportFormatUserDefinedFormatsViewUserFormats)


        mnuIARun = mnuIA.Controls.Add(MsoControlType.msoControlPopup, , , , )
        mnuIARun.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Run")
        ' BeginGroup draws a separator above Run, parting the editing items from the Run popup;
        ' Personalise gets the same treatment below.
        mnuIARun.BeginGroup = True
        mnuIARun.Tag = "mnuIARun"
        iareporter.MenuItems.Add(mnuIARun)

        mnuIARunLocalReportSet = mnuIARun.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIARunLocalReportSet.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Local Report Set")
        mnuIARunLocalReportSet.Tag = "mnuIARunLocalReportSet"
        iareporter.MenuItems.Add(mnuIARunLocalReportSet)

        mnuIAPersonalise = mnuIA.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAPersonalise.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Personalise")
        mnuIAPersonalise.BeginGroup = True
        mnuIAPersonalise.Tag = "mnuIAPersonalise"
        iareporter.MenuItems.Add(mnuIAPersonalise)

        mnuIAHelp = mnuIA.Controls.Add(MsoControlType.msoControlPopup, , , , )
        mnuIAHelp.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Help")
        mnuIAHelp.Tag = "mnuIAHelp"
        ' The Help popup is also kept in iareporter.gMnuIAHelp, the only control in this method
        ' stored anywhere besides MenuItems.
        iareporter.gMnuIAHelp = mnuIAHelp
        iareporter.MenuItems.Add(mnuIAHelp)

        mnuIAHelpContents = mnuIAHelp.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAHelpContents.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "Contents")
        mnuIAHelpContents.Tag = "mnuIAHelpContents"
        iareporter.MenuItems.Add(mnuIAHelpContents)

        mnuIAHelpAbout = mnuIAHelp.Controls.Add(MsoControlType.msoControlButton, , , , )
        mnuIAHelpAbout.Caption = TerminologyManager._MSG_(TerminologyManager.TextType.MENU_TEXT, "About")
        mnuIAHelpAbout.Tag = "mnuIAHelpAbout"
        iareporter.MenuItems.Add(mnuIAHelpAbout)

    End Sub

    Private Sub mnuIANewReportQuery_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIANewReportQuery.Click
        ' While a report is being edited, starting a new one is refused: the
        ' iareporter.EditMessage text is shown in an exclamation box and no connection is made.
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_TEXT, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The False flag is the only difference from the data-query handler, which passes True to
        ' PIAConnect.
        iareporter.PIAConnect(False)
    End Sub


    ''' <summary>
    ''' This handler uses the same edit-mode guard as the report-query handler but calls PIAConnect
    ''' with True.
    ''' </summary>
    Private Sub mnuIANewDataQuery_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIANewDataQuery.Click
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_TEXT, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        iareporter.PIAConnect(True)
    End Sub

    Private Sub mnuIANewCube_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIANewCube.Click
        MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_TEXT, "No Action"))
    End Sub

    ''' <summary>
    ''' Opens a version 3.5 report query (its XML file); 009 converts it into a command on the cube of
    ''' the connection the user picks, and the report is drawn at the active cell.
    ''' </summary>
    Private Sub mnuIAOpen35ReportQuery_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOpen35ReportQuery.Click
        If iareporter.InEditMode Then
            MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_TEXT, iareporter.EditMessage), TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_CAPTION, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The filter limits the dialog to .xml files; if the dialog is cancelled, nothing else
        ' happens.
        Dim dlg As New OpenFileDialog With {.Filter = "v3.5 Report (*.xml)|*.xml"}
        ' The whole file content is passed as a string, not the path. Any read error from
        ' ReadAllText is not caught here and leaves the handler.
        If dlg.ShowDialog() = DialogResult.OK Then iareporter.Open35Report(System.IO.File.ReadAllText(dlg.FileName))
    End Sub

    Private Sub mnuIANewDataLoadingProfile_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIANewDataLoadingProfile.Click
        MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.MSG_BOX_TEXT, "No Action"))
    End Sub

    Private Sub mnuIAOpenReportQuery_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles mnuIAOpenReportQuery.Click
        ' UpdateToolbaronReportOpen runs only after OpenIAReportQuery returns, so the toolbar is
        ' refreshed for whatever state the open left behind.
        OpenIAReportQuery()
        UpdateToolbaronReportOpen()
    End Sub

End Class
