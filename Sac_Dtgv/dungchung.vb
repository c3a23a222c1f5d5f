Public Module dungchung
    ''' <summary>
    ''' One value shared process-wide, overwritten by each FormFilter: the typed text on Enter, ""
    ''' on Escape.
    ''' </summary>
    Public SearchText As String = ""
End Module
