' Supplies the ribbon's supertip text, the page-number label and a shared error dialog for the
' Report add-in class. Each supertip callback switches on the Id of the ribbon control asking for
' text. It passes a fixed English phrase through TerminologyManager._MSG_ with the APPLICATION
' text type, so the terminology layer decides the wording actually shown. Ids not listed give an
' empty string. The page-number callback only hands back what is held in ribbonbuttonsstate.
' ShowGenericErrorMessage restores the screen and, unless the reporter was called from the web,
' shows a modal crash form.
Option Strict On
Option Explicit On

Imports System.IO
Imports Microsoft.Office.Interop
Imports IAReportClasses
Imports ValmeVex.Utility
Imports Microsoft.Office.Core
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Drawing.Imaging
Imports ValmeVex.Client
Imports System.Messaging

Partial Public NotInheritable Class Report
    Inherits AddInBase
    Implements Extensibility.IDTExtensibility2
    Implements Microsoft.Office.Core.IRibbonExtensibility
    Implements Microsoft.Office.Core.ICustomTaskPaneConsumer

#Region "Ribbon Events"

    ''' <summary>
    ''' The group and each of its menu items share this one callback and are told apart only by
    ''' control.Id, so a new menu item needs its own Case here.
    ''' </summary>
    Public Function GetStylesGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        Select Case control.Id
            Case "ValmeVex.Styles.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Styles")
            Case "mnuExceptionStyle"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Highlight and colour cells based on data ranges.")
            Case "mnuStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Edit the Styles on the report.")
            Case "mnuMemberFormats"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Member Formats")
            Case "mnuApplyStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Apply formats to cells")
            Case "mnuViewStyles"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "View formats that can be applied to cells")
            Case "mnuCubeFormats"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Cube Formats")
        End Select
        ' An unmatched Id falls through to an empty string instead of raising an error.
        Return ""
    End Function

    Public Function GetReportSetsGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        Select Case control.Id
            Case "ValmeVex.ReportSets.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Report Set")
            Case "mnuDefineRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Select the report set criteria. A report set enables you to run the same report numerous times based on varying criteria.")
            Case "mnuRepSetSub"
                ' Repeats the text of mnuDefineRepSet, so edit both entries together to keep them
                ' matching.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Select the report set criteria. A report set enables you to run the same report numerous times based on varying criteria.")
            Case "mnuRepSetNames"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Change the way that the report names appear on the contents page.")
            Case "mnuRunRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Once report set criteria have been set run a local report set.")
            Case "mnuRunRepSetSub"
                ' Repeats the text of mnuRunRepSet, so edit both entries together to keep them
                ' matching.
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Once report set criteria have been set run a local report set.")
            Case "mnuRunSrvRepSet"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Once report set criteria have been set run a server report set.")
            Case "mnuRepSetOptions"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Decide in which format you want to output the report set.")
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Works the same way as the other supertip callbacks, covering the settings group and its
    ''' three menu items.
    ''' </summary>
    Public Function GetSettingsGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        Select Case control.Id
            Case "ValmeVex.Settings.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Settings")
            Case "mnuPersonalise"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Edit global settings to Personalise ValmeVex.")
            Case "mnuIAOrganiseLibraries"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "View and manage the local and central libraries.")
            Case "mnuIAOrganiseConnections"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "View and manage the connections and views stored in the local and central libraries.")
        End Select

        Return ""
    End Function


    Public Function GetOthersGroupSuperTip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        Select Case control.Id
            Case "ValmeVex.Others.Group"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Others")
            ' Select Case compares strings exactly under the default binary comparison, so this
            ' lower-case "mnuhelp" must match the control Id letter for letter.
            Case "mnuhelp"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Display the online help file.")
            Case "mnuAbout"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "Enter licence key and find out ValmeVex version.")
            Case "mnuProperties"
                Return TerminologyManager._MSG_(TerminologyManager.TextType.APPLICATION, "View the report properties.")
        End Select

        Return ""
    End Function



#End Region

#Region "Page Events"

    ''' <summary>
    ''' The label is not computed here. It shows whatever string was last stored in PageNumberValue.
    ''' </summary>
    Public Function GetPageNumber(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        Return ribbonbuttonsstate.PageNumberValue
    End Function


#End Region ' Page Events

#Region "Utility Procedures"

    Private Sub ShowGenericErrorMessage(ByVal e As Exception)

        ' The screen is restored on every call, including the web case where no dialog follows.
        screenOn()

        ' When called from the web, no modal form is shown, so nothing waits on user input, and
        ' the exception is not reported by this method.
        If iareporter.CalledFromWeb = False Then
            Dim crashhandler As New frmCrash
            crashhandler.message = e.Message
            crashhandler.stack = e.StackTrace
            ' ShowDialog blocks the caller until the crash form is closed.
            crashhandler.ShowDialog()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The values are 0, 2, 3 and 4. No member has the value 1, so an integer 1 cast to this type
    ''' has no name.
    ''' </summary>
    Private Enum eSubSetActions
        SUB_FIRST = 0
        SUB_NEXT = 2
        SUB_PREVIOUS = 3
        SUB_TOP = 4
    End Enum
End Class
