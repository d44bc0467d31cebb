''' <summary>
''' A reporting-services report placed in the workbook: its name (WRS1, WRS2, ...), the report's file and
''' server, and the rendering request (theRS) the add-in fills in.
''' </summary>
Public Class clsWRSReport

    ''' <summary>The report server request: which report, on which server.</summary>
    Public Class RenderRequest
        Public Report As String = ""
        Public Url As String = ""
    End Class

    Public name As String = ""
    Public serverFilename As String = ""
    Public serverURL As String = ""
    Public theRS As New RenderRequest

    ''' <summary>
    ''' Renders the report as a workbook file and returns its path, "" when the server gives nothing.
    ''' The rendered file is asked of the server at Url with the report's path, in Excel format.
    ''' </summary>
    Public Function render(ByVal param1 As String, ByVal param2 As String, ByRef drillCells As ArrayList) As String
        drillCells = New ArrayList
        If theRS.Url = "" OrElse theRS.Report = "" Then Return ""
        Dim target As String = IO.Path.Combine(IO.Path.GetTempPath(), name & ".xls")
        Try
            Using client As New Net.WebClient
                client.DownloadFile(theRS.Url.TrimEnd("/"c) & "?" & Uri.EscapeDataString(theRS.Report) & "&rs:Format=EXCEL", target)
            End Using
            Return target
        Catch ex As Exception
            IAEngine.IADebug.WriteLine("clsWRSReport/render: " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>The parameter toolbar of the report (Excel before 12); the ribbon has none.</summary>
    Public Sub createParamToolbar()
        If IAReporterClass.TheApplication Is Nothing Then Return
        If CDbl(IAReporterClass.TheApplication.Version) >= 12 Then Return
        Dim bar As Microsoft.Office.Core.CommandBar = IAReporterClass.TheApplication.CommandBars.Add("IAWRS" & name)
        bar.Visible = True
    End Sub

End Class
