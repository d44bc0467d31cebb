' Keeps the path of expression engines the user has drilled through and draws it. stack is a list
' of stackItem that starts with the root engine at token 0. checkThis either appends a new engine
' or truncates the list back to an engine already on the path, so no engine appears twice.
' displayStack rebuilds a panel with one group box per item that has a parent, highlights each
' item's token, and for the last item selects matching rows in two grids. Those rows are looked up
' through theEditableHeap and theStaticHeap, which must be filled before display.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports IARichText

Public NotInheritable Class stack
    Inherits ArrayList

    Public Sub New(ByVal aParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine)
        MyBase.new()

        ' The root engine always occupies position 0 with token position 0.
        Me.Clear()
        Me.Add(New stackItem(aParser, 0))
    End Sub

    ''' <summary>
    ''' Engines are matched by VM.GetHashCode. With A,B,C on the stack, checkThis(B) removes C and
    ''' leaves A,B, while checkThis(D) gives A,B,C,D. When the match is already last, nothing
    ''' changes and the passed item, including its tokenPos, is discarded.
    ''' </summary>
    Public Sub checkThis(ByVal anItem As stackItem)
        Dim found As Integer = -1
        Dim i As Integer
        Dim aStackItem As stackItem

        For i = 0 To Count - 1
            aStackItem = Me.Item(i)
            If aStackItem.VM.GetHashCode = anItem.VM.GetHashCode Then
                found = i
                Exit For
            End If
        Next

        If found = -1 Then                      ' not in the stack
            Me.Add(anItem)
        ElseIf (Me.Count - 1 <> found) Then     ' remove everything after it
            For i = Me.Count - 1 To found + 1 Step -1
                Me.RemoveAt(i)
            Next
        End If
    End Sub

    Public Sub displayStack(ByVal pnl As Panel, _
                            ByVal grid1 As DataGrid, _
                            ByVal grid2 As DataGrid, _
                            ByVal f As frmDebug)
        Dim strFmtOptions As StringFormat = New StringFormat
        Dim i As Integer
        Dim aStackItem As stackItem
        Dim anRTB As IARichText.IARichText
        Dim aGroup As GroupBox
        Dim aToken As IAEngine.IAEngineMDX.Token
        Dim L3 As Integer
        Dim L4 As Integer
        Dim sizD As SizeF
        Dim Chars_Fitted As Integer
        Dim Lines_Filled As Integer
        Dim runningY As Integer = 10

        pnl.Controls.Clear()

        For i = 0 To Count - 1
            aStackItem = Me.Item(i)
            ' Items without a parent, such as a root engine, get no group box and are skipped
            ' entirely.
            If Not (aStackItem.VM.Parent Is Nothing) Then
                aToken = aStackItem.VM.TokenAt(aStackItem.tokenPos)
                ' The form caption ends up showing the token of the last item that has a parent and a token.
                If Not (aToken Is Nothing) Then
                    f.Text = aToken.Value
                End If

                aGroup = New GroupBox
                aGroup.Left = 10
                aGroup.Width = pnl.Width - 20
                aGroup.Height = 60
                aGroup.Top = runningY

                aGroup.Anchor = AnchorStyles.Top Or _
                                AnchorStyles.Bottom Or _
                                AnchorStyles.Left Or _
                                AnchorStyles.Right
                aGroup.Visible = True

                Try
                    aGroup.Text = aStackItem.VM.Parent.NameKey
                Catch ex As Exception
                End Try


                pnl.Controls.Add(aGroup)

                anRTB = New IARichText.IARichText
                anRTB.Left = 10
                anRTB.Width = aGroup.Width - 20
                anRTB.Top = 20

                anRTB.Anchor = AnchorStyles.Top Or _
                               AnchorStyles.Bottom Or _
                               AnchorStyles.Left Or _
                               AnchorStyles.Right
                If Not (aToken Is Nothing) Then
                    ' The text is still empty at this point, so L3 equals StartsAt and the
                    ' inclusive range is selected. For example, StartsAt 4 and EndsAt 7 select 4
                    ' characters from index 4.
                    L3 = anRTB.Text.Length + aToken.StartsAt
                    L4 = aToken.EndsAt - aToken.StartsAt + 1

                    anRTB.AppendText(aStackItem.VM.NameKey & vbCrLf)
                    anRTB.Select(L3, L4)

                    ' Tokens on earlier path items are shown in lime, and the current one on the
                    ' last item in yellow.
                    If i < Me.Count - 1 Then
                        anRTB.SelectionBackColor = Color.Lime
                    Else
                        anRTB.SelectionBackColor = Color.Yellow
                    End If
                Else
                    anRTB.AppendText(aStackItem.VM.NameKey & vbCrLf)
                End If

                ' The text is measured at a fixed width with an effectively unbounded height to
                ' get its wrapped height. The group box is then sized 40 pixels taller to leave
                ' room for its caption.
                sizD = New SizeF(anRTB.Width, 10000)
                Dim r As SizeF
                Using g As Graphics = anRTB.CreateGraphics
                    r = g.MeasureString(anRTB.Text, anRTB.Font, sizD, strFmtOptions, Chars_Fitted, Lines_Filled)
                End Using
                anRTB.Height = r.Height + 10
                aGroup.Height = anRTB.Height + 40
                anRTB.Visible = True

                aGroup.Controls.Add(anRTB)

                ' Each following box starts 20 pixels below the previous one.
                runningY = runningY + (aGroup.Height + 20)

                ' Only the last item drives the grid selection and scrolling, so when that item
                ' has no parent, neither happens.
                If i = Me.Count - 1 Then
                    highLightToken(aToken, grid1, grid2, aStackItem.VM)
                    pnl.ScrollControlIntoView(aGroup)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears selection for as many rows as each heap holds, which assumes each grid shows its heap
    ''' row for row. It then selects the row that FindHeapEntryOfToken returns, where -1 means no
    ''' match.
    ''' </summary>
    Private Sub highLightToken(ByVal aToken As IAEngine.IAEngineMDX.Token, _
                               ByVal grid1 As DataGrid, _
                               ByVal grid2 As DataGrid, _
                               ByVal parser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine)
        Dim i As Integer
        Dim j As Integer

        For i = 0 To theEditableHeap.Count - 1
            grid1.UnSelect(i)
        Next

        For i = 0 To theStaticHeap.Count - 1
            grid2.UnSelect(i)
        Next

        i = parser.FindHeapEntryOfToken(theEditableHeap, aToken)
        If i > -1 Then
            grid1.Select(i)
        End If

        j = parser.FindHeapEntryOfToken(theStaticHeap, aToken)
        If j > -1 Then
            grid2.Select(j)
        End If
    End Sub

End Class

''' <summary>
''' Pairs an expression engine with a token position inside it. The engine is fixed at construction,
''' while the position can change.
''' </summary>
Public NotInheritable Class stackItem

    Private p_VM As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
    Private p_tokenPos As Integer

    Public Sub New(ByVal VM As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine, _
                   ByVal tokenPos As Integer)
        Me.p_VM = VM
        Me.p_tokenPos = tokenPos


    End Sub

    Public ReadOnly Property VM() As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Get
            VM = p_VM
        End Get
    End Property

    Public Property tokenPos() As Integer
        Get
            tokenPos = p_tokenPos
        End Get
        Set(ByVal Value As Integer)
            p_tokenPos = Value
        End Set
    End Property

End Class
