' Defines the COM-visible Excel add-in object, registered under the ProgId IAReportLib.Report,
' which Office loads through IDTExtensibility2 and which also serves as the ribbon and custom task
' pane consumer. It overrides two AddInBase properties to report that it is an Excel add-in and
' which assembly holds it. It keeps references to classic command bar menus, toolbar controls and
' right-click popup items, most of them declared WithEvents so their Click or Change events can be
' handled with Handles clauses. It also keeps the Excel application, the ribbon UI and a task
' pane. The two IDTExtensibility2 notifications shown do nothing.
Imports Microsoft.Office.Core
Imports Extensibility
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports IAReportClasses
Imports IAReportClasses.iUtility
Imports IAReportLib.My.Resources
Imports System.Security.Permissions
Imports System.Reflection
Imports System.ComponentModel
Imports System.Threading.Thread
Imports System.Runtime.InteropServices.Marshal
Imports ValmeVex.Client
Imports ValmeVex.Client.AddIns
Imports ValmeVex.Branding
Imports ValmeVex.Client.Utility
Imports ValmeVex.Utility
Imports ValmeVex.Client.DataSources
Imports DrameVo
Imports IAReportClasses.iAMessageBox


<ProgId("IAReportLib.Report"), ComVisible(True)>
Partial Public NotInheritable Class Report
    Inherits AddInBase
    Implements IDTExtensibility2, IRibbonExtensibility, ICustomTaskPaneConsumer


    ''' <summary>
    ''' Starts as Nothing, so members that use it need it assigned first.
    ''' </summary>
    Private iareporter As IAReporterClass

#Region "Windows API"
    ''' <summary>
    ''' P/Invoke to kernel32 LoadLibraryEx. It returns the module handle, or IntPtr.Zero on failure,
    ''' and dwFlags selects how the DLL and its dependencies are searched for and mapped.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="LoadLibraryEx")>
    Private Shared Function LoadLibraryEx(ByVal lpFileName As String, ByVal hFile As IntPtr, ByVal dwFlags As UInteger) As IntPtr
    End Function
    ''' <summary>
    ''' Classic Declare of the ANSI FindWindowA. It looks up a top-level window by class name and/or
    ''' title, where Nothing for either argument drops that criterion, and it returns zero when no
    ''' window matches.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

#End Region

    '// Added for toolbars
#Region "Excel Command bars, buttons, combo boxes and Properties"

    ''' <summary>
    ''' Popups are plain fields, not WithEvents, because they serve as containers. The clickable
    ''' leaves are the WithEvents buttons and combo boxes further down.
    ''' </summary>
    Public mnuIA As Microsoft.Office.Core.CommandBarPopup

    Public mnuIANew As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAOpen As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAEdit As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAEditReportQuery As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAEditReportQueryLinks As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAEditReportSet As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAEditReportFormat As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAEditReportFormatUserDefinedFormats As Microsoft.Office.Core.CommandBarPopup
    Public mnuIARun As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAOrganise As Microsoft.Office.Core.CommandBarPopup
    Public mnuIAHelp As Microsoft.Office.Core.CommandBarPopup
    '// Pop up menu for the right click.
    Public pumDrill As Microsoft.Office.Core.CommandBarPopup
    ''' <summary>
    ''' Right-click popups grouping format-related items; like pumDrill, these are containers rather
    ''' than event sources.
    ''' </summary>
    Public pumReportFormat As Microsoft.Office.Core.CommandBarPopup
    Public pumUserDefinedFormats As Microsoft.Office.Core.CommandBarPopup

