''' <summary>One report (query) drawn on a worksheet: its engine command and session, and how it is drawn.</summary>
Public Class clsSubReport

    Public Enum eDrillModes
        eAlways
        eParentOnly
    End Enum

End Class
