' Shows how a single cell of a multidimensional query is calculated: the selected row, column and
' slice members are loaded into an IACommand, and each member's formula is parsed into a tree of
' tokens whose values can be inspected, edited and stepped through. frmViewCalc_Load reads the
' caller's theTuple into theCommand, executes it, and builds trvTuple with one group node each for
' Row, Column and Slice. Under each group sit member nodes whose Tag is a Token. Selecting a node
' runs showMember, which fills txtFormula and txtValues and records each token's value span, and
' then selectGridValue. Clicks in either text box map a character position back to a Token through
' the parser. The shared fields theEditableHeap and theStaticHeap are filled by showTheValues and
' read by the grid, submit and copy handlers, and butStep drives the engine's single-step debugger
' through debugCB and a nested wait loop.
Imports IAEngine
Imports IAEngine.IAEngineMDX

Friend Class frmViewCalc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled by the caller before the form loads. frmViewCalc_Load reads index 1 (comma-separated
    ''' row member names), index 5 (column names), index 8 (slice count) and the slice names at 10,
    ''' 13, 16 and so on.
    ''' </summary>
    Friend theTuple() As Object
    Private theSession As IAEngine.IAUserSession.IASession
    Private theCommand As IAEngine.IAUserCommand.IACommand
    ''' <summary>
    ''' p_mdx, p_mdy and p_mdtick hold the position and tick count of the last left press. Both
    ''' text-box MouseDown handlers share these three fields to detect a double click by hand.
    ''' </summary>
    Private p_mdx As Integer
    Private p_mdy As Integer
    Private p_mdtick As Integer
    ''' <summary>
    ''' Holds the parser that debugCB last displayed. butStep clears it before each stepping run.
    ''' </summary>
    Private lastParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
    ''' <summary>
    ''' Stack display object for a stepping run. butStep creates it, and debugCB feeds it one
    ''' stackItem per engine step.
    ''' </summary>
    Private theStack As stack
    Private debugParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
    Private fDebug As frmDebug
    ''' <summary>
    ''' waiting keeps wait() spinning until butNext or butCancel clears it. Once cancelled is set,
    ''' debugCB returns at once for every remaining step.
    ''' </summary>
    Private waiting As Boolean
    Private cancelled As Boolean

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' setSession must be called after construction and before the form is shown, because
    ''' frmViewCalc_Load uses theSession and theCommand.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        theForms.setUpForm(Me, "View Formula", True)
    End Sub

    ''' <summary>
    ''' Runs at the start of frmViewCalc_Load. It passes every designer caption through
    ''' TerminologyManager, tagged as a form title, button or label, and replaces the caption with
    ''' the result.
    ''' </summary>
    Private Sub TranslateTexts()
        Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Other, Text)
        butCancel.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butCancel.Text)
        butClose.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butClose.Text)
        butCopy.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butCopy.Text)
        butNext.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butNext.Text)
        butReset.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butReset.Text)
        butStep.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butStep.Text)
        butSubmit.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Button, butSubmit.Text)
        lblCurrentView.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, lblCurrentView.Text)
        lblFormula.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, lblFormula.Text)
        lblValue.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, lblValue.Text)
        chkDebug.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, chkDebug.Text)
        colMember.Caption = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, colMember.Caption)
        colNewValue.Caption = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, colNewValue.Caption)
        colOldValue.Caption = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.Label, colOldValue.Caption)
    End Sub

