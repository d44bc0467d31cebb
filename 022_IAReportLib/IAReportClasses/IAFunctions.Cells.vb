Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports IAEngine.IAUserSession
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' The cell functions 006 calls on a data cell of a drawn report: the tuple behind the cell, the
''' name of the report at the cell and that report's session.
''' </summary>
Partial Public Class IAFunctions

    ''' <summary>
    ''' The tuple behind a data cell of a report, Nothing for a header cell or a cell outside every
    ''' report. (1) holds the row members and (5) the column members, unique names separated by
    ''' commas; (8) holds the count of slice members, whose unique names sit at (10), (13), (16)...
    ''' </summary>
    Public Function TupleForCell(ByVal cell As Range) As Object()
        Dim name As String = reportAtCell(cell)
        If name = "" Then Return Nothing
        Dim report As clsSubReport = IAReporterClass.MainReport.itemByName(name)
        Dim command As IACommand = report.Command_Renamed
        If command Is Nothing OrElse command.Result Is Nothing Then Return Nothing
        Dim row As Integer = cell.Row - report.topRow - report.headerRows
        Dim column As Integer = cell.Column - report.leftColumn - report.headerColumns
        If row < 0 OrElse column < 0 Then Return Nothing

        Dim slices As New List(Of String)
        For Each selection As IADimSelection In command.Axes(IAAxisConstants.AXIS_FILTER).DimSelections
            If selection.isInQuery AndAlso selection.MemberSet.Count > 0 Then slices.Add(selection.MemberSet(0).UniqueName)
        Next
        Dim tuple(9 + 3 * slices.Count) As Object
        tuple(1) = AxisTuple(command, IAAxisConstants.AXIS_ROWS, row)
        tuple(5) = AxisTuple(command, IAAxisConstants.AXIS_COLUMNS, column)
        tuple(8) = slices.Count
        For i As Integer = 0 To slices.Count - 1
            tuple(10 + 3 * i) = slices(i)
        Next
        Return tuple
    End Function

    ''' <summary>The name of the report that covers the cell, or "".</summary>
    Public Function reportAtCell(ByVal cell As Range) As String
        Return New IAReporterClass().GetReportAtCell(cell)
    End Function

    ''' <summary>The session of the named report, Nothing when there is no such report.</summary>
    Public Function getSession(ByVal reportName As String) As IASession
        If IAReporterClass.MainReport Is Nothing Then Return Nothing
        Dim report As clsSubReport = IAReporterClass.MainReport.itemByName(reportName)
        If report Is Nothing Then Return Nothing
        Return report.session
    End Function

    Private Function AxisTuple(ByVal command As IACommand, ByVal axis As IAAxisConstants, ByVal index As Integer) As String
        Dim members As IAMemberSet = command.Result.ResultAxes(axis).ResultCoordinates(index).Tuple
        Dim names As New List(Of String)
        For i As Integer = 0 To members.Count - 1
            names.Add(members(i).UniqueName)
        Next
        Return String.Join(",", names)
    End Function

End Class
