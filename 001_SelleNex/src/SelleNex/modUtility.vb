Namespace SelleNex
Public Module modUtility

    ''' <summary>
    ''' Kind of a segment point: an arc centre whose arc runs counter-clockwise (increasing angle)
    ''' or clockwise (decreasing angle) between its neighbours.
    ''' </summary>
    Public Enum geoFIG As Short
        geoARC_INCREASING = 1
        geoARC_DECREASING = 2
    End Enum

End Module
End Namespace
