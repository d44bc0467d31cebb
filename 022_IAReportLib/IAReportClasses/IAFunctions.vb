''' <summary>
''' The report functions 006 calls on a cell of a live report (TupleForCell, reportAtCell,
''' getSession); 006 makes one when it connects. The members stand in IAFunctions.Cells.vb.
''' </summary>
Public Class IAFunctions
End Class
