' Builds the add-in's command menu inside the host Office application's first command bar, as part
' of the Report class that inherits ValmeVex.Client.AddInBase. addMenu first removes any earlier
' copy of the menu, found by caption or by the "mnuIA" tag. It then creates a fixed tree of popups
' and buttons under one top-level popup. Each created control is kept in its own field of the
' class, gets a Tag equal to that field's name and a caption returned by _MSG_ for
' TextType.MenuButton, and is appended to iareporter.MenuItems. The brandingIsCyralia flag and a
' per-user registry value decide whether some items exist at all, while the Cube and Data Loading
' Profile items are always created but hidden.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports IARepServ
Imports IAReportClasses
Imports IA35Compatibility
Imports System.Security
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core
Imports Extensibility
Imports System.Messaging
Imports System.Runtime.InteropServices.Marshal
Imports System.Collections
Imports IAService
Imports Microsoft.VisualBasic.ErrObject

Imports IAEngine
Imports IARepServ.outputConstants

Imports ValmeVex.Client
Imports ValmeVex.Client.UI
Imports ValmeVex.Client.LogOn
Imports ValmeVex.Client.Connections
Imports ValmeVex.Client.Query
Imports ValmeVex.Client.Generator
Imports ValmeVex.Client.Versioning
Imports ValmeVex.Branding
Imports ValmeVex.Utility.TerminologyManager



