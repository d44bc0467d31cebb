Imports System.Globalization
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports ValmeVex.Branding
Imports ValmeVex.Utility

''' <summary>
''' The live reporter of the Excel add-in. Its state is shared, so that every instance in the Excel
''' process (the add-in's own, the one 006 makes to read a setting) sees the same application, menus,
''' licence flags and reports.
''' </summary>
Public Partial Class IAReporterClass

    Public Shared TheApplication As Microsoft.Office.Interop.Excel.Application
    Public Shared TheApp As clsApp
    Public Shared TheIAForms As IAForms.IAForms
    Public Shared StartForm As frmStart
    Public Shared MIDENIARibbon As IRibbonUI

    Public Shared CalledFromWeb As Boolean
    Public Shared ShowMenus As Boolean
    Public Shared DisabledMenus As Boolean
    Public Shared ProductIsFull As Boolean
    Public Shared ProductIsEval As Boolean
    Public Shared ProductInExtendPeriod As Boolean
    Public Shared HGUID As String = ""

    Public Shared OldCulture As CultureInfo
    Public Shared StoredConnPath As String = ""
    Public Shared ListSeperator1 As String
    Public Shared RealListSeperator As String
    Public Shared reportTypesDesc(2) As String

    ''' <summary>True while a report is being edited; the menus then show EditMessage instead.</summary>
    Public Shared Property InEditMode As Boolean
    Public Shared EditMessage As String = ""
    Public Shared CurrentReport As String = ""

    ' The menus, toolbars and popup items the add-in builds; ShutDown takes them off again.
    Public Shared MenuItems As New ArrayList
    Public Shared popupMenuItems As New ArrayList
    Public Shared gMnuIAHelp As CommandBarPopup
    Public Shared tbbLayoutWizard As CommandBarButton
    Public Shared tbbTheRepLayout As CommandBarButton
    Public Shared gtbbFirstSubSet As CommandBarButton
    Public Shared gtbbPreviousSubSet As CommandBarButton
    Public Shared gtbbNextSubSet As CommandBarButton
    Public Shared TheSliceToolbar As CommandBar
    Public Shared TheRowColToolbar As CommandBar
    Public Shared TheRowColToolbarDropdown As CommandBarComboBox
    Public Shared TheRowColPageEdit As CommandBarComboBox
    Public Shared TheActionMenuItem As CommandBarButton

    Private Shared embedded As Boolean
    Private Shared layoutPaneFactory As ICTPFactory
    Private Shared oldReferenceStyle As Object

