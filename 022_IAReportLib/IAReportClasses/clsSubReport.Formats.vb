Imports IAEngine.IAEngineEnum
Imports IAEngine.IAUserCommand
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' The formats of a drawn report: the cube's own number formats (when cubeFormats is on) and the
''' user's member formats (IAReporterClass.UserFormats), set on the value cells after a drawing.
''' </summary>
Partial Public Class clsSubReport

    ''' <summary>The value cells take the cube's format of each cell (its FORMAT_STRING).</summary>
    Public cubeFormats As Boolean

    ''' <summary>
    ''' Sets the number format of each value cell: the cube's when cubeFormats is on; then, when the
    ''' user's formats are asked for, the format of a member of its column or of its row (the row's wins).
    ''' </summary>
    Public Sub applyFormats(ByVal userFormats As Boolean)
        If drawnRows = 0 OrElse Not (cubeFormats OrElse userFormats) Then Return
        Dim grid As IAResultGrid = Command_Renamed.Result.ResultGrid
        Dim formats As Dictionary(Of String, String) = If(userFormats, IAReporterClass.UserFormats(), New Dictionary(Of String, String))
        Dim sheet As Worksheet = Worksheet
        For r As Integer = 0 To drawnRows - headerRows - 1
            For c As Integer = 0 To drawnColumns - headerColumns - 1
                Dim cell As Range = sheet.Cells(topRow + headerRows + r, leftColumn + headerColumns + c)
                Dim format As String = ""
                Dim cubeFormat As Object = If(cubeFormats, grid.GetCellProperty(r, c, IACellPropConstants.CELLPROP_FORMAT_STRING), Nothing)
                If cubeFormat IsNot Nothing AndAlso Not IsDBNull(cubeFormat) Then format = CStr(cubeFormat)
                Dim members As New List(Of String)
                For l As Integer = 0 To headerRows - 1
                    members.Add(memberAtCell(sheet.Cells(topRow + l, cell.Column)))
                Next
                For l As Integer = 0 To headerColumns - 1
                    members.Add(memberAtCell(sheet.Cells(cell.Row, leftColumn + l)))
                Next
                For Each memberName As String In members
                    If formats.ContainsKey(memberName) Then format = formats(memberName)
                Next
                If format <> "" Then cell.NumberFormat = format
            Next
        Next
    End Sub

End Class
