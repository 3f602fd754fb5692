''' <summary>
''' Stand-in for the library's string table, which the first commit does not hold. Each offset
''' gives the token "s" &amp; offset, so code that compares or writes these strings stays
''' consistent with itself.
''' </summary>
Friend Module StringTable
    Public Function GetString(ByVal offset As Integer) As String
        Return "s" & offset
    End Function
End Module