#Region "Registry"
    ''' <summary>Reads a value, or the default when it is absent; 0 when the value was found.</summary>
    Public Function fReadValue(ByVal topKey As String, ByVal key As String, ByVal keyValue As String, ByVal defaultValue As Object, ByRef returnValue As Object) As Integer
        Dim value As Object = Nothing
        fReadValue = WinRegistryHelper.fReadValue(topKey, key, keyValue, defaultValue, value)
        ' The registry keeps a Boolean or a number as text; the caller gets the default's type back.
        If value IsNot Nothing AndAlso defaultValue IsNot Nothing AndAlso Not TypeOf defaultValue Is String Then
            value = Convert.ChangeType(value, defaultValue.GetType(), CultureInfo.InvariantCulture)
        End If
        returnValue = value
    End Function

    Public Function fWriteValue(ByVal topKey As String, ByVal key As String, ByVal keyValue As String, ByVal newValue As Object) As Integer
        Return WinRegistryHelper.fWriteValue(topKey, key, keyValue, newValue)
    End Function

    Public Sub fDeleteKeyValues(ByVal topKey As String, ByVal key As String, ByVal subkey As String)
        WinRegistryHelper.fDeleteKeyValues(topKey, key, subkey)
    End Sub
#End Region

#Region "Start-up and shutdown"
    ''' <summary>Embedded in a server workspace (a message waited in the add-in's queue at start-up).</summary>
    Public Sub SetAsEmbedded(ByVal isEmbedded As Boolean)
        embedded = isEmbedded
    End Sub

    Public Function onServer() As Boolean
        Return embedded
    End Function

    Public ReadOnly Property WindowVisible() As Boolean
        Get
            Return TheApplication IsNot Nothing AndAlso TheApplication.Visible
        End Get
    End Property

    ''' <summary>
    ''' Excel's list separator is the user's (the culture before the add-in switched to en-US);
    ''' "*****" when it and the decimal symbol are both semi-colons, which Excel cannot tell apart.
    ''' </summary>
    Public ReadOnly Property ListSeperator() As String
        Get
            Dim culture As CultureInfo = If(OldCulture, CultureInfo.CurrentCulture)
            If culture.TextInfo.ListSeparator = ";" AndAlso culture.NumberFormat.NumberDecimalSeparator = ";" Then Return "*****"
            Return culture.TextInfo.ListSeparator
        End Get
    End Property

    Public Function GetActiveWorkbook() As Workbook
        If TheApplication Is Nothing Then Return Nothing
        Return TheApplication.ActiveWorkbook
    End Function

    Public Function CreateNewWorkbook() As Workbook
        Return TheApplication.Workbooks.Add()
    End Function

    ''' <summary>Enables or disables every menu and popup item with this tag.</summary>
    Public Sub SetMenu(ByVal tag As String, ByVal enabled As Boolean)
        For Each item As CommandBarControl In MenuItems
            If item.Tag = tag Then item.Enabled = enabled
        Next
        For Each item As CommandBarControl In popupMenuItems
            If item.Tag = tag Then item.Enabled = enabled
        Next
    End Sub

    ''' <summary>Opens the help file the registry names (HKCU Help, filled from the machine's value at start-up).</summary>
    Public Sub InvokeHelp()
        Dim location As Object = ""
        fReadValue("HKCU", ValmeVex.Client.Environment.Registry.ReporterTopRegKey, "Help", "", location)
        If CStr(location).Trim() <> "" Then Help.ShowHelp(Nothing, CStr(location).Trim())
    End Sub

    ''' <summary>Keeps the task pane factory Excel hands over, for the layout pane.</summary>
    Public Sub CreateLayoutPane(ByVal factory As ICTPFactory)
        layoutPaneFactory = factory
    End Sub

    ''' <summary>
    ''' Takes off what the add-in put into Excel: the main menu, the toolbars, the popup items on the
    ''' cell menu; and closes the start form.
    ''' </summary>
    Public Sub ShutDown()
        If StartForm IsNot Nothing Then
            StartForm.Close()
            StartForm = Nothing
        End If
        If TheApplication Is Nothing Then Return
        Dim bars As CommandBars = TheApplication.CommandBars
        For i As Integer = bars(1).Controls.Count To 1 Step -1
            If bars(1).Controls(i).Caption = BrandingManager.mainMenu OrElse bars(1).Controls(i).Tag = "mnuIA" Then bars(1).Controls(i).Delete()
        Next
        For i As Integer = bars.Count To 1 Step -1
            Dim name As String = bars(i).Name
            If name = BrandingManager.mainToolbar OrElse name = BrandingManager.sliceToolbar OrElse name = BrandingManager.rowColToolbar OrElse name.StartsWith("IAWRS") Then bars(i).Delete()
        Next
        For Each item As CommandBarControl In popupMenuItems
            item.Delete()
        Next
        MenuItems = New ArrayList
        popupMenuItems = New ArrayList
    End Sub

    ''' <summary>Puts back Excel's reference style where the reporter changed it (oldReferenceStyle kept).</summary>
    Public Sub ResetReferenceStyle()
        If oldReferenceStyle IsNot Nothing AndAlso TheApplication IsNot Nothing Then
            CObj(TheApplication).ReferenceStyle = oldReferenceStyle
            oldReferenceStyle = Nothing
        End If
    End Sub
#End Region

End Class
