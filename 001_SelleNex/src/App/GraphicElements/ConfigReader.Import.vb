Namespace App.GraphicElements
Partial Module ConfigReader

    ''' <summary>
    ''' True when this copy may import past the trial's count (about 100 placemarks). There is no
    ''' licence, so the trial's count applies.
    ''' </summary>
    Public Function CheckNZ() As Boolean
        Return False
    End Function

End Module
End Namespace
