''' <summary>
''' A reporting-services report placed in the workbook: its name (WRS1, WRS2, ...), the report's path and
''' server, and the engine's report-server client (theRS) that renders it.
''' </summary>
Public Class clsWRSReport

    Public name As String = ""
    Public serverFilename As String = ""
    Public serverURL As String = ""
    Public theRS As New AlteRo.IASQLRS

    ''' <summary>
    ''' Renders the report (or, given a report and its parameters "Name=value;...", the report a drill
    ''' link names) as a workbook file and returns its path, "" when the server gives nothing. The
    ''' drill cells are the links of the rendered sheets: row and column from 0, sheet, report, parameters.
    ''' </summary>
    Public Function render(ByVal linkReport As String, ByVal linkParameters As String, ByRef drillCells As ArrayList) As String
        Dim errorText As String = Nothing
        Dim file As String
        If linkReport = "" Then
            file = theRS.RenderAsXL(drillCells, errorText)
        Else
            file = theRS.RenderLinkAsXL(linkReport, linkParameters, drillCells, errorText)
        End If
        If errorText IsNot Nothing Then IAEngine.IADebug.WriteLine("clsWRSReport/render: " & errorText)
        Return If(file, "")
    End Function

    ''' <summary>The parameter toolbar of the report (Excel before 12); the ribbon has none.</summary>
    Public Sub createParamToolbar()
        If IAReporterClass.TheApplication Is Nothing Then Return
        If CDbl(IAReporterClass.TheApplication.Version) >= 12 Then Return
        Dim bar As Microsoft.Office.Core.CommandBar = IAReporterClass.TheApplication.CommandBars.Add("IAWRS" & name)
        bar.Visible = True
    End Sub

End Class