#Region "Popup Menu Items"

    ''' <summary>
    ''' Right-click menu items. WithEvents wires a Handles-based Sub, such as one handling
    ''' pumDrillInto.Click, whenever the field is assigned, and unwires it when the field is
    ''' reassigned or set to Nothing. These fields must therefore keep the live button objects, or
    ''' clicks stop arriving.
    ''' </summary>
    Public WithEvents pumDrillAcross As CommandBarButton
    Public WithEvents pumDrillInto As CommandBarButton
    Public WithEvents pumDrillToDetail As CommandBarButton
    Public WithEvents pumDrillMode As CommandBarPopup
    Public WithEvents pumDrillModeExpand As CommandBarButton
    Public WithEvents pumDrillModeParent As CommandBarButton
    Public WithEvents pumDrillCollapseParent As CommandBarButton
    Public WithEvents pumReportLayout As CommandBarButton
    Public WithEvents pumReportType As CommandBarPopup
    Public WithEvents pumReportTypeSatic As CommandBarButton
    Public WithEvents pumReportTypeDynamic As CommandBarButton
    Public WithEvents pumReportStyles As CommandBarButton
    Public WithEvents pumApplyUserFormat As CommandBarButton
    Public WithEvents pumViewFormats As CommandBarButton
    Public WithEvents pumCubeBasedFormat As CommandBarButton
    Public WithEvents pumAction As CommandBarButton
    Public WithEvents pumInsertRow As CommandBarButton
    Public WithEvents pumInsertColumn As CommandBarButton
