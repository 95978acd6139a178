Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
Partial Module ArcMapHelper

    ''' <summary>
    ''' The XY tolerance of the feature class's spatial reference; 0 when it has none.
    ''' </summary>
    Public Function GetTolerance(ByVal pFC As IFeatureClass) As Double
        Dim oTolerance As ISpatialReferenceTolerance = TryCast(CType(pFC, IGeoDataset).SpatialReference, ISpatialReferenceTolerance)
        If oTolerance Is Nothing Then Return 0
        Return oTolerance.XYTolerance
    End Function

End Module
End Namespace
