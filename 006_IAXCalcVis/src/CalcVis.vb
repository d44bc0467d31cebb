' Holds the add-in's process-wide state: the Excel application, form helpers, the two heap lists
' that the stack display reads, and the product flags. It also has a check for running without an
' interactive user.
Option Strict Off
Option Explicit On

Imports IAEngine
Imports IAEngine.IAUserSession
Imports System.Windows.Forms


Module CalcVis

    Friend theApplication As Microsoft.Office.Interop.Excel.Application
    Public theForms As IAForms.IAForms
    Friend cvGuid As String = "{3AFE62F6-C08B-44ec-8860-811C410CB746}"

    Public theStaticHeap As ArrayList
    Public theEditableHeap As ArrayList
    Friend ProductInExtendPeriod As Boolean
    Friend productIsFull As Boolean
    Friend productIsEval As Boolean
    Friend iaf As IAReportClasses.IAFunctions

    ''' <summary>
    ''' Returns True for the SYSTEM account or any non-interactive session, so only an interactive
    ''' user other than SYSTEM yields False.
    ''' </summary>
    Public Function onServer() As Boolean
        If System.Environment.UserName.ToUpper = "SYSTEM" Then
            onServer = True
        ElseIf System.Environment.UserInteractive Then
            onServer = False
        Else
            onServer = True
        End If
    End Function

End Module
