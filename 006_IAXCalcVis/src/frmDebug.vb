' A debug window whose only behaviour is on load, where the title, the Close button and every
' instruction, PC, RA, RB and RI label get their texts from _MSG_. The Close button just closes
' the form. No other state or logic is held here, so the labels show whatever text the designer or
' the translation lookup gives them.
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports System.Windows.Forms.AxHost

Imports IAEngine
Imports IARichText
Imports IAXCalcVis.CalcVis_Common
Imports IAReportClasses.IAReportClass_Common
Imports IADimensionTree
Imports IAForms
Imports ValmeVex.Utility
Imports ValmeVex.Client

#Region " frmDebug "

Public Class frmDebug
  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

  Public Sub New()
        MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

#End Region

  ' translate texts 
  Private Sub TranslateTexts()
    ' Each control's current designer text is passed to _MSG_ with its text type, and the result
    ' replaces it, so the designer text serves as the input to the lookup.
    Me.Text = _MSG_(TextType.tFormTitle, Me.Text)

    ' commandbuttons
    butClose.Text = _MSG_(TextType.tButton, butClose.Text)

    ' labels
    lblInstruction.Text = _MSG_(TextType.tLabel, lblInstruction.Text)
    ' The labels come in pairs, with and without a trailing "i", and both members of each pair are
    ' translated.
    lblInstructioni.Text = _MSG_(TextType.tLabel, lblInstructioni.Text)
    lblPCi.Text = _MSG_(TextType.tLabel, lblPCi.Text)
    lblRA.Text = _MSG_(TextType.tLabel, lblRA.Text)
    lblRAi.Text = _MSG_(TextType.tLabel, lblRAi.Text)
    lblRB.Text = _MSG_(TextType.tLabel, lblRB.Text)
    lblRBi.Text = _MSG_(TextType.tLabel, lblRBi.Text)
    lblRI.Text = _MSG_(TextType.tLabel, lblRI.Text)
    lblRIi.Text = _MSG_(TextType.tLabel, lblRIi.Text)

  End Sub
  Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
    Me.Close()
  End Sub

  Private Sub frmDebug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Translation runs once, on Load, before the form is first shown.
    TranslateTexts()
  End Sub
End Class

#End Region
