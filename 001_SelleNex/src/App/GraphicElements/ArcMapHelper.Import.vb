Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
Partial Module ArcMapHelper

    ''' <summary>
    ''' True when the point holds no Z value (the host keeps an undefined Z as NaN).
    ''' </summary>
    Public Function IsZUndefined(ByVal pPoint As IPoint) As Boolean
        Return Double.IsNaN(pPoint.Z)
    End Function

End Module
End Namespace