#End Region 'Pop Up Menus
#Region "Toolbar items"
    ''' <summary>
    ''' Toolbar controls. The CommandBarComboBox fields (tbbSliceName, tbbRowColWhat, tbbRowColPage)
    ''' raise Change rather than Click, so their handlers react to a changed selection or typed
    ''' text.
    ''' </summary>
    Public WithEvents tbbNext As CommandBarButton
    Public WithEvents tbbPrevious As CommandBarButton
    Public WithEvents tbbUp As CommandBarButton
    Public WithEvents tbbDown As CommandBarButton
    Public WithEvents tbbNew As CommandBarButton
    Public WithEvents tbbLayout As CommandBarButton
    Public WithEvents tbbWizard As CommandBarButton
    Public WithEvents tbbSliceName As CommandBarComboBox
    Public WithEvents tbbFirst As CommandBarButton
    Public WithEvents tbbStyles As CommandBarButton
    Public WithEvents tbbApply As CommandBarButton
    Public WithEvents tbbView As CommandBarButton
    Public WithEvents tbbCubeFormats As CommandBarButton
    Public WithEvents tbbPersonalise As CommandBarButton
    Public WithEvents tbbRowColWhat As CommandBarComboBox
    Public WithEvents tbbNextSubSet As CommandBarButton
    Public WithEvents tbbPreviousSubSet As CommandBarButton

    Public WithEvents tbbFirstSubSet As CommandBarButton
    Public WithEvents tbbRowColPage As CommandBarComboBox
#End Region 'Toolbar Menu
#Region "Main menu Items & Popup Menu"
    ''' <summary>
    ''' Main-menu buttons, one per leaf command. Each must reference the button actually created on
    ''' the menu for its Handles-based handler to fire.
    ''' </summary>
    Public WithEvents mnuIANewReportQuery As CommandBarButton
    Public WithEvents mnuIANewDataQuery As CommandBarButton
    Public WithEvents mnuIANewWebServicesReport As CommandBarButton
    Public WithEvents mnuIANewCube As CommandBarButton
    Public WithEvents mnuIANewDataLoadingProfile As CommandBarButton
    Public WithEvents mnuIAOpenReportQuery As CommandBarButton
    Public WithEvents mnuIAOpen35ReportQuery As CommandBarButton
    Public WithEvents mnuIAOpenCube As CommandBarButton
    Public WithEvents mnuIAOpenDataLoadingProfile As CommandBarButton
    Public WithEvents mnuIAOpenPortal As CommandBarButton
    Public WithEvents mnuIAEditReportQueryDelete As CommandBarButton
    Public WithEvents mnuIAEditReportQueryRename As CommandBarButton
    Public WithEvents mnuIAEditReportQueryRefresh As CommandBarButton
    Public WithEvents mnuIAEditReportQueryRecreate As CommandBarButton
    Public WithEvents mnuIAEditReportQueryActivate As CommandBarButton
    Public WithEvents mnuWizard As CommandBarButton
    Public WithEvents mnuIAEditReportLayout As CommandBarButton
    Public WithEvents mnuIAEditWRSReports As CommandBarButton
    Public WithEvents mnuIAEditReportOptions As CommandBarButton
    Public WithEvents mnuIAEditReportQueryLinksMainQuery As CommandBarButton
    Public WithEvents mnuIAEditReportQueryLinksQueryLinks As CommandBarButton
    Public WithEvents mnuIAEditReportQueryLinksIAToRSLinks As CommandBarButton
    Public WithEvents mnuIAEditReportSetDefinition As CommandBarButton
    Public WithEvents mnuIAEditReportSetOutputOptions As CommandBarButton
    Public WithEvents mnuIAEditReportSetReportNames As CommandBarButton
    Public WithEvents mnuIAEditReportFormatReportStyles As CommandBarButton
    Public WithEvents mnuIAEditReportFormatUserDefinedFormatsApplyUserFormat As CommandBarButton
    Public WithEvents mnuIAEditReportFormatUserDefinedFormatsViewUserFormats As CommandBarButton
    Public WithEvents mnuIAEditReportFormatCubeBasedFormatting As CommandBarButton
    Public WithEvents mnuIASave As CommandBarButton
    Public WithEvents mnuIASaveIPAD As CommandBarButton
    Public WithEvents mnuIARunLocalReportSet As CommandBarButton
    Public WithEvents mnuIARunServerReportSet As CommandBarButton
    Public WithEvents mnuIAStyles As CommandBarButton
    Public WithEvents mnuIAApply As CommandBarButton
    Public WithEvents mnuIAView As CommandBarButton
    Public WithEvents mnuIACubeFormats As CommandBarButton
    Public WithEvents mnuIAPersonalise As CommandBarButton
    Public WithEvents mnuIAOrganiseLibraries As CommandBarButton
    Public WithEvents mnuIAOrganiseConnections As CommandBarButton
    Public WithEvents mnuIAHelpContents As CommandBarButton
    Public WithEvents mnuIAHelpRegister As CommandBarButton
    Public WithEvents mnuIAHelpAbout As CommandBarButton


#End Region ' mainmenu
#End Region ''Excel Command bars, buttons, combo boxes and Properties

    ''' <summary>
    ''' Excel host held WithEvents so that workbook, sheet and window events can be handled with
    ''' Handles XlApp.&lt;event&gt;. No such event arrives until this field is assigned.
    ''' </summary>
    Private WithEvents XlApp As Microsoft.Office.Interop.Excel.Application

    ' For Ribbon
    Dim MIDENIARibbon As IRibbonUI
    ''' <summary>
    ''' Office hands ICustomTaskPaneConsumer implementers a factory for creating panes. This field
    ''' holds the resulting pane so it can later be shown, hidden or removed.
    ''' </summary>
    Private CTP As CustomTaskPane
    ''' <summary>
    ''' Ribbon button state is kept separately from the IRibbonUI field, which only lets code ask
    ''' Office to re-query ribbon callbacks through Invalidate or InvalidateControl.
    ''' </summary>
    Private ribbonbuttonsstate As IARibbonProperties

#Region "Reconfigure Assembly Loading"
    ''' <summary>
    ''' Branding flag, False from construction until something assigns it.
    ''' </summary>
    Dim brandingIsCyralia As Boolean = False


    ''' <summary>
    ''' Constant answer, so every instance reports AddInEnum.ExcelAddIn through this property.
    ''' </summary>
    Public Overrides ReadOnly Property AddInType() As AddInEnum
        Get
            Return AddInEnum.ExcelAddIn
        End Get
    End Property

    Public Overrides ReadOnly Property AddInAssembly() As Reflection.Assembly
        Get
            ' GetExecutingAssembly runs on each call and returns the assembly that contains this
            ' class, not the caller's assembly. The value is therefore the same whether the base
            ' class or outside code reads it.
            Return Assembly.GetExecutingAssembly
        End Get
    End Property

#End Region

#Region "Branding & Look"
#End Region 'Branding


    ''' <summary>
    ''' The host calls this when its list of loaded COM add-ins changes. The body is empty, so such
    ''' changes get no reaction and the custom array is ignored.
    ''' </summary>
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub


    ''' <summary>
    ''' The host calls this when it begins shutting down, before the add-in is disconnected. With an
    ''' empty body, no cleanup happens at this stage.
    ''' </summary>
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown


    End Sub


End Class
