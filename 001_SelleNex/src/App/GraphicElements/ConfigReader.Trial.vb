Namespace App.GraphicElements
Partial Module ConfigReader

    ''' <summary>
    ''' True when the licence lifts the trial's limits (the vertex cap of the point export). There
    ''' is no licence to read, so the limits apply.
    ''' </summary>
    Public Function bNop() As Boolean
        Return False
    End Function

End Module
End Namespace
