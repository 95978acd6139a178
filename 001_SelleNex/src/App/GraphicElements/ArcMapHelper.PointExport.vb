Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
Partial Module ArcMapHelper

    ''' <summary>
    ''' How many items a long run handles between two progress updates (and cancel polls): one
    ''' hundredth of the total, at least 1.
    ''' </summary>
    Public Function NumStep(ByVal nTotal As Integer) As Integer
        Return Math.Max(1, nTotal \ 100)
    End Function

    ''' <summary>
    ''' The name of the feature class's shape type, as the plug-in's string table gives it for a
    ''' polygon, a polyline, a multipoint and a point; empty for any other type.
    ''' </summary>
    Public Function GetShapeTypeName(ByVal pFC As IFeatureClass) As String
        Select Case pFC.ShapeType
            Case esriGeometryType.esriGeometryPolygon
                Return StringTable.setMsgBox(9173)
            Case esriGeometryType.esriGeometryPolyline
                Return StringTable.setMsgBox(9340)
            Case esriGeometryType.esriGeometryMultipoint
                Return StringTable.setMsgBox(54210)
            Case esriGeometryType.esriGeometryPoint
                Return StringTable.setMsgBox(16461)
            Case Else
                Return String.Empty
        End Select
    End Function

End Module
End Namespace
