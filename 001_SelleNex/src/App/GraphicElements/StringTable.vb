Namespace App.GraphicElements
''' <summary>
''' Stand-in for the product's string table, whose data is not part of this source. Every lookup
''' returns "s" followed by the number (GetString(64) is "s64"), so equal numbers still give equal
''' strings. The six names are the ones the files call; they are one lookup.
''' </summary>
Public Module StringTable

    Public Function GetString(ByVal id As Integer) As String
        Return "s" & id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function VMsg(ByVal id As Integer) As String
        Return GetString(id)
    End Function

    Public Function LookupString(ByVal id As Integer) As String
        Return GetString(id)
    End Function

    Public Function Word(ByVal id As Integer) As String
        Return GetString(id)
    End Function

    Public Function setMsgBox(ByVal id As Integer) As String
        Return GetString(id)
    End Function

    Public Function aju(ByVal id As Integer) As String
        Return GetString(id)
    End Function

End Module
End Namespace
