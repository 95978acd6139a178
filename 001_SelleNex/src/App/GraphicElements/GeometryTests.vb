Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
''' <summary>
''' Tests on the host's geometries.
''' </summary>
Module GeometryTests

    ''' <summary>
    ''' True when the point has a Z value to take. With bValueOnly a Z that is a number is enough (a
    ''' vertex taken out of a shape's point collection); otherwise the point must be Z-aware too.
    ''' </summary>
    Public Function ETM_HasZ(ByVal pPt As IPoint, ByVal bValueOnly As Boolean) As Boolean
        If pPt Is Nothing OrElse pPt.IsEmpty OrElse Double.IsNaN(pPt.Z) Then Return False
        If bValueOnly Then Return True
        Dim pZAware As IZAware = TryCast(pPt, IZAware)
        Return pZAware IsNot Nothing AndAlso pZAware.ZAware
    End Function

End Module
End Namespace
