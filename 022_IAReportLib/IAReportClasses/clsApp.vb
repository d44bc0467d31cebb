''' <summary>Holds the Excel application for the report classes (set by the add-in's Auto_Open).</summary>
Public Class clsApp
    Public XlApp As Microsoft.Office.Interop.Excel.Application
End Class
