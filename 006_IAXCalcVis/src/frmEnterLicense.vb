Imports ValmeVex.Utility

Friend Class frmEnterLicense
  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

  ''' <summary>
  ''' With showDontAsk False the checkbox is hidden, but OK still stores its unchecked state.
  ''' </summary>
  Public Sub New(ByVal showDontAsk As Boolean)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    '' set up this window automagically when generated
    theForms.setUpForm(Me, "Enter License", False)

    ' show/hide Dont ask checkbox
    chkDontAsk.Visible = showDontAsk

  End Sub

#End Region

  '
  ' translate texts 
  '
  Private Sub TranslateTexts()
    Me.Text = _MSG_(TextType.tFormTitle, Me.Text)

    ' commandbuttons
    butOK.Text = _MSG_(TextType.tButton, butOK.Text)

    ' labels etc.
    lblTitle.Text = _MSG_(TextType.tLabel, lblTitle.Text)

    ' checkboxes
    chkDontAsk.Text = _MSG_(TextType.tLabel, chkDontAsk.Text)
  End Sub


  ''' <summary>
  ''' The flag is written on every OK, so an unchecked box resets an earlier True to False; closing
  ''' by the title bar skips the write.
  ''' </summary>
  Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
    ' don't ask again...
    ValmeVex.Utility.WinRegistryHelper.fWriteValue("HKCU", ValmeVex.Client.Environment.Registry.CalcViewerTopRegKey, "DontAskCVLicense", chkDontAsk.Checked)
    Me.Close()
  End Sub

  ''' <summary>
  ''' Runs on every activation, so texts are retranslated and theForm is reset to this form whenever
  ''' it regains focus.
  ''' </summary>
  Private Sub frmEnterLicense_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    ' translation hook
    TranslateTexts()

    ' allow For launching other dialogs from this form (splash)
    theForms.theForm = Me

  End Sub

End Class
