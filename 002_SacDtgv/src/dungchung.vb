Module dungchung
    ''' <summary>
    ''' One value shared process-wide, overwritten by each FormFilter on Enter or Escape.
    ''' </summary>
    Public SearchText As String = ""
End Module
