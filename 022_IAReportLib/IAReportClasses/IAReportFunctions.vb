Imports System.Globalization
Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports IAEngine.IAUserSession

''' <summary>
''' The worksheet functions of the reports (010's bridge forwards each call of 053's automation
''' add-in here). Every function finds the live report by its query name among the reports the
''' add-in holds in this Excel process (IAReporterClass.MainReport) and reads its answer from that
''' report's command, result and session. Rows, columns and dimensions are counted from 1, as on
''' the sheet. CELLVALUEXY and CELLVALUECUBE answer with type-tagged text: "I" before a number,
''' "S" before text.
''' </summary>
Public Class IAReportFunctions

    ''' <summary>The message queue of the server that drives this Excel (set by IASetMQ).</summary>
    Public Shared MessageQueueName As String = ""

    Public Sub New()
    End Sub

#Region "Finding the report"
    Private Function NotFound(ByVal queryName As String) As String
        Return "Query '" & queryName & "' is not open"
    End Function

    Private Function FindCommand(ByVal queryName As String) As IACommand
        If IAReporterClass.MainReport Is Nothing Then Return Nothing
        Dim report As clsSubReport = IAReporterClass.MainReport.itemByName(queryName)
        If report Is Nothing Then Return Nothing
        Return report.Command_Renamed
    End Function

    Private Function ResultAxis(ByVal command As IACommand, ByVal axis As IAAxisConstants) As IAResultAxis
        If command Is Nothing OrElse command.Result Is Nothing Then Return Nothing
        Return command.Result.ResultAxes(axis)
    End Function

    ''' <summary>The member of dimension dimensionNumber in row or column memberNumber of the result.</summary>
    Private Function AxisMember(ByVal queryName As String, ByVal axis As IAAxisConstants, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As IAMember
        Dim resAxis As IAResultAxis = ResultAxis(FindCommand(queryName), axis)
        If resAxis Is Nothing OrElse memberNumber < 1 OrElse memberNumber > resAxis.ResultCoordinates.Count Then Return Nothing
        Dim tuple As IAMemberSet = resAxis.ResultCoordinates(memberNumber - 1).Tuple
        If dimensionNumber < 1 OrElse dimensionNumber > tuple.Count Then Return Nothing
        Return tuple(dimensionNumber - 1)
    End Function

    Private Function FindMember(ByVal queryName As String, ByVal name As String) As IAMember
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return Nothing
        Return command.Session.FindMemberByName(name)
    End Function

    Private Function MemberFormula(ByVal queryName As String, ByVal member As IAMember) As String
        If member Is Nothing Then Return ""
        Dim calc As IACalcMember = FindCommand(queryName).Session.FindCalcMemberByName(member.UniqueName)
        If calc Is Nothing Then Return ""
        Return calc.ExpressionString
    End Function

    Private Function PropertyOf(ByVal member As IAMember, ByVal propertyName As String) As String
        If member Is Nothing Then Return ""
        Dim value As String = member.Properties.PropertyByName(propertyName)
        If value Is Nothing Then value = member.GetMemberProperty(propertyName)
        Return If(value, "")
    End Function

    ''' <summary>A row or column of the result by its number ("I3") or by a member or row name ("SRoad").</summary>
    Private Function FindCoordinate(ByVal coordinates As IAResultCoordinates, ByVal tagged As String) As Integer
        Dim text As String = tagged.Substring(1)
        If tagged.StartsWith("I") Then Return Integer.Parse(text.Trim()) - 1
        For i As Integer = 0 To coordinates.Count - 1
            Dim tuple As IAMemberSet = coordinates(i).Tuple
            Dim names As New List(Of String)
            For j As Integer = 0 To tuple.Count - 1
                If tuple(j).UniqueName = text OrElse tuple(j).Caption = text Then Return i
                names.Add(tuple(j).Caption)
            Next
            If String.Join(" ", names.ToArray()) = text Then Return i
        Next
        Return -1
    End Function

    ''' <summary>"I" and the number in the current culture (053 reads it back so), else "S" and the text.</summary>
    Private Function Tagged(ByVal value As Object, ByVal formatted As String) As String
        If value IsNot Nothing AndAlso Not TypeOf value Is String AndAlso IsNumeric(value) Then
            Return "I" & Convert.ToDouble(value).ToString(CultureInfo.CurrentCulture)
        End If
        Return "S" & If(formatted, "")
    End Function
#End Region

#Region "Cell values"
    Public Function CELLVALUEXY(ByVal queryName As String, ByVal rowMembers As String, ByVal colMembers As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing OrElse command.Result Is Nothing Then Return "S" & NotFound(queryName)
        Dim row As Integer = FindCoordinate(command.Result.ResultAxes(IAAxisConstants.AXIS_ROWS).ResultCoordinates, rowMembers)
        Dim col As Integer = FindCoordinate(command.Result.ResultAxes(IAAxisConstants.AXIS_COLUMNS).ResultCoordinates, colMembers)
        If row < 0 OrElse col < 0 OrElse row >= MAXROWS(queryName) OrElse col >= MAXCOLS(queryName) Then Return "S"
        Dim status As IADataStatusConstants
        Dim value As Object = command.Result.ResultGrid.GetObject(row, col, status)
        Return Tagged(value, command.Result.ResultGrid.GetFormattedValue(row, col, status))
    End Function

    ''' <summary>The cube's value at the tuple of members, read through the report's session; formatted (1) gives the cube's text.</summary>
    Public Function CELLVALUECUBE(ByVal queryName As String, ByVal members As String, ByVal formatted As Integer) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return "S" & NotFound(queryName)
        ' The grid has two axes: the first member on the columns, the rest of the tuple on the rows, or
        ' for a single member the default member of another dimension.
        Dim split As Integer = members.IndexOf("],")
        Dim rest As String = If(split < 0, "", members.Substring(split + 2))
        If split < 0 Then
            For Each dimension As IADimension In command.Session.Dimensions
                If members.IndexOf(dimension.UniqueName & ".", StringComparison.OrdinalIgnoreCase) < 0 Then
                    rest = dimension.UniqueName & ".DefaultMember"
                    Exit For
                End If
            Next
        Else
            members = members.Substring(0, split + 1)
        End If
        Dim cellQuery As New IACommand
        cellQuery.Session = command.Session
        If Not cellQuery.ExecuteMDXString("SELECT {" & members & "} ON COLUMNS, {(" & rest & ")} ON ROWS FROM [" & command.Session.Cube.Name & "]") Then Return "S#N/A"
        Dim status As IADataStatusConstants
        Dim text As String = cellQuery.Result.ResultGrid.GetFormattedValue(0, 0, status)
        If formatted <> 0 Then Return "S" & text
        Return Tagged(cellQuery.Result.ResultGrid.GetObject(0, 0, status), text)
    End Function

    ''' <summary>A blank cell of the row or column headings: it only ties the cell to its report.</summary>
    Public Function BLANKROWCELL(ByVal queryName As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return ""
    End Function

    Public Function BLANKCOLCELL(ByVal queryName As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return ""
    End Function
#End Region

#Region "Members and dimensions"
    Public Function DIMENSIONNAME(ByVal queryName As String, ByVal name As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Dim dimension As IADimension = command.Session.Dimensions.FindDimensionByName(name)
        If dimension Is Nothing Then Return ""
        Return dimension.Caption
    End Function

    Public Function MEMBERNAME(ByVal queryName As String, ByVal name As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = FindMember(queryName, name)
        If member Is Nothing Then Return ""
        Return member.Caption
    End Function

    Public Function QUALIFIEDMEMBERNAME(ByVal queryName As String, ByVal member As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim found As IAMember = FindMember(queryName, member)
        If found Is Nothing Then Return ""
        Return found.UniqueName
    End Function

    Public Function MEMBERPROPERTY(ByVal queryName As String, ByVal member As String, ByVal propertyName As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return PropertyOf(FindMember(queryName, member), propertyName)
    End Function

    Public Function ROWMEMBERNAME(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = AxisMember(queryName, IAAxisConstants.AXIS_ROWS, dimensionNumber, memberNumber)
        Return If(member Is Nothing, "", member.Caption)
    End Function

    Public Function COLMEMBERNAME(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = AxisMember(queryName, IAAxisConstants.AXIS_COLUMNS, dimensionNumber, memberNumber)
        Return If(member Is Nothing, "", member.Caption)
    End Function

    Public Function ROWMEMBERCODE(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = AxisMember(queryName, IAAxisConstants.AXIS_ROWS, dimensionNumber, memberNumber)
        Return If(member Is Nothing, "", member.UniqueName)
    End Function

    Public Function COLMEMBERCODE(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = AxisMember(queryName, IAAxisConstants.AXIS_COLUMNS, dimensionNumber, memberNumber)
        Return If(member Is Nothing, "", member.UniqueName)
    End Function

    Public Function ROWMEMBERPROPERTY(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer, ByVal propertyName As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return PropertyOf(AxisMember(queryName, IAAxisConstants.AXIS_ROWS, dimensionNumber, memberNumber), propertyName)
    End Function

    Public Function COLMEMBERPROPERTY(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer, ByVal propertyName As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return PropertyOf(AxisMember(queryName, IAAxisConstants.AXIS_COLUMNS, dimensionNumber, memberNumber), propertyName)
    End Function

    ''' <summary>The MDX expression of a calculated member on the axis; "" for a cube member.</summary>
    Public Function ROWMEMBERFORMULA(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return MemberFormula(queryName, AxisMember(queryName, IAAxisConstants.AXIS_ROWS, dimensionNumber, memberNumber))
    End Function

    Public Function COLMEMBERFORMULA(ByVal queryName As String, ByVal dimensionNumber As Integer, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return MemberFormula(queryName, AxisMember(queryName, IAAxisConstants.AXIS_COLUMNS, dimensionNumber, memberNumber))
    End Function

    ''' <summary>The captions of every dimension of one row, one after another.</summary>
    Public Function CONCATROWNAME(ByVal queryName As String, ByVal memberNumber As Integer) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Dim names As New List(Of String)
        For d As Integer = 1 To MAXROWLEVELS(queryName)
            Dim member As IAMember = AxisMember(queryName, IAAxisConstants.AXIS_ROWS, d, memberNumber)
            If member IsNot Nothing Then names.Add(member.Caption)
        Next
        Return String.Join(" ", names.ToArray())
    End Function
#End Region

#Region "Pages"
    ''' <summary>The member selected for a dimension of the page (slicer) axis, or Nothing.</summary>
    Private Function PageMember(ByVal command As IACommand, ByVal dimName As String) As IAMember
        Dim selections As IADimSelections = command.Axes(IAAxisConstants.AXIS_FILTER).DimSelections
        Dim index As Integer = selections.FindDimensionByName(dimName)
        If index < 0 Then index = selections.FindDimensionByName("[" & dimName & "]")
        Dim member As IAMember = Nothing
        If index >= 0 Then selections(index).IsSingleMemberInSelection(member)
        Return member
    End Function

    Public Function PAGEVALUE(ByVal queryName As String, ByVal dimName As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = PageMember(command, dimName)
        Return If(member Is Nothing, "", member.UniqueName)
    End Function

    Public Function PAGEVALUENAME(ByVal queryName As String, ByVal dimName As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Dim member As IAMember = PageMember(command, dimName)
        Return If(member Is Nothing, "", member.Caption)
    End Function
#End Region

#Region "Sizes"
    Private Function CoordinateCount(ByVal queryName As String, ByVal axis As IAAxisConstants) As Integer
        Dim resAxis As IAResultAxis = ResultAxis(FindCommand(queryName), axis)
        Return If(resAxis Is Nothing, 0, resAxis.ResultCoordinates.Count)
    End Function

    Private Function LevelCount(ByVal queryName As String, ByVal axis As IAAxisConstants) As Integer
        Dim resAxis As IAResultAxis = ResultAxis(FindCommand(queryName), axis)
        Return If(resAxis Is Nothing, 0, resAxis.ResultDimensions.Count)
    End Function

    Public Function MAXROWS(ByVal queryName As String) As Integer
        Return CoordinateCount(queryName, IAAxisConstants.AXIS_ROWS)
    End Function

    Public Function MAXCOLS(ByVal queryName As String) As Integer
        Return CoordinateCount(queryName, IAAxisConstants.AXIS_COLUMNS)
    End Function

    Public Function MAXROWLEVELS(ByVal queryName As String) As Integer
        Return LevelCount(queryName, IAAxisConstants.AXIS_ROWS)
    End Function

    Public Function MAXCOLLEVELS(ByVal queryName As String) As Integer
        Return LevelCount(queryName, IAAxisConstants.AXIS_COLUMNS)
    End Function
#End Region

#Region "Report settings"
    Public Function REPORTTITLE(ByVal queryName As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Return command.QueryTitle
    End Function

    ''' <summary>Filter 1 or 2 of the rows: its type and limits, "" when there is none.</summary>
    Public Function REPFILTERSETTING(ByVal queryName As String, ByVal filterSetNumber As Integer) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Dim filterType As IAFilterTypeConstants
        Dim eliminate As Boolean
        Dim value1, value2 As Double
        Dim tuple As IAMemberSet = Nothing
        If filterSetNumber = 2 Then
            command.Axes(IAAxisConstants.AXIS_ROWS).GetFilter2Info(filterType, eliminate, value1, value2, tuple)
        Else
            command.Axes(IAAxisConstants.AXIS_ROWS).GetFilter1Info(filterType, eliminate, value1, value2, tuple)
        End If
        If filterType = IAFilterTypeConstants.FILTERTYPE_NONE Then Return ""
        Return filterType.ToString().Replace("FILTERTYPE_", "") & " " & value1.ToString(CultureInfo.CurrentCulture) & " " & value2.ToString(CultureInfo.CurrentCulture)
    End Function

    ''' <summary>The sort of the rows and the tuple it sorts by, "" when unsorted.</summary>
    Public Function REPSORTSETTING(ByVal queryName As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Dim sortType As IASortTypeConstants
        Dim tuple As IAMemberSet = Nothing
        command.Axes(IAAxisConstants.AXIS_ROWS).GetSortInfo(sortType, tuple)
        If sortType = IASortTypeConstants.SORTTYPE_NONE Then Return ""
        Dim text As String = sortType.ToString().Replace("SORTTYPE_", "")
        If tuple IsNot Nothing Then
            For i As Integer = 0 To tuple.Count - 1
                text &= " " & tuple(i).Caption
            Next
        End If
        Return text
    End Function

    ''' <summary>Whether the report suppresses empty rows or columns.</summary>
    Public Function REPEMPTYSETTING(ByVal queryName As String) As String
        Dim command As IACommand = FindCommand(queryName)
        If command Is Nothing Then Return NotFound(queryName)
        Return command.AnyAxisSuppress().ToString()
    End Function

    ''' <summary>The error the report wrote into its cell; a query that is not open says so instead.</summary>
    Public Function QUERYERROR(ByVal queryName As String, ByVal theError As String) As String
        If FindCommand(queryName) Is Nothing Then Return NotFound(queryName)
        Return theError
    End Function
#End Region

#Region "Drill, queue and menu"
    ''' <summary>A link to a Reporting Services report: the cell shows its display text.</summary>
    Public Function IADRILLRS(ByVal repName As String, ByVal display As String, ByVal report As String, ByVal drill As String) As String
        Return display
    End Function

    Public Sub IASetMQ(ByVal queueName As String)
        MessageQueueName = queueName
    End Sub

    Public Sub IAQuit()
        MessageQueueName = ""
    End Sub

    ''' <summary>The add-in's menu was chosen from the sheet: opens the ad-hoc report form once the reports are connected.</summary>
    Public Sub menuClicked()
        Dim reporter As New IAReporterClass
        If reporter.AllConnected Then reporter.ShowAdhocForm()
    End Sub
#End Region

End Class