#End Region

    ''' <summary>
    ''' Hands the form back to theForms.saveForm, the counterpart of the setUpForm call in the
    ''' constructor.
    ''' </summary>
    Private Sub frmViewCalc_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        theForms.saveForm(Me)
    End Sub

    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        ' butStep stays disabled only while butStep_Click is inside SingleStep. Cancelling first
        ' sets cancelled and clears waiting, so the nested wait loop can exit while the form
        ' closes.
        If Me.butStep.Enabled = False Then
            butCancel_Click(Nothing, Nothing)
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' While the left button is held, the pointer drags the selection across the tree and the
    ''' formula view follows the node under the mouse.
    ''' </summary>
    Private Sub trvTuple_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trvTuple.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim aNode As TreeNode = Me.trvTuple.GetNodeAt(e.X, e.Y)
            If Not (aNode Is Nothing) Then
                ' trvTuple_AfterSelect ignores its arguments and reads SelectedNode, so this call
                ' refreshes the currently selected node. The assignment below changes the
                ' selection, and WinForms raises AfterSelect for aNode when it differs.
                trvTuple_AfterSelect(Nothing, New TreeViewEventArgs(aNode))
                Me.trvTuple.SelectedNode = aNode
            End If
        End If
    End Sub

    Private Sub trvTuple_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles trvTuple.DoubleClick
        Dim theToken As Token
        Dim theMember As IAEngine.IAUserSession.IAMember
        Dim theAxis As IAEngine.IAUserCommand.IAAxis
        Dim dimTree As frmDimTree

        ' Group nodes (Row, Column, Slice) carry no Tag, so the Tag check also keeps the
        ' Parent.Parent test below from running on a top-level node, whose Parent is Nothing.
        If Me.trvTuple.SelectedNode Is Nothing Then Exit Sub
        If Me.trvTuple.SelectedNode.Tag Is Nothing Then Exit Sub

        theToken = Me.trvTuple.SelectedNode.Tag
        theMember = theToken.Member

        ' Only a member placed directly under a group node and not calculated can be re-chosen;
        ' dependants nested under calculated members cannot.
        If Me.trvTuple.SelectedNode.Parent.Parent Is Nothing AndAlso _
            Not theMember.IsCalculatedMember Then
            dimTree = New frmDimTree
            theAxis = Me.getAxisFor(theMember)
            If Not theAxis Is Nothing Then
                dimTree.dimTree.connect(theAxis, theMember.Hierarchy.Name)
                dimTree.dimTree.showCurrentSelections()
                If dimTree.ShowDialog() = DialogResult.OK Then
                    ' After the dialog returns OK, the first member of that hierarchy's selection
                    ' on the same axis is read back, and the tree is rebuilt from theCommand.
                    theMember = theCommand.Axes(theAxis.AxisConstant).DimSelections(theMember.Hierarchy.Name).MemberSet.Item(0)
                    Me.redrawTree()
                End If
            End If
        End If
    End Sub

    Private Sub txtFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFormula.MouseDown
        Dim theParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim selStart, selLen As Integer
        Dim doubleClick As Boolean

        ' A second left press at exactly the same X and Y within SystemInformation.DoubleClickTime
        ' counts as a double click. For example, with a 500 ms setting, a press 300 ms after the
        ' last one at the same point sets doubleClick. The stored position then becomes -1, so a
        ' third press cannot pair with the second.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'check for double click
            If e.X = p_mdx And e.Y = p_mdy Then
                'could be a double click
                'check elapsed ticks
                If Environment.TickCount - p_mdtick < SystemInformation.DoubleClickTime Then
                    'its a double click
                    p_mdx = -1
                    p_mdy = -1
                    p_mdtick = 0
                    doubleClick = True
                Else
                    'not a double click
                    'but reset the timers
                    p_mdx = e.X
                    p_mdy = e.Y
                    p_mdtick = Environment.TickCount
                End If
            Else
                'not a double click
                'but reset the timers
                p_mdx = e.X
                p_mdy = e.Y
                p_mdtick = Environment.TickCount
            End If

            ' just select and cursor-to a double-clicked value
            If Me.txtFormula.Text.Trim() = "" Then
                ' An empty formula has no tokens to map a click onto.
                Exit Sub
            End If
            ' The Parser member is late-bound on the node's Tag. Every tagged node in this form
            ' holds a Token.
            theParser = CType(Me.trvTuple.SelectedNode.Tag, Object).Parser
            ' The character index of the caret in txtFormula is the position handed to TokenAt.
            Dim p = Me.txtFormula.SelectionStart

            ' Any earlier highlight in both boxes is cleared to white before the new one is
            ' painted.
            Me.txtFormula.Select(0, Me.txtFormula.TextLength)
            Me.txtFormula.SelectionBackColor = System.Drawing.Color.White

            Me.txtValues.Select(0, Me.txtValues.TextLength)
            Me.txtValues.SelectionBackColor = System.Drawing.Color.White

            ' TokenAt maps a formula character index to the Token covering it. Nothing means the
            ' click fell outside every token, and in that case only the highlights are cleared.
            Dim theValue As Token = theParser.TokenAt(p)
            If Not theValue Is Nothing Then
                selectGridValue(theValue)
                If theValue.HasRealValue Then
                    selStart = theValue.StartsAt
                    ' EndsAt is inclusive here, hence the +1. A token with StartsAt 4 and EndsAt 9
                    ' highlights 6 characters.
                    selLen = theValue.EndsAt - theValue.StartsAt + 1
                    ' select formula amount
                    Me.txtFormula.Select(selStart, selLen)
                    Me.txtFormula.SelectionBackColor = System.Drawing.Color.Silver
                    'select values amount
                    If theValue.ValueStartsAt > -1 Then
                        ' ValueEndsAt is exclusive, because showMember stores Pos + Len. A value
                        ' written at Pos 6 with Len 4 spans 6 to 10 and selects 4 characters.
                        Me.txtValues.Select(theValue.ValueStartsAt, theValue.ValueEndsAt - theValue.ValueStartsAt)
                        Me.txtValues.SelectionBackColor = System.Drawing.Color.Silver
                    Else
                        ' A negative ValueStartsAt means no value span is known for this token, so
                        ' both boxes are returned to plain white.
                        Me.txtFormula.Select(0, Me.txtFormula.TextLength)
                        Me.txtFormula.SelectionBackColor = System.Drawing.Color.White
                        Me.txtFormula.Select(0, 0)

                        Me.txtValues.Select(0, Me.txtValues.TextLength)
                        Me.txtValues.SelectionBackColor = System.Drawing.Color.White
                        Me.txtValues.Select(0, 0)
                    End If
                End If
                ' On a double click the tree descends to the child node whose Tag is this same
                ' Token object.
                If doubleClick Then
                    Me.selectChildNode(theValue)
                End If
            End If
            ' Collapsing both selections to the start leaves the silver background as the only
            ' visible mark of the clicked token.
            Me.txtFormula.Select(0, 0)
            Me.txtValues.Select(0, 0)
            Me.txtFormula.ResumeLayout()
        End If

        ' A right click clears both highlights and moves the tree up one level. The move happens
        ' only when the parent is itself a member node with a Tag, so it never climbs onto a Row,
        ' Column or Slice group node.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.txtFormula.SuspendLayout()
            Me.txtFormula.Select(0, Me.txtFormula.TextLength)
            Me.txtFormula.SelectionBackColor = System.Drawing.Color.White
            Me.txtFormula.Select(0, 0)

            Me.txtValues.Select(0, Me.txtValues.TextLength)
            Me.txtValues.SelectionBackColor = System.Drawing.Color.White
            Me.txtValues.Select(0, 0)
            If Not (Me.trvTuple.SelectedNode.Parent Is Nothing) Then
                If Not (Me.trvTuple.SelectedNode.Parent.Tag Is Nothing) Then
                    Me.trvTuple.SelectedNode = Me.trvTuple.SelectedNode.Parent
                End If
            End If
            Me.txtFormula.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Searches only the direct children of the selected node. The match is by object identity
    ''' (Is), so it succeeds only when the Token passed in is the same instance that
    ''' showDependantMembers stored as a child's Tag.
    ''' </summary>
    Private Sub selectChildNode(ByVal withTokenOf As Token)
        Dim x As Integer
        Dim myNode As TreeNode = Me.trvTuple.SelectedNode

        For x = 0 To myNode.Nodes.Count - 1
            If myNode.Nodes(x).Tag Is withTokenOf Then
                Me.trvTuple.SelectedNode = myNode.Nodes(x)
                Exit Sub
            End If
        Next x
    End Sub

    ''' <summary>
    ''' Every IACommand built here is bound to the supplied session. All later axis moves, member
    ''' lookups and executions go through this pair.
    ''' </summary>
    Friend Sub setSession(ByVal aSession As IAEngine.IAUserSession.IASession)
        Me.theSession = aSession
        Me.theCommand = New IAEngine.IAUserCommand.IACommand
        Me.theCommand.Session = theSession
    End Sub

    Private Function getAxisFor(ByVal aMem As IAEngine.IAUserSession.IAMember) As IAEngine.IAUserCommand.IAAxis
        Dim x As Integer

        ' Members without a Dimension have no axis to find. Otherwise the axes are searched in the
        ' order rows, columns, filter, matching on hierarchy name, and the first axis holding that
        ' hierarchy is returned. Nothing is returned when none holds it.
        If aMem.Dimension Is Nothing Then Return Nothing

        ' get the dimension for the member
        For x = 0 To Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS).DimSelections.Count - 1
            If Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS).DimSelections.Item(x).Name = aMem.Hierarchy.Name Then
                Return Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS)
            End If
        Next x
        For x = 0 To Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS).DimSelections.Count - 1
            If Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS).DimSelections.Item(x).Name = aMem.Hierarchy.Name Then
                Return Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS)
            End If
        Next x
        For x = 0 To Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Count - 1
            If Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(x).Name = aMem.Hierarchy.Name Then
                Return Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER)
            End If
        Next x
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the two labels and text boxes for a token's member and records each token's value
    ''' span. Those spans let the MouseDown handlers map clicks between txtFormula and txtValues.
    ''' </summary>
    Private Sub showMember(ByVal t As IAEngine.IAEngineMDX.Token)
        'display the name and formula of the selected member
        Dim p As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim tk As IAEngine.IAEngineMDX.Token
        Dim val As Object
        Dim x As Integer
        Dim Pos As Integer
        Dim Len As Integer
        Dim MemColor As System.Drawing.Color
        Dim valS As String
        Dim valD As Double

        ' Tokens without a member, such as unresolved names, leave the display as it was.
        If t.Member Is Nothing Then Exit Sub

        Me.lblFormula.Text = "Formula for " & t.Member.Caption
        Me.lblValue.Text = "Values for " & t.Member.Caption

        'highlight the selected member
        Me.highlightSelectedMembersInTree()

        ' The token's own parser supplies the expression and the token list. A top-level parser
        ' has no formula of its own, so only its set value is shown.
        p = t.Parser
        Me.txtValues.Text = ""
        Me.txtFormula.Text = ""
        'first, handle the big case where the tree selection isn't a calculated member
        If p.IsTopParser Then
            ' The "n2" format gives two decimals with group separators: 1234.5 shows as 1,234.50
            ' under an English culture.
            Me.txtFormula.Text = t.Name & " = " & t.SetValue.ToString("n2")
            Me.txtValues.Text = t.SetValue.ToString("n2")
        Else
            'if the member isn't a calculated member, or we're just showing the values for the parser, then...
            Me.txtFormula.Text = p.Expression
            ' Each token is coloured in txtFormula: blue for calculated members, black for plain
            ' members and all non-member tokens, maroon for member or ID tokens that resolved to
            ' no member.
            For x = 0 To p.TokenList.Count - 1
                tk = p.TokenList(x)
                If tk.isa = IAEngineMDX.TokenEnum.Token_Member Or tk.isa = IAEngineMDX.TokenEnum.Token_ID Then
                    If Not tk.Member Is Nothing Then
                        If tk.Member.IsCalculatedMember Then
                            MemColor = System.Drawing.Color.Blue
                        Else
                            MemColor = System.Drawing.Color.Black
                        End If
                    Else
                        MemColor = System.Drawing.Color.Maroon
                    End If
                Else
                    MemColor = System.Drawing.Color.Black
                End If

                '-----------------------------------------
                Me.txtFormula.Select(tk.StartsAt, tk.EndsAt - tk.StartsAt)
                Me.txtFormula.SelectionColor = MemColor
                '-----------------------------------------
                val = tk.DisplayString()
                ' Numeric display strings are reformatted with "f2", which gives no group
                ' separator, so 1234.5 becomes 1234.50. Text values are written unchanged.
                If IsNumeric(val) Then
                    valD = val
                    valS = valD.ToString("f2")
                Else
                    valS = val
                End If
                ' Pos is read before appending, so it is where this token's value begins. Each
                ' value is followed by one space, which is excluded from Len.
                Pos = Me.txtValues.TextLength()
                Len = valS.Length
                Me.txtValues.AppendText(valS & " ")
                Me.txtValues.Select(Pos, Len)
                Me.txtValues.SelectionColor = MemColor

                ' A worked case: txtValues holds "12.00 " (6 characters), and the next value
                ' "3.50" gets ValueStartsAt 6 and ValueEndsAt 10. txtValues_MouseDown and
                ' TokenValueAt rely on these spans.
                tk.ValueStartsAt = Pos
                tk.ValueEndsAt = Pos + Len
            Next x
            'now show the values for the member
            showValues(t)
        End If
    End Sub

    ''' <summary>
    ''' Walks every node from the roots down and recolours member nodes: blue if the member is in
    ''' its axis's current selection, otherwise black.
    ''' </summary>
    Private Sub highlightSelectedMembersInTree()
        Dim tNod As TreeNode

        For Each tNod In trvTuple.Nodes()
            examineNodes(tNod)
        Next
    End Sub

    ''' <summary>
    ''' Recursive depth-first walk. Untagged nodes, meaning the group headers, keep their colour,
    ''' but their children are still visited.
    ''' </summary>
    Private Sub examineNodes(ByVal pNod As TreeNode)
        Dim cNod As TreeNode
        Dim theToken As Token
        Dim theMem As Object

        ' Tagged nodes whose Token has no member are set to black.
        If pNod.Tag Is Nothing = False Then
            theToken = CType(pNod.Tag, Token)
            theMem = theToken.Member
            If Not theMem Is Nothing Then
                If Me.isMemberSelected(theMem) Then
                    pNod.ForeColor = Color.Blue
                Else
                    pNod.ForeColor = Color.Black
                End If
            Else
                pNod.ForeColor = Color.Black
            End If
        End If

        For Each cNod In pNod.Nodes()
            examineNodes(cNod)
        Next
    End Sub

    ''' <summary>
    ''' aMem is typed Object, so Hierarchy and name are resolved at run time. A member whose
    ''' hierarchy is on no axis gives False.
    ''' </summary>
    Private Function isMemberSelected(ByVal aMem As Object) As Boolean
        Dim theAxis As IAEngine.IAUserCommand.IAAxis

        theAxis = getAxisFor(aMem)
        If Not theAxis Is Nothing Then
            ' Names are compared against the axis's member set for that hierarchy. If nothing
            ' matches, the function ends without a Return and yields the default value False.
            For x As Integer = 0 To theAxis.DimSelections(aMem.Hierarchy.name).MemberSet.Count - 1
                If theAxis.DimSelections(aMem.Hierarchy.name).MemberSet(x).Name = aMem.name Then
                    Return True
                End If
            Next
        Else
            'no axis found
            Return False
        End If
    End Function

    ''' <summary>
    ''' Refreshes both grids from the token's parser, which also resets the shared heap lists.
    ''' </summary>
    Private Sub showValues(ByVal t As IAEngine.IAEngineMDX.Token)
        clearTables()
        showTheValues(t.Parser)
    End Sub

    ''' <summary>
    ''' Rows are deleted from the last index down so that earlier indices stay valid while rows are
    ''' removed. A failure in either loop is swallowed, and AllowNew is then re-enabled so
    ''' showTheValues can add rows.
    ''' </summary>
    Private Sub clearTables()
        Dim x As Integer

        ' clear grdValues
        Try
            Me.dvwEditable.AllowDelete = True
            ' Deletion is allowed only for the duration of this loop.
            For x = Me.dvwEditable.Count - 1 To 0 Step -1
                Me.dvwEditable.Delete(x)
            Next x
            Me.dvwEditable.AllowDelete = False
        Catch
        End Try
        Me.dvwEditable.AllowNew = True

        Try
            Me.dvwStatic.AllowDelete = True
            For x = Me.dvwStatic.Count - 1 To 0 Step -1
                Me.dvwStatic.Delete(x)
            Next x
            Me.dvwStatic.AllowDelete = False
        Catch
        End Try
        Me.dvwStatic.AllowNew = True
    End Sub

    ''' <summary>
    ''' Loads the parser's editable and static heap entries into the two grids and keeps the lists
    ''' in theEditableHeap and theStaticHeap. Grid row x corresponds to list entry x, a pairing that
    ''' butSubmit_Click and selectGridValue rely on.
    ''' </summary>
    Private Sub showTheValues(ByVal p As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine)
        Dim h As IAEngine.IAEngineMDX.HeapEntry
        Dim theMem As IAEngine.IAUserSession.IAMember
        Dim x As Integer
        Dim r As DataRowView

        ' clear grdValues
        clearTables()

        ' This shared field is also replaced during single-stepping, when debugCB passes the
        ' parser currently executing.
        theEditableHeap = p.EditableHeapList()
        For x = 0 To theEditableHeap.Count - 1
            h = CType(theEditableHeap(x), IAEngine.IAEngineMDX.HeapEntry)
            r = Me.dvwEditable.AddNew()
            ' Member or ID entries that carry a MemberName show the session's caption for it. They
            ' fall back to the raw MemberName when the lookup finds no member, and any other entry
            ' shows its Name.
            If h.isa = IAEngineMDX.TokenEnum.Token_Member Or h.isa = IAEngineMDX.TokenEnum.Token_ID Then
                If h.MemberName Is Nothing = False Then
                    theMem = Me.theSession.FindMemberByName(h.MemberName)
                    If Not theMem Is Nothing Then
                        r(0) = theMem.Caption
                    Else
                        r(0) = h.MemberName
                    End If
                Else
                    r(0) = h.Name
                End If
            Else
                r(0) = h.Name
            End If
            ' Column 1 holds the entry's current value and column 2 its set value, which the user
            ' may overwrite. Convert.ToString turns Nothing into an empty string.
            r(1) = Convert.ToString(h.ObjectValue)
            r(2) = Convert.ToString(h.SetObject)
        Next x
        ' New rows are blocked again once loading ends, so the grid cannot grow past the heap
        ' list.
        Me.dvwEditable.AllowNew = False
        'and now the static list
        theStaticHeap = p.StaticHeapList()
        ' Static entries show only their SetValue in column 1.
        For x = 0 To theStaticHeap.Count - 1
            h = CType(theStaticHeap(x), IAEngine.IAEngineMDX.HeapEntry)
            r = Me.dvwStatic.AddNew()
            If h.isa = IAEngineMDX.TokenEnum.Token_Member Or h.isa = IAEngineMDX.TokenEnum.Token_ID Then
                If h.MemberName Is Nothing = False Then
                    theMem = Me.theSession.FindMemberByName(h.MemberName)
                    If Not theMem Is Nothing Then
                        r(0) = theMem.Caption
                    Else
                        r(0) = h.MemberName
                    End If
                Else
                    r(0) = h.Name
                End If
            Else
                r(0) = h.Name
            End If
            r(1) = Convert.ToString(h.SetValue)
        Next x
        Me.dvwStatic.AllowNew = False
    End Sub

    ''' <summary>
    ''' Copies edited New Value cells back into the root parser's editable heap, re-executes, and
    ''' redisplays. Any exception is caught and ignored, so a bad entry shows no message.
    ''' </summary>
    Private Sub butSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSubmit.Click
        Dim row As DataRowView
        Dim x As Integer
        Dim theParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim tNod As TreeNode
        Dim h As IAEngine.IAEngineMDX.HeapEntry
        Dim v As Object

        Try
            ' TopParent is taken so that edits apply to the outermost formula, whichever nested
            ' token is selected.
            theParser = CType(Me.trvTuple.SelectedNode.Tag, Object).Parser
            If Not theParser Is Nothing Then
                theParser = theParser.TopParent
                theEditableHeap = theParser.EditableHeapList()

                ' for each grid row
                For x = 0 To theEditableHeap.Count - 1
                    h = CType(theEditableHeap(x), IAEngine.IAEngineMDX.HeapEntry)
                    ' Row x is paired with heap entry x, which holds only while the grid was
                    ' filled from a list of the same order and length.
                    row = Me.dvwEditable.Item(x)
                    v = row(2)
                    ' An empty New Value cell, null or the empty text of an unset value, leaves that
                    ' heap entry unchanged, and so does a cell still showing the entry's value. Any
                    ' other content is passed to the engine as it is.
                    If Not v Is System.DBNull.Value AndAlso CStr(v) <> "" AndAlso CStr(v) <> Convert.ToString(h.SetObject) Then
                        h.SetObject = v
                    End If
                Next x
                'execute and redraw
                theParser.Execute()
                ' Setting SelectedNode to Nothing and then back forces AfterSelect to fire.
                ' Reassigning the same node alone would not raise it, and the formula text would
                ' not refresh.
                tNod = Me.trvTuple.SelectedNode
                Me.trvTuple.SelectedNode = Nothing
                Me.trvTuple.SelectedNode = tNod
                Me.showValues(CType(Me.trvTuple.SelectedNode.Tag, Token))
            End If
        Catch ex As Exception
            'make sure it executes - just punt
        End Try
    End Sub

    ''' <summary>
    ''' Highlights the grid rows holding the heap entries that belong to token t, after unselecting
    ''' all rows in both grids.
    ''' </summary>
    Private Sub selectGridValue(ByVal t As IAEngine.IAEngineMDX.Token)
        Dim x As Integer

        ' get the formula
        If theEditableHeap Is Nothing Or theStaticHeap Is Nothing Then
            ' After frmViewCalc_Load both lists are Nothing, so the first selection fills them
            ' from the token's parser.
            showTheValues(t.Parser)
        End If

        ' unselect both grids
        For x = 0 To theEditableHeap.Count - 1
            ' Rows are unselected by index up to each heap's Count, which matches the grid only
            ' while the two stay in step.
            Me.grdEditable.UnSelect(x)
        Next x
        For x = 0 To theStaticHeap.Count - 1
            Me.grdStatic.UnSelect(x)
        Next x

        If Not t.Parser Is Nothing Then
            ' FindHeapEntryOfToken returns -1 when the token has no entry in that list, and the
            ' grid is then left unselected.
            x = t.Parser.FindHeapEntryOfToken(theEditableHeap, t)
            If x > -1 Then
                Me.grdEditable.Select(x)
            End If

            x = t.Parser.FindHeapEntryOfToken(theStaticHeap, t)
            If x > -1 Then
                Me.grdStatic.Select(x)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds trvTuple from theCommand's current axes after a member is re-chosen. It uses the
    ''' first member of every row and column selection, and of filter selections only where
    ''' isInQuery is set.
    ''' </summary>
    Private Sub redrawTree()
        Dim tNod As TreeNode
        Dim theMem As IAEngine.IAUserSession.IAMember
        Dim theParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim x As Integer
        Dim thePar As TreeNode

        Me.trvTuple.BeginUpdate()
        Me.trvTuple.Nodes.Clear()

        ' CREATE TUPLE CAPTION 
        ' The row has first node
        ' The columns in the second node
        ' The slice members are the subsequent nodes
        thePar = Me.trvTuple.Nodes.Add("Row")
        For x = 0 To Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS).DimSelections.Count - 1
            ' Calculated members expand into their dependant tree. Plain members become one leaf
            ' tagged with the parser's first token.
            theMem = Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS).DimSelections.Item(x).MemberSet.Item(0)
            theParser = New IA_MDX_Expression_Engine(Me.theCommand, theMem)
            If theMem.IsCalculatedMember Then
                showDependantMembers(theParser.TokenList(0), thePar)
            Else
                tNod = thePar.Nodes.Add(theMem.Caption)
                tNod.Tag = theParser.TokenList(0)
                tNod.ForeColor = System.Drawing.Color.Black

            End If
        Next x
        thePar.Expand()
        thePar = Me.trvTuple.Nodes.Add("Column")
        For x = 0 To Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS).DimSelections.Count - 1
            theMem = Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS).DimSelections.Item(x).MemberSet.Item(0)
            theParser = New IA_MDX_Expression_Engine(Me.theCommand, theMem)
            If theMem.IsCalculatedMember Then
                showDependantMembers(theParser.TokenList(0), thePar)
            Else
                tNod = thePar.Nodes.Add(theMem.Caption)
                tNod.Tag = theParser.TokenList(0)
                tNod.ForeColor = System.Drawing.Color.Black
            End If
        Next x
        thePar.Expand()
        thePar = Me.trvTuple.Nodes.Add("Slice")
        For x = 0 To Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Count - 1
            If Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(x).isInQuery Then
                theMem = Me.theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(x).MemberSet.Item(0)
                theParser = New IA_MDX_Expression_Engine(Me.theCommand, theMem)
                If theMem.IsCalculatedMember Then
                    showDependantMembers(theParser.TokenList(0), thePar)
                Else
                    ' Slice leaves are labelled with the member Name, while rows and columns use
                    ' Caption. frmViewCalc_Load does the same.
                    tNod = thePar.Nodes.Add(theMem.Name)
                    tNod.Tag = theParser.TokenList(0)
                    tNod.ForeColor = System.Drawing.Color.Black
                End If
            End If
        Next x
        thePar.Expand()
        Me.highlightSelectedMembersInTree()
        Me.trvTuple.EndUpdate()
    End Sub

    ''' <summary>
    ''' Places every member named in theTuple on its axis, executes the command, builds the tree,
    ''' and selects the first row member so its formula appears.
    ''' </summary>
    Private Sub frmViewCalc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim x As Integer
        Dim z As TreeNode
        Dim tCount As Integer
        Dim theMemSet As IAEngine.IAUserSession.IAMemberSet
        Dim theMem As IAEngine.IAUserSession.IAMember
        Dim theParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim tNod As TreeNode
        Dim tList() As String

        TranslateTexts()
        Me.Cursor = Cursors.WaitCursor
        Me.trvTuple.BeginUpdate()
        Me.trvTuple.Nodes.Clear()

        ' receives a triplet of dimensionType+Name, key, value

        tList = theTuple(1).split(",")
        ' Rows
        For x = 0 To tList.Length - 1
            ' MoveDimension puts each member's hierarchy at position x on the row axis, and its
            ' selection is replaced by a member set holding only that member. Names the session
            ' cannot find leave theMem as Nothing.
            theMem = Me.theSession.FindMemberByName(tList(x))
            Me.theCommand.MoveDimension(theMem.Hierarchy.Name, IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS, x)
            theMemSet = Me.theSession.CreateMemberSet()
            theMemSet.Add(theMem)
            theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS).DimSelections.Item(theMem.Hierarchy.Name).MemberSet = theMemSet
        Next x

        ' Columns
        tList = theTuple(5).split(",")
        For x = 0 To tList.Length - 1
            theMem = Me.theSession.FindMemberByName(tList(x))
            Me.theCommand.MoveDimension(theMem.Hierarchy.Name, IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS, x)
            theMemSet = Me.theSession.CreateMemberSet()
            theMemSet.Add(theMem)
            theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS).DimSelections.Item(theMem.Hierarchy.Name).MemberSet = theMemSet
        Next x

        ' Slice
        tCount = theTuple(8)
        ' Slice names sit three indices apart starting at 10. With tCount 2 they are read from
        ' theTuple(10) and theTuple(13), and placed at filter positions 0 and 1.
        For x = 1 To tCount
            theMem = Me.theSession.FindMemberByName(theTuple(x * 3 + 7))
            Me.theCommand.MoveDimension(theMem.Hierarchy.Name, IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER, x - 1)
            theMemSet = Me.theSession.CreateMemberSet()
            theMemSet.Add(theMem)
            theCommand.Axes(IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER).DimSelections.Item(theMem.Hierarchy.Name).MemberSet = theMemSet
        Next x

        ' The command runs before any parser is built, so each parser below works against the
        ' query as just arranged.
        Me.theCommand.Execute()

        ' create tuple caption

        ' The row has first node
        ' The columns in the second node
        ' The slice members are the subsequent nodes

        ' Rows
        tList = theTuple(1).split(",")
        tNod = Me.trvTuple.Nodes.Add("Row")
        ' Each member gets its own parser, which is executed before its tokens are placed in the
        ' tree. Calculated members expand into their dependants, and plain ones become a single
        ' leaf.
        For x = 0 To tList.Length - 1
            theMem = Me.theSession.FindMemberByName(tList(x))
            theParser = New IA_MDX_Expression_Engine(Me.theCommand, theMem)
            theParser.Execute()
            If theMem.IsCalculatedMember Then
                showDependantMembers(theParser.TokenList(0), tNod)
            Else
                z = tNod.Nodes.Add(theMem.Caption)
                z.Tag = theParser.TokenList(0)
                z.ForeColor = System.Drawing.Color.Black
            End If
        Next x
        tNod.Expand()

        ' Columns
        tList = theTuple(5).split(",")
        tNod = Me.trvTuple.Nodes.Add("Column")
        For x = 0 To tList.Length - 1
            theMem = Me.theSession.FindMemberByName(tList(x))
            theParser = New IA_MDX_Expression_Engine(Me.theCommand, theMem)
            theParser.Execute()
            If theMem.IsCalculatedMember Then
                showDependantMembers(theParser.TokenList(0), tNod)
            Else
                z = tNod.Nodes.Add(theMem.Caption)
                z.Tag = theParser.TokenList(0)
                z.ForeColor = System.Drawing.Color.Black
            End If
        Next x
        tNod.Expand()
        tCount = theTuple(8)
        tNod = Me.trvTuple.Nodes.Add("Slice")
        For x = 1 To tCount
            theMem = Me.theSession.FindMemberByName(theTuple(x * 3 + 7))
            theParser = New IA_MDX_Expression_Engine(Me.theCommand, theMem)
            theParser.Execute()
            If theMem.IsCalculatedMember Then
                showDependantMembers(theParser.TokenList(0), tNod)
            Else
                z = tNod.Nodes.Add(theMem.Name)
                z.Tag = theParser.TokenList(0)
                z.ForeColor = System.Drawing.Color.Black
            End If
        Next x
        tNod.Expand()

        ' tidy up for static/editable values
        theEditableHeap = Nothing
        theStaticHeap = Nothing
        Me.highlightSelectedMembersInTree()
        Me.trvTuple.EndUpdate()

        ' Selecting the first child of the Row group fires AfterSelect and shows its formula, so
        ' at least one row member is required.
        tNod = Me.trvTuple.Nodes.Item(0).Nodes.Item(0)
        Me.trvTuple.SelectedNode = tNod
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Adds a node for member or ID token t under aNod, then adds one child per member or ID token
    ''' in t's formula, recursing into calculated members. Other token kinds add nothing, and
    ''' t.Member must be set.
    ''' </summary>
    Private Sub showDependantMembers(ByVal t As Token, ByVal aNod As TreeNode)
        Dim tk As Token
        Dim leafNode As TreeNode
        Dim cNode As TreeNode
        Dim Cap As String
        Dim X2 As Integer
        Dim ImgIdx As Integer
        Dim theCalcMem As IAEngine.IAUserSession.IACalcMember

        ' only add members or cubes (calc members)
        If (t.isa = IAEngineMDX.TokenEnum.Token_ID) Or _
            (t.isa = IAEngineMDX.TokenEnum.Token_Member) Then

            ' Calculated members are labelled as caption = formula-in-captions and use image 1;
            ' plain members use image 0.
            Cap = t.Member.Caption
            If t.Member.IsCalculatedMember Then
                theCalcMem = Me.theSession.CalcMembers.Item(t.Member.Name)
                Cap = Cap & " = " & tokenAsCaptions(t)
                ImgIdx = 1
            Else
                ImgIdx = 0
            End If

            ' Duplicates are skipped by caption among aNod's direct children. A member referenced
            ' twice in one formula therefore appears once, with its children added the first time
            ' only.
            If nodeExists(aNod, Cap) = False Then
                cNode = aNod.Nodes.Add(Cap)
                cNode.SelectedImageIndex = ImgIdx
                cNode.ImageIndex = ImgIdx
                cNode.Tag = t
                ' The loop covers t's own parser, so each child Tag is a Token from that list, the
                ' same objects that TokenAt and TokenValueAt can return.
                For X2 = 0 To t.Parser.TokenList.Count - 1
                    tk = t.Parser.TokenList(X2)
                    If tk.isa = IAEngineMDX.TokenEnum.Token_ID Or _
                        tk.isa = IAEngineMDX.TokenEnum.Token_Member Then

                        If Not tk.Member Is Nothing Then
                            If tk.Member.IsCalculatedMember Then
                                ' A calculated dependant becomes a full subtree of its own under
                                ' cNode.
                                showDependantMembers(tk, cNode)
                            Else
                                If nodeExists(cNode, tk.Member.Caption) = False Then
                                    leafNode = cNode.Nodes.Add(tk.Member.Caption)
                                    leafNode.ForeColor = Color.Black
                                    leafNode.Tag = tk
                                End If
                            End If
                        Else
                            ' Tokens without a member are shown in maroon under their raw name,
                            ' matching their colour in txtFormula.
                            If nodeExists(cNode, tk.Name) = False Then
                                leafNode = cNode.Nodes.Add(tk.Name)
                                leafNode.ForeColor = Color.Maroon
                                leafNode.Tag = tk
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares withCaption against the Text of underNode's direct children, exactly and
    ''' case-sensitively. Deeper nodes are not checked.
    ''' </summary>
    Function nodeExists(ByVal underNode As TreeNode, ByVal withCaption As String) As Boolean
        Dim x As Integer
        For x = 0 To underNode.Nodes.Count - 1
            If underNode.Nodes(x).Text = withCaption Then
                Return True
            End If
        Next x

        Return False
    End Function

    ''' <summary>
    ''' Joins the formula's tokens with no separators. Member tokens give their caption, unresolved
    ''' ones their Name, and others their Value. A member with caption Sales, a token with Value "-"
    ''' and a member with caption Cost give "Sales-Cost".
    ''' </summary>
    Private Function tokenAsCaptions(ByVal t As Token) As String
        Dim x As Integer
        Dim tk As Token

        tokenAsCaptions = ""
        For x = 0 To t.Parser.TokenList.Count - 1
            tk = t.Parser.TokenList(x)

            If tk.isa = IAEngineMDX.TokenEnum.Token_Member Or _
                tk.isa = IAEngineMDX.TokenEnum.Token_ID Then

                If Not tk.Member Is Nothing Then
                    tokenAsCaptions = tokenAsCaptions & tk.Member.Caption
                Else
                    tokenAsCaptions = tokenAsCaptions & tk.Name
                End If
            Else
                tokenAsCaptions = tokenAsCaptions & tk.Value
            End If
        Next x

    End Function

    ''' <summary>
    ''' Every selection change runs here: a tagged node shows its formula and highlights its grid
    ''' rows, and any other node clears both text boxes.
    ''' </summary>
    Private Sub trvTuple_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvTuple.AfterSelect
        Dim tTag As IAEngine.IAEngineMDX.Token

        If Not Me.trvTuple.SelectedNode Is Nothing Then
            If Not Me.trvTuple.SelectedNode.Tag Is Nothing Then
                tTag = CType(Me.trvTuple.SelectedNode.Tag, IAEngine.IAEngineMDX.Token)
                ' display the formula
                Me.showMember(tTag)
                ' display the value
                Me.selectGridValue(tTag)
            Else
                Me.txtFormula.Text = ""
                Me.txtValues.Text = ""
            End If
        Else
            Me.txtFormula.Text = ""
            Me.txtValues.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Calls ResetValues on the root parser of the selected token, then reloads the grids. The node
    ''' is reselected so AfterSelect repaints the formula and value text.
    ''' </summary>
    Private Sub butReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butReset.Click
        Dim theParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim tNod As TreeNode

        If Me.trvTuple.SelectedNode.Tag Is Nothing Then Exit Sub
        theParser = CType(Me.trvTuple.SelectedNode.Tag, Object).Parser
        If Not theParser Is Nothing Then
            theParser = theParser.TopParent
            ' ResetValues acts on TopParent, so values set on any nested formula in this tree are
            ' reset together.
            theParser.ResetValues()
            ' redisplay the values
            Me.showValues(CType(Me.trvTuple.SelectedNode.Tag, Token))
            tNod = Me.trvTuple.SelectedNode
            Me.trvTuple.SelectedNode = Nothing
            Me.trvTuple.SelectedNode = tNod
        End If
    End Sub

    ''' <summary>
    ''' Runs the selected token's parser one step at a time. SingleStep calls debugCB for each step
    ''' and does not return until evaluation ends, so the buttons are switched for the whole run.
    ''' </summary>
    Private Sub butStep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStep.Click
        If Me.trvTuple.SelectedNode Is Nothing Then Exit Sub
        If Me.trvTuple.SelectedNode.Tag Is Nothing Then Exit Sub

        ' Tags without a parser cannot be stepped.
        debugParser = CType(Me.trvTuple.SelectedNode.Tag, Object).Parser
        If debugParser Is Nothing Then Exit Sub

        ' setup the stack object
        theStack = New stack(CType(Me.trvTuple.SelectedNode.Tag, Object).Parser)

        ' cancel last instruction window selection
        lastParser = Nothing

        ' set up the debug window
        fDebug = New frmDebug()
        fDebug.TopMost = True
        ' The debug window is created every time but shown only when chkDebug is ticked. Its
        ' visibility decides below whether debugCB pauses on every step.
        If Me.chkDebug.Checked Then
            fDebug.Show()
        End If

        ' do the stack display
        theStack.displayStack(Me.pnlStack, Me.grdEditable, Me.grdStatic, fDebug)

        ' enable/disable buttons appropriately
        Me.butNext.Enabled = True
        Me.butCancel.Enabled = True
        ' Disabling butStep marks a run in progress, the state butClose_Click tests. Clearing
        ' cancelled lets this run pause again after an earlier cancel.
        Me.butStep.Enabled = False
        cancelled = False

        ' call the method in the engine that will call my debug callback
        debugParser.SingleStep(New IA_MDX_Expression_Engine.Debug_Callback(AddressOf debugCB))

        ' switch buttons back on exit
        Me.butNext.Enabled = False
        Me.butCancel.Enabled = False
        Me.butStep.Enabled = True

        ' Closing may fail if the window was already closed while waiting, and the error is
        ' ignored.
        Try
            fDebug.Close()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Called by the engine for each step. a(0) is cast to the parser, a(2) to the token position,
    ''' and a(3) to a(7) to the strings shown on fDebug. After refreshing the display it blocks in
    ''' wait() until Next or Cancel, which holds the engine at this step.
    ''' </summary>
    Private Sub debugCB(ByVal a() As Object)
        ' store this at this point in time
        Dim parser As IA_MDX_Expression_Engine
        Dim tokenPos As Integer
        Dim instruct As String
        Dim pcV As String
        Dim raV As String
        Dim rbV As String
        Dim riV As String
        Dim thisItem As stackItem

        ' After Cancel every remaining step returns at once, so SingleStep runs to the end without
        ' pausing.
        If cancelled Then Exit Sub

        ' get the parser object
        parser = CType(a(0), IA_MDX_Expression_Engine)

        ' get the tokenPos
        tokenPos = CType(a(2), Integer)

        ' get the params
        pcV = CType(a(3), String)
        ' These strings go straight onto fDebug's labels, whether or not the window is visible.
        raV = CType(a(4), String)
        rbV = CType(a(5), String)
        riV = CType(a(6), String)
        instruct = CType(a(7), String)

        ' store the params
        Me.fDebug.lblPC.Text = pcV
        Me.fDebug.lblRA.Text = raV
        Me.fDebug.lblRB.Text = rbV
        Me.fDebug.lblRI.Text = riV
        Me.fDebug.lblInstruction.Text = instruct

        ' setup the item just passed to the debug callback
        thisItem = New stackItem(parser, tokenPos)

        ' insert this item into the stack and
        Me.theStack.checkThis(thisItem)
        ' With the debug window hidden, a step is skipped without pausing in two cases: its token
        ' position lies before the top stack item's, or it is at the same position in the same
        ' parser (compared by hash code). The top item then takes the new position, and the grids
        ' and stack are redrawn from this parser before wait() blocks.
        If theStack.Count > 0 Then
            ' make sure the debug window is visible. This needs to be done this way to stop
            ' a flicker from an infinite loop of the debug window popping in and popping out
            If Me.fDebug.Visible = False Then
                ' it is invisible
                ' if the tokenPos is LESS THAN the top item on the stack then 
                If tokenPos < Me.theStack.Item(Me.theStack.Count - 1).tokenPos Then
                    ' RETURN and dont check anything else
                    Exit Sub
                ElseIf tokenPos = Me.theStack.Item(Me.theStack.Count - 1).tokenPos Then
                    ' if the tokenPos is the same, check that the parser is not the same as the TOSI
                    ' if the parser is the same then return, else fall through and continue
                    If parser.GetHashCode() = Me.theStack.Item(Me.theStack.Count - 1).vm.GetHashCode() Then
                        ' Returning here skips the display and the wait, so the engine runs on to
                        ' its next step.
                        Exit Sub
                    End If
                End If
            End If
            ' update the position of the TOSI
            Me.theStack.Item(Me.theStack.Count - 1).tokenpos = tokenPos
        End If

        ' SHOW THE STACK
        ' update the grids
        Me.showTheValues(parser)
        ' update the stack window
        Me.theStack.displayStack(Me.pnlStack, Me.grdEditable, Me.grdStatic, Me.fDebug)

        ' remember the last parser
        lastParser = parser

        ' wait for the butNext sub to fire to break
        Me.wait()
    End Sub

    ''' <summary>
    ''' Mirror of txtFormula_MouseDown for clicks in the values text. It shares the double-click
    ''' fields, maps the click with TokenValueAt, and highlights the value span and then the formula
    ''' span.
    ''' </summary>
    Private Sub txtValues_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtValues.MouseDown
        Dim theParser As IAEngine.IAEngineMDX.IA_MDX_Expression_Engine
        Dim selStart, selLen As Integer
        Dim doubleClick As Boolean

        ' get details of current parser
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'check for double click
            If e.X = p_mdx And e.Y = p_mdy Then
                'could be a double click
                'check elapsed ticks
                If Environment.TickCount - p_mdtick < SystemInformation.DoubleClickTime Then
                    'its a double click
                    p_mdx = -1
                    p_mdy = -1
                    p_mdtick = 0
                    doubleClick = True
                Else
                    'not a double click
                    'but reset the timers
                    p_mdx = e.X
                    p_mdy = e.Y
                    p_mdtick = Environment.TickCount
                End If
            Else
                'not a double click
                'but reset the timers
                p_mdx = e.X
                p_mdy = e.Y
                p_mdtick = Environment.TickCount
            End If

            ' just select and cursor-to a double-clicked value
            If Me.txtValues.Text.Trim() = "" Then
                Exit Sub
            End If
            ' The character index in txtValues is passed to TokenValueAt, which maps it onto the
            ' spans that showMember recorded.
            theParser = CType(Me.trvTuple.SelectedNode.Tag, Object).Parser
            Dim p = Me.txtValues.SelectionStart

            Me.txtFormula.Select(0, Me.txtFormula.TextLength)
            Me.txtFormula.SelectionBackColor = System.Drawing.Color.White

            Me.txtValues.Select(0, Me.txtValues.TextLength)
            Me.txtValues.SelectionBackColor = System.Drawing.Color.White

            Dim theToken As Token = theParser.TokenValueAt(p)
            If Not theToken Is Nothing Then
                Me.selectGridValue(theToken)

                If theToken.HasRealValue Then
                    ' The value span is end-exclusive, so its length is ValueEndsAt minus
                    ' ValueStartsAt.
                    selStart = theToken.ValueStartsAt
                    selLen = theToken.ValueEndsAt - theToken.ValueStartsAt
                    'select values amount
                    Me.txtValues.Select(selStart, selLen)
                    Me.txtValues.SelectionBackColor = System.Drawing.Color.Silver
                    ' select formula amount
                    If theToken.ValueStartsAt > -1 Then
                        ' The formula span is end-inclusive, so one is added. StartsAt 4 and
                        ' EndsAt 9 select 6 characters.
                        selStart = theToken.StartsAt
                        selLen = theToken.EndsAt - theToken.StartsAt + 1
                        Me.txtFormula.Select(selStart, selLen)
                        Me.txtFormula.SelectionBackColor = System.Drawing.Color.Silver
                    Else
                        Me.txtValues.Select(0, Me.txtValues.TextLength)
                        Me.txtValues.SelectionBackColor = System.Drawing.Color.White
                        Me.txtValues.Select(0, 0)

                        Me.txtFormula.Select(0, Me.txtFormula.TextLength)
                        Me.txtFormula.SelectionBackColor = System.Drawing.Color.White
                        Me.txtFormula.Select(0, 0)
                    End If
                End If
                If doubleClick Then
                    Me.selectChildNode(theToken)
                End If
            End If
            Me.txtFormula.Select(0, 0)
            Me.txtValues.Select(0, 0)
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.txtFormula.SuspendLayout()
            Me.txtFormula.Select(0, Me.txtFormula.TextLength)
            Me.txtFormula.SelectionBackColor = System.Drawing.Color.White
            Me.txtFormula.Select(0, 0)

            Me.txtValues.Select(0, Me.txtValues.TextLength)
            Me.txtValues.SelectionBackColor = System.Drawing.Color.White
            Me.txtValues.Select(0, 0)
            If Not (Me.trvTuple.SelectedNode.Parent Is Nothing) Then
                If Not (Me.trvTuple.SelectedNode.Parent.Tag Is Nothing) Then
                    Me.trvTuple.SelectedNode = Me.trvTuple.SelectedNode.Parent
                End If
            End If
            Me.txtFormula.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Nested message loop. DoEvents keeps the form responsive, so butNext or butCancel can run and
    ''' clear waiting while the engine's call stack is held inside debugCB.
    ''' </summary>
    Private Sub wait()
        Me.waiting = True
        ' The loop exits only when waiting becomes False, which butNext_Click and butCancel_Click
        ' do.
        Do Until waiting = False
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Releases the current wait(), letting the engine move to its next step.
    ''' </summary>
    Private Sub butNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butNext.Click
        ' continue from here
        Me.waiting = False
    End Sub

    ''' <summary>
    ''' Cancel releases the wait and also makes every later debugCB call return at once.
    ''' </summary>
    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        ' get out of here
        Me.cancelled = True
        Me.waiting = False
    End Sub

    ''' <summary>
    ''' After the frmCopyValues dialog returns OK, writes the tuple tree and both heap lists into
    ''' theApplication's active Excel sheet. The dialog's result is the only thing read from it.
    ''' </summary>
    Private Sub butCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCopy.Click
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim x As Integer
        Dim r As Integer
        Dim prefPos As Integer
        Dim tNod As TreeNode
        Dim theMem As IAEngine.IAUserSession.IAMember
        Dim fDlg As frmCopyValues
        Dim heapItem As IAEngine.IAEngineMDX.HeapEntry

        fDlg = New frmCopyValues
        If fDlg.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        ' Writing starts at cell (1,1) of whatever sheet is active, overwriting existing contents.
        xlSheet = theApplication.ActiveSheet

        ' store the selected ROW
        xlSheet.Cells(1, 1).value = "Current Selections"
        ' r is the last row written and prefPos the current column depth. dumpNodes advances both
        ' by reference, so the first tree node lands on row 2.
        r = 1
        prefPos = 0

        ' loop thru'
        For x = 0 To trvTuple.Nodes.Count - 1
            ' Each root is dumped with its subtree; depth becomes the column, so Row sits in
            ' column 1 and its members in column 2.
            tNod = trvTuple.Nodes(x)
            dumpNodes(tNod, xlSheet, r, prefPos)
        Next x

        ' store values (add items as necessary)
        prefPos = 1

        ' STORE THE EDITABLE VALUES
        If Not (theEditableHeap Is Nothing) Then
            ' Adding 2 leaves one blank row before the section heading. Each section has a heading
            ' row and a header row, then one row per entry.
            r = r + 2
            xlSheet.Cells(r, 1).value = "Editable Values"
            r = r + 1
            xlSheet.Cells(r, 1).value = "Item"
            xlSheet.Cells(r, 2).value = "Old Value"
            xlSheet.Cells(r, 3).value = "New Value"
            r = r + 1
            ' prefPos is 1 from here, so Item, Old Value and New Value land in columns 1, 2 and 3
            ' under their headers.
            For x = 0 To theEditableHeap.Count - 1
                heapItem = CType(theEditableHeap(x), IAEngine.IAEngineMDX.HeapEntry)
                ' IF isa is one of the 'editable' CASE
                If heapItem.isa = IAEngineMDX.TokenEnum.Token_Member Or heapItem.isa = IAEngineMDX.TokenEnum.Token_ID Then
                    ' token is a member of some description
                    If heapItem.MemberName Is Nothing = False Then
                        ' token IS a member {ia_membername or ia_cubename}
                        theMem = Me.theSession.FindMemberByName(heapItem.MemberName)
                        If Not theMem Is Nothing Then
                            ' found the member
                            xlSheet.Cells(r, prefPos).value = theMem.Caption
                        Else
                            ' token is some other kind??
                            xlSheet.Cells(r, prefPos).value = heapItem.MemberName
                        End If
                    Else
                        'token is a non-member of some type, or the system wants to see the values not the captions
                        xlSheet.Cells(r, prefPos).value = heapItem.Name
                    End If
                Else
                    'editable heap isn't a member or cube. so shows the value not the caption
                    xlSheet.Cells(r, prefPos).value = heapItem.Name
                End If

                ' Columns 2 and 3 take the entry's current value and its set value, as in the
                ' editable grid.
                xlSheet.Cells(r, prefPos + 1).value = Convert.ToString(heapItem.ObjectValue)
                xlSheet.Cells(r, prefPos + 2).value = Convert.ToString(heapItem.SetObject)
                r = r + 1
            Next x
        End If

        ' STORE THE STATIC VALUES
        If Not (theStaticHeap Is Nothing) Then
            ' Sections appear only for lists that have been loaded. They stay Nothing after
            ' frmViewCalc_Load until a selection fills them.
            r = r + 2
            xlSheet.Cells(r, 1).value = "Static Values"
            r = r + 1
            xlSheet.Cells(r, 1).value = "Item"
            xlSheet.Cells(r, 2).value = "Old Value"
            xlSheet.Cells(r, 3).value = "New Value"
            r = r + 1
            For x = 0 To theStaticHeap.Count - 1
                heapItem = CType(theStaticHeap(x), IAEngine.IAEngineMDX.HeapEntry)
                ' IF isa is one of the 'editable' CASE
                If heapItem.isa = IAEngineMDX.TokenEnum.Token_Member Or heapItem.isa = IAEngineMDX.TokenEnum.Token_ID Then
                    ' token is a member of some description
                    If heapItem.MemberName Is Nothing = False Then
                        ' token IS a member {ia_membername}
                        theMem = Me.theSession.FindMemberByName(heapItem.MemberName)
                        If Not theMem Is Nothing Then
                            ' found the member
                            xlSheet.Cells(r, prefPos).value = theMem.Caption
                        Else
                            ' token is NOT an member
                            xlSheet.Cells(r, prefPos).value = heapItem.MemberName
                        End If
                    Else
                        'editable heap isn't a member or cube. so shows the value not the caption
                        xlSheet.Cells(r, prefPos).value = heapItem.Name
                    End If
                Else
                    'editable heap isn't a member or cube. so shows the value not the caption
                    xlSheet.Cells(r, prefPos).value = heapItem.Name
                End If

                xlSheet.Cells(r, prefPos + 1).value = Convert.ToString(heapItem.ObjectValue)
                xlSheet.Cells(r, prefPos + 2).value = Convert.ToString(heapItem.SetObject)
                r = r + 1
            Next x
        End If
    End Sub

    ''' <summary>
    ''' Writes the tree in pre-order. r increases by one for every node and never goes back, while c
    ''' goes one column deeper for each level of nesting.
    ''' </summary>
    Private Sub dumpNodes(ByVal aNod As TreeNode, ByVal ws As Microsoft.Office.Interop.Excel.Worksheet, ByRef r As Integer, ByRef c As Integer)
        Dim tNod As TreeNode
        Dim x As Integer

        ' c is raised on entry and lowered on exit, so siblings share a column and a child is one
        ' column to the right. With r 1 and c 0, Row goes to (2,1) and its first member to (3,2).
        c = c + 1
        r = r + 1
        ws.Cells(r, c).value = aNod.Text
        For x = 0 To aNod.Nodes.Count - 1
            tNod = aNod.Nodes.Item(x)
            dumpNodes(tNod, ws, r, c)
        Next x
        ' Restoring c lets the caller's next sibling start back in this node's column.
        c = c - 1
    End Sub

End Class
