' A modal dialog for picking members in the dimension tree control; the caller reads DialogResult
' to learn whether the user confirmed. The constructor registers the form with theForms under the
' title "Select Member". Each activation redraws the tree's saved and current selections. OK and
' Cancel both set the result and close, and closing always stores the window size through
' theForms.
Imports IADimensionTree
Imports IAEngine
Imports IAReportClasses
Imports Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports IAForms
Imports ValmeVex.Utility
Imports ValmeVex.Client

Public Class frmDimTree
  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

  Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        theForms.setUpForm(Me, "Select Member", True)

    End Sub

#End Region

  Private Sub TranslateTexts()
    ' translate texts

    '' title
    Me.Text = _MSG_(TextType.tFormTitle, Me.Text)

    '' commandbuttons
    butCancel.Text = _MSG_(TextType.tButton, butCancel.Text)
    butOK.Text = _MSG_(TextType.tButton, butOK.Text)
  End Sub

  ''' <summary>
  ''' Both the OK and Cancel paths end in Close, so the size is saved whichever button was used.
  ''' </summary>
  Private Sub frmDimTree_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    ' save user's form size
    theForms.saveForm(Me)
  End Sub

  Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
    ' DialogResult is set before Close so ShowDialog returns Cancel to the caller.
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
    ' Set before closing so the caller sees OK and goes on to read the selections from dimTree.
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  ''' <summary>
  ''' Activated fires every time the form regains focus, not only on the first show, so the
  ''' selections are restored after each switch back.
  ''' </summary>
  Private Sub frmDimTree_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    'restore selected items
    dimTree.showDimensionSelections()
    ' Called after showDimensionSelections, so the current selections are applied last.
    dimTree.showCurrentSelections()
  End Sub

  Private Sub frmDimTree_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'translate the texts
    TranslateTexts()
  End Sub

End Class