Partial Public NotInheritable Class Report
    Inherits ValmeVex.Client.AddInBase

    ''' <summary>
    ''' Rebuilds the add-in menu on the first command bar. Any control whose caption equals
    ''' BrandingManager.mainMenu, or whose Tag is the menu's "mnuIA", is deleted first, then every
    ''' popup and button is created again.
    ''' iareporter.MenuItems is replaced by a new list on each call, so it only ever holds the
    ''' controls from the latest build, in creation order, parents before their children.
    ''' </summary>
    Private Sub addMenu()

        ' delete any of our custom menus if the files been unclean
        ' ie: excel crashed so menu not deleted
        ' otherwise it will crap out when we add the menu

        ' Modified June 08 to start searching at 1 - this seems like
        ' the safest way of doing it at the moment. Given pre-2003
        ' excel apparently uses indexes that start at 1.
        ' Searched from the end so that deleting a control does not shift the remaining indexes.
        Dim startingIndex As Integer = 1
        Dim i As Integer
        ' Counts down from Controls.Count to 1, so when the first bar holds no controls the body
        ' never runs. CommandBars(1) is read again on each access rather than held in a variable,
        ' so every test and Delete works on the live collection.
        For i = iareporter.TheApplication.CommandBars(1).Controls.Count To startingIndex Step -1
            ' The caption set below is the _MSG_ result, which need not equal the raw
            ' BrandingManager.mainMenu, so the Tag test is what still finds a leftover menu in
            ' that case. Any other control whose caption happens to equal that value is deleted as
            ' well, and OrElse skips reading the Tag once the caption already matches.
            If iareporter.TheApplication.CommandBars(1).Controls(i).Caption = BrandingManager.mainMenu OrElse iareporter.TheApplication.CommandBars(1).Controls(i).Tag = "mnuIA" Then
                ' Deleting a popup also removes everything nested inside it, so only the top-level
                ' control has to be matched here.
                iareporter.TheApplication.CommandBars(1).Controls(i).Delete()
            End If
        Next

        ' add next menu
        iareporter.MenuItems = New ArrayList
        ' The arguments are Type, Id, Parameter, Before and Temporary. Before is the current
        ' count, so the popup goes in front of the last existing control: with 8 controls it takes
        ' position 8 and the old last control moves to 9. Temporary True makes Office drop the
        ' control when the application closes, and the loop above covers any copy that survived
        ' anyway.
        mnuIA = iareporter.TheApplication.CommandBars(1).Controls.Add(Office.MsoControlType.msoControlPopup, , , iareporter.TheApplication.CommandBars(1).Controls.Count, True)
        mnuIA.Caption = _MSG_(TextType.MenuButton, BrandingManager.mainMenu)
        ' Must stay "mnuIA", because the deletion loop at the start of the next call matches on
        ' this exact string whatever caption _MSG_ produced.
        mnuIA.Tag = "mnuIA"
        ' Only the top-level popup is given an OnAction routine name in this method; none of the
        ' child controls set one here.
        mnuIA.OnAction = "menuClicked"
        ' First entry of the new list, so MenuItems(0) is the top-level popup after every build.
        iareporter.MenuItems.Add(mnuIA)

        ' add "New" top menu
        mnuIANew = mnuIA.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' New is a popup, so its children below are added through mnuIANew.Controls rather than
        ' mnuIA.Controls.
        mnuIANew.Caption = _MSG_(TextType.MenuButton, "New")
        mnuIANew.Tag = "mnuIANew"
        iareporter.MenuItems.Add(mnuIANew)
        'add new - report
        mnuIANewReportQuery = mnuIANew.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIANewReportQuery.Caption = _MSG_(TextType.MenuButton, "Report")
        mnuIANewReportQuery.Tag = "mnuIANewReportQuery"
        iareporter.MenuItems.Add(mnuIANewReportQuery)
        'add new - data query
        If Not brandingIsCyralia Then
            ' When brandingIsCyralia is True, this method leaves every field inside these guarded
            ' blocks unassigned, and those items never reach MenuItems. Any code that reads them
            ' must allow for that edition.
            mnuIANewDataQuery = mnuIANew.Controls.Add(Office.MsoControlType.msoControlButton)
            ' The caption differs from the field and Tag: this DataQuery control is labelled
            ' Static Report, so it is found by Tag, not by caption text.
            mnuIANewDataQuery.Caption = _MSG_(TextType.MenuButton, "Static Report")
            mnuIANewDataQuery.Tag = "mnuIANewDataQuery"
            iareporter.MenuItems.Add(mnuIANewDataQuery)

            'add new - webservices report
            mnuIANewWebServicesReport = mnuIANew.Controls.Add(Office.MsoControlType.msoControlButton)
            ' With this guard the New submenu has five controls in the full edition and three in
            ' the Cyralia one, and two of them are hidden either way.
            mnuIANewWebServicesReport.Caption = _MSG_(TextType.MenuButton, "Reporting Services Report")
            mnuIANewWebServicesReport.Tag = "mnuIANewWebServicesReport"
            iareporter.MenuItems.Add(mnuIANewWebServicesReport)
        End If

        'add new - cube
        mnuIANewCube = mnuIANew.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Cube is added and registered like any other item but hidden right after, so it is
        ' present in MenuItems even though the user never sees it.
        mnuIANewCube.Caption = _MSG_(TextType.MenuButton, "Cube")
        mnuIANewCube.Tag = "mnuIANewCube"
        iareporter.MenuItems.Add(mnuIANewCube)
        ' Making it visible later needs only this flag, since its caption, Tag and list entry are
        ' already in place.
        mnuIANewCube.Visible = False

        'add new - Data Loading Profile
        mnuIANewDataLoadingProfile = mnuIANew.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIANewDataLoadingProfile.Caption = _MSG_(TextType.MenuButton, "Data Loading Profile")
        mnuIANewDataLoadingProfile.Tag = "mnuIANewDataLoadingProfile"
        iareporter.MenuItems.Add(mnuIANewDataLoadingProfile)
        ' Hidden for the same reason as the Cube item; the Open submenu repeats this hidden pair
        ' further down.
        mnuIANewDataLoadingProfile.Visible = False

        'add open submenu
        mnuIAOpen = mnuIA.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Open mirrors New: Report always, an older-format report and Portal only outside the
        ' Cyralia edition, and hidden Cube and Data Loading Profile buttons.
        mnuIAOpen.Caption = _MSG_(TextType.MenuButton, "Open")
        mnuIAOpen.Tag = "mnuIAOpen"
        iareporter.MenuItems.Add(mnuIAOpen)
        ' open report
        mnuIAOpenReportQuery = mnuIAOpen.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Same "Report" caption text as the first item under New, so the two are told apart only
        ' by parent or Tag.
        mnuIAOpenReportQuery.Caption = _MSG_(TextType.MenuButton, "Report")
        mnuIAOpenReportQuery.Tag = "mnuIAOpenReportQuery"
        iareporter.MenuItems.Add(mnuIAOpenReportQuery)
        ' open old v3.5 report
        If Not brandingIsCyralia Then
            mnuIAOpen35ReportQuery = mnuIAOpen.Controls.Add(Office.MsoControlType.msoControlButton)
            mnuIAOpen35ReportQuery.Caption = _MSG_(TextType.MenuButton, "v3.5 Report")
            mnuIAOpen35ReportQuery.Tag = "mnuIAOpen35ReportQuery"
            iareporter.MenuItems.Add(mnuIAOpen35ReportQuery)
        End If

        ' open cube
        mnuIAOpenCube = mnuIAOpen.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAOpenCube.Caption = _MSG_(TextType.MenuButton, "Cube")
        mnuIAOpenCube.Tag = "mnuIAOpenCube"
        iareporter.MenuItems.Add(mnuIAOpenCube)
        ' Hidden, matching the Cube item under New.
        mnuIAOpenCube.Visible = False

        'add open cmdbar - Data Loading Profile
        mnuIAOpenDataLoadingProfile = mnuIAOpen.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAOpenDataLoadingProfile.Caption = _MSG_(TextType.MenuButton, "Data Loading Profile")
        mnuIAOpenDataLoadingProfile.Tag = "mnuIAOpenDataLoadingProfile"
        iareporter.MenuItems.Add(mnuIAOpenDataLoadingProfile)
        mnuIAOpenDataLoadingProfile.Visible = False

        ' open portal
        If Not brandingIsCyralia Then
            ' Portal comes after the two hidden items, so in the Cyralia edition Open shows Report
            ' as its only visible entry.
            mnuIAOpenPortal = mnuIAOpen.Controls.Add(Office.MsoControlType.msoControlButton)
            mnuIAOpenPortal.Caption = _MSG_(TextType.MenuButton, "Portal")
            mnuIAOpenPortal.Tag = "mnuIAOpenPortal"
            iareporter.MenuItems.Add(mnuIAOpenPortal)
        End If

        'edit menu
        mnuIAEdit = mnuIA.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Edit holds the widest subtree: a Report popup, four direct buttons in the full edition
        ' (three in Cyralia), and popups for links, report sets and formats.
        mnuIAEdit.Caption = _MSG_(TextType.MenuButton, "Edit")
        mnuIAEdit.Tag = "mnuIAEdit"
        iareporter.MenuItems.Add(mnuIAEdit)

        'edit - reportquery
        mnuIAEditReportQuery = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Unlike Report under New and Open, this Report entry is itself a popup holding Delete,
        ' Rename, Redraw and, outside Cyralia, Recalculate and Activate.
        mnuIAEditReportQuery.Caption = _MSG_(TextType.MenuButton, "Report")
        mnuIAEditReportQuery.Tag = "mnuIAEditReportQuery"
        iareporter.MenuItems.Add(mnuIAEditReportQuery)
        ' delete
        mnuIAEditReportQueryDelete = mnuIAEditReportQuery.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportQueryDelete.Caption = _MSG_(TextType.MenuButton, "Delete")
        mnuIAEditReportQueryDelete.Tag = "mnuIAEditReportQueryDelete"
        iareporter.MenuItems.Add(mnuIAEditReportQueryDelete)
        ' rename
        mnuIAEditReportQueryRename = mnuIAEditReportQuery.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportQueryRename.Caption = _MSG_(TextType.MenuButton, "Rename")
        mnuIAEditReportQueryRename.Tag = "mnuIAEditReportQueryRename"
        iareporter.MenuItems.Add(mnuIAEditReportQueryRename)
        ' refresh
        If Not brandingIsCyralia Then
            ' Skipped for the Cyralia edition, which leaves Redraw as the only refresh-type
            ' command in this submenu.
            mnuIAEditReportQueryRefresh = mnuIAEditReportQuery.Controls.Add(Office.MsoControlType.msoControlButton)
            ' Field and Tag say Refresh while the caption reads Recalculate, so a caption search
            ' for the Tag name would not find it.
            mnuIAEditReportQueryRefresh.Caption = _MSG_(TextType.MenuButton, "Recalculate")
            mnuIAEditReportQueryRefresh.Tag = "mnuIAEditReportQueryRefresh"
            iareporter.MenuItems.Add(mnuIAEditReportQueryRefresh)
        End If
        ' recreate
        mnuIAEditReportQueryRecreate = mnuIAEditReportQuery.Controls.Add(Office.MsoControlType.msoControlButton)
        ' As with Recalculate, the caption (Redraw) does not match the field and Tag (Recreate).
        mnuIAEditReportQueryRecreate.Caption = _MSG_(TextType.MenuButton, "Redraw")
        mnuIAEditReportQueryRecreate.Tag = "mnuIAEditReportQueryRecreate"
        iareporter.MenuItems.Add(mnuIAEditReportQueryRecreate)
        ' make active
        If Not brandingIsCyralia Then
            mnuIAEditReportQueryActivate = mnuIAEditReportQuery.Controls.Add(Office.MsoControlType.msoControlButton)
            ' Activate is the last button of this popup when present; in the Cyralia edition the
            ' popup ends with Redraw.
            mnuIAEditReportQueryActivate.Caption = _MSG_(TextType.MenuButton, "Activate")
            mnuIAEditReportQueryActivate.Tag = "mnuIAEditReportQueryActivate"
            iareporter.MenuItems.Add(mnuIAEditReportQueryActivate)
        End If

        ' add wizard
        mnuWizard = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlButton)
        ' The wizard button is a direct child of Edit, created after the Report popup, so it
        ' appears below that popup in the Edit submenu.
        mnuWizard.Caption = _MSG_(TextType.MenuButton, "Report Wizard")
        mnuWizard.Tag = "mnuWizard"
        iareporter.MenuItems.Add(mnuWizard)
        ' add layout
        mnuIAEditReportLayout = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportLayout.Caption = _MSG_(TextType.MenuButton, "Report Layout")
        mnuIAEditReportLayout.Tag = "mnuIAEditReportLayout"
        iareporter.MenuItems.Add(mnuIAEditReportLayout)
        ' Reporting Services Reports
        If Not brandingIsCyralia Then
            mnuIAEditWRSReports = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlButton)
            mnuIAEditWRSReports.Caption = _MSG_(TextType.MenuButton, "Reporting Services Reports")
            mnuIAEditWRSReports.Tag = "mnuIAEditWRSReports"
            iareporter.MenuItems.Add(mnuIAEditWRSReports)
        End If
        ' add options
        mnuIAEditReportOptions = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Captioned Workbook Settings although the field and Tag say ReportOptions.
        mnuIAEditReportOptions.Caption = _MSG_(TextType.MenuButton, "Workbook Settings")
        mnuIAEditReportOptions.Tag = "mnuIAEditReportOptions"
        iareporter.MenuItems.Add(mnuIAEditReportOptions)

        ' add report links menu
        mnuIAEditReportQueryLinks = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Links popup with three buttons, none of them conditional.
        mnuIAEditReportQueryLinks.Caption = _MSG_(TextType.MenuButton, "Report Links")
        mnuIAEditReportQueryLinks.Tag = "mnuIAEditReportQueryLinks"
        iareporter.MenuItems.Add(mnuIAEditReportQueryLinks)
        ' add MainQuery
        mnuIAEditReportQueryLinksMainQuery = mnuIAEditReportQueryLinks.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportQueryLinksMainQuery.Caption = _MSG_(TextType.MenuButton, "Main Report")
        mnuIAEditReportQueryLinksMainQuery.Tag = "mnuIAEditReportQueryLinksMainQuery"
        iareporter.MenuItems.Add(mnuIAEditReportQueryLinksMainQuery)
        ' add links
        mnuIAEditReportQueryLinksQueryLinks = mnuIAEditReportQueryLinks.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportQueryLinksQueryLinks.Caption = _MSG_(TextType.MenuButton, "Links")
        mnuIAEditReportQueryLinksQueryLinks.Tag = "mnuIAEditReportQueryLinksQueryLinks"
        iareporter.MenuItems.Add(mnuIAEditReportQueryLinksQueryLinks)
        'Add WRS Links
        mnuIAEditReportQueryLinksIAToRSLinks = mnuIAEditReportQueryLinks.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Added regardless of brandingIsCyralia, unlike the other Reporting Services items in this
        ' method.
        mnuIAEditReportQueryLinksIAToRSLinks.Caption = _MSG_(TextType.MenuButton, "Reporting Services Links")
        mnuIAEditReportQueryLinksIAToRSLinks.Tag = "mnuIAEditReportQueryLinksIAToRSLinks"
        iareporter.MenuItems.Add(mnuIAEditReportQueryLinksIAToRSLinks)

        ' add report Set menu
        mnuIAEditReportSet = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Report Set popup holding Definition, Output Options and Names, all unconditional.
        mnuIAEditReportSet.Caption = _MSG_(TextType.MenuButton, "Report Set")
        mnuIAEditReportSet.Tag = "mnuIAEditReportSet"
        iareporter.MenuItems.Add(mnuIAEditReportSet)
        ' add Definition
        mnuIAEditReportSetDefinition = mnuIAEditReportSet.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportSetDefinition.Caption = _MSG_(TextType.MenuButton, "Definition")
        mnuIAEditReportSetDefinition.Tag = "mnuIAEditReportSetDefinition"
        iareporter.MenuItems.Add(mnuIAEditReportSetDefinition)
        ' add OutputOptions
        mnuIAEditReportSetOutputOptions = mnuIAEditReportSet.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportSetOutputOptions.Caption = _MSG_(TextType.MenuButton, "Output Options")
        mnuIAEditReportSetOutputOptions.Tag = "mnuIAEditReportSetOutputOptions"
        iareporter.MenuItems.Add(mnuIAEditReportSetOutputOptions)
        ' add Names
        mnuIAEditReportSetReportNames = mnuIAEditReportSet.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Field and Tag use ReportNames while the caption is just Names.
        mnuIAEditReportSetReportNames.Caption = _MSG_(TextType.MenuButton, "Names")
        mnuIAEditReportSetReportNames.Tag = "mnuIAEditReportSetReportNames"
        iareporter.MenuItems.Add(mnuIAEditReportSetReportNames)

        'add report format menu
        mnuIAEditReportFormat = mnuIAEdit.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Report Format nests one more level: Styles, a Member Formats popup with Apply and View,
        ' then Cube Formats.
        mnuIAEditReportFormat.Caption = _MSG_(TextType.MenuButton, "Report Format")
        mnuIAEditReportFormat.Tag = "mnuIAEditReportFormat"
        iareporter.MenuItems.Add(mnuIAEditReportFormat)
        ' add styles
        mnuIAEditReportFormatReportStyles = mnuIAEditReportFormat.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportFormatReportStyles.Caption = _MSG_(TextType.MenuButton, "Styles")
        mnuIAEditReportFormatReportStyles.Tag = "mnuIAEditReportFormatReportStyles"
        iareporter.MenuItems.Add(mnuIAEditReportFormatReportStyles)

        'add report format - user formats
        mnuIAEditReportFormatUserDefinedFormats = mnuIAEditReportFormat.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Field and Tag call this UserDefinedFormats while the caption says Member Formats. Its
        ' Apply and View buttons sit five levels below the command bar, the deepest point in this
        ' menu.
        mnuIAEditReportFormatUserDefinedFormats.Caption = _MSG_(TextType.MenuButton, "Member Formats")
        mnuIAEditReportFormatUserDefinedFormats.Tag = "mnuIAEditReportFormatUserDefinedFormats"
        iareporter.MenuItems.Add(mnuIAEditReportFormatUserDefinedFormats)

        ' add style menu items
        mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat = mnuIAEditReportFormatUserDefinedFormats.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat.Caption = _MSG_(TextType.MenuButton, "Apply")
        mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat.Tag = "mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat"
        iareporter.MenuItems.Add(mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat)

        mnuIAEditReportFormatUserDefinedFormatsViewUserFormats = mnuIAEditReportFormatUserDefinedFormats.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAEditReportFormatUserDefinedFormatsViewUserFormats.Caption = _MSG_(TextType.MenuButton, "View")
        mnuIAEditReportFormatUserDefinedFormatsViewUserFormats.Tag = "mnuIAEditReportFormatUserDefinedFormatsViewUserFormats"
        iareporter.MenuItems.Add(mnuIAEditReportFormatUserDefinedFormatsViewUserFormats)

        ' add cube-based formatting menu item
        mnuIAEditReportFormatCubeBasedFormatting = mnuIAEditReportFormat.Controls.Add(Office.MsoControlType.msoControlButton)
        ' A plain button directly in Report Format, created after the Member Formats popup so it
        ' appears below it.
        mnuIAEditReportFormatCubeBasedFormatting.Caption = _MSG_(TextType.MenuButton, "Cube Formats")
        mnuIAEditReportFormatCubeBasedFormatting.Tag = "mnuIAEditReportFormatCubeBasedFormatting"
        iareporter.MenuItems.Add(mnuIAEditReportFormatCubeBasedFormatting)


        ' add save menu
        mnuIASave = mnuIA.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIASave.Caption = _MSG_(TextType.MenuButton, "Save")
        ' Save, the IPAD export, Run, Organise and Personalise each set BeginGroup, which draws a
        ' separator line above the control; New, Open and Edit above do not.
        mnuIASave.BeginGroup = True
        mnuIASave.Tag = "mnuIASave"
        iareporter.MenuItems.Add(mnuIASave)
        'add publish menu
        Dim value As Boolean
        ' Reads the IPAD value under the reporter's HKCU key into value. value starts as False,
        ' the Boolean default, so the export item is left out unless this call sets it to True.
        iareporter.fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "IPAD", False, value)
        If value Then
            ' The value is read once per build, so the item appears or disappears only when the
            ' menu is rebuilt after the registry value changes.
            mnuIASaveIPAD = mnuIA.Controls.Add(Office.MsoControlType.msoControlButton)
            mnuIASaveIPAD.Caption = _MSG_(TextType.MenuButton, "Export to IPAD")
            ' Because Save also begins a group, a separator line sits between Save and this export
            ' item.
            mnuIASaveIPAD.BeginGroup = True
            mnuIASaveIPAD.Tag = "mnuIASaveIPAD"
            iareporter.MenuItems.Add(mnuIASaveIPAD)
        End If

        ' add run menu
        mnuIARun = mnuIA.Controls.Add(Office.MsoControlType.msoControlPopup)
        mnuIARun.Caption = _MSG_(TextType.MenuButton, "Run")
        mnuIARun.BeginGroup = True
        mnuIARun.Tag = "mnuIARun"
        iareporter.MenuItems.Add(mnuIARun)

        'local report set
        mnuIARunLocalReportSet = mnuIARun.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Local Report Set is always present. Server Report Set below is added only outside the
        ' Cyralia edition, so Run may hold a single item.
        mnuIARunLocalReportSet.Caption = _MSG_(TextType.MenuButton, "Local Report Set")
        mnuIARunLocalReportSet.Tag = "mnuIARunLocalReportSet"
        iareporter.MenuItems.Add(mnuIARunLocalReportSet)
        'server report set
        If Not brandingIsCyralia Then
            mnuIARunServerReportSet = mnuIARun.Controls.Add(Office.MsoControlType.msoControlButton)
            mnuIARunServerReportSet.Caption = _MSG_(TextType.MenuButton, "Server Report Set")
            mnuIARunServerReportSet.Tag = "mnuIARunServerReportSet"
            iareporter.MenuItems.Add(mnuIARunServerReportSet)
        End If
        'add organise menu
        mnuIAOrganise = mnuIA.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Organise is created here, but its Connections button is added only after Personalise,
        ' further down.
        mnuIAOrganise.Caption = _MSG_(TextType.MenuButton, "Organise")
        mnuIAOrganise.BeginGroup = True
        mnuIAOrganise.Tag = "mnuIAOrganise"
        iareporter.MenuItems.Add(mnuIAOrganise)

        'add organise - libraries
        If Not brandingIsCyralia Then
            ' When brandingIsCyralia is True, Libraries is skipped and Organise holds only
            ' Connections.
            mnuIAOrganiseLibraries = mnuIAOrganise.Controls.Add(Office.MsoControlType.msoControlButton)
            mnuIAOrganiseLibraries.Caption = _MSG_(TextType.MenuButton, "Libraries")
            mnuIAOrganiseLibraries.Tag = "mnuIAOrganiseLibraries"
            iareporter.MenuItems.Add(mnuIAOrganiseLibraries)
            ' Libraries is the only control in this method given an image; setToolbarIcon receives
            ' a bitmap file, a matching mask file and -1.
            setToolbarIcon(mnuIAOrganiseLibraries, "organize.bmp", "organizeMask.bmp", -1)
        End If

        'add personalise menu
        mnuIAPersonalise = mnuIA.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Personalise is a top-level button between Organise and Help. Because it is created
        ' before Organise's Connections button, MenuItems lists it ahead of Connections even
        ' though Connections sits inside the earlier Organise popup.
        mnuIAPersonalise.Caption = _MSG_(TextType.MenuButton, "Personalise")
        mnuIAPersonalise.BeginGroup = True
        mnuIAPersonalise.Tag = "mnuIAPersonalise"
        iareporter.MenuItems.Add(mnuIAPersonalise)

        'add organise - connections
        mnuIAOrganiseConnections = mnuIAOrganise.Controls.Add(Office.MsoControlType.msoControlButton)
        ' Position inside Organise depends only on creation order within that popup, so
        ' Connections still follows Libraries when both exist.
        mnuIAOrganiseConnections.Caption = _MSG_(TextType.MenuButton, "Connections")
        mnuIAOrganiseConnections.Tag = "mnuIAOrganiseConnections"
        iareporter.MenuItems.Add(mnuIAOrganiseConnections)


        ' add help menu
        mnuIAHelp = mnuIA.Controls.Add(Office.MsoControlType.msoControlPopup)
        ' Help is the last top-level entry and, unlike the groups just above it, does not set
        ' BeginGroup.
        mnuIAHelp.Caption = _MSG_(TextType.MenuButton, "Help")
        mnuIAHelp.Tag = "mnuIAHelp"
        ' The Help popup is the only control this method also stores in an iareporter field of its
        ' own, besides its entry in MenuItems.
        iareporter.gMnuIAHelp = mnuIAHelp
        iareporter.MenuItems.Add(mnuIAHelp)

        ' add contents
        mnuIAHelpContents = mnuIAHelp.Controls.Add(Office.MsoControlType.msoControlButton)
        mnuIAHelpContents.Caption = _MSG_(TextType.MenuButton, "Contents")
        mnuIAHelpContents.Tag = "mnuIAHelpContents"
        iareporter.MenuItems.Add(mnuIAHelpContents)

        ' add about
        mnuIAHelpAbout = mnuIAHelp.Controls.Add(Office.MsoControlType.msoControlButton)
        ' About is the final control created, so it is the last entry of MenuItems after every
        ' build.
        mnuIAHelpAbout.Caption = _MSG_(TextType.MenuButton, "About")
        mnuIAHelpAbout.Tag = "mnuIAHelpAbout"
        iareporter.MenuItems.Add(mnuIAHelpAbout)

    End Sub

End Class
