Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>Graphics on the focus map: drawn, selected, grouped, counted and deleted by name.</summary>
Public Class ElementToolsTests

    Private Shared Function Pt(ByVal x As Double, ByVal y As Double) As IPoint
        Dim p As IPoint = New PointClass()
        p.PutCoords(x, y)
        Return p
    End Function

    ''' <summary>The names of the container's elements, sorted ("" for an unnamed one).</summary>
    Private Shared Function Names(ByVal container As IGraphicsContainer) As String
        ' The container is walked from Reset until Next gives Nothing, and each name is quoted, so
        ' an unnamed element appears as ''; sorting makes the result independent of drawing order.
        Dim found As New List(Of String)
        container.Reset()
        Dim e As IElement = container.Next()
        While e IsNot Nothing
            found.Add("'" & CType(e, IElementProperties).Name & "'")
            e = container.Next()
        End While
        found.Sort()
        Return String.Join(",", found)
    End Function

    <Fact>
    Public Sub DrawsNamedGraphicsThenSelectsGroupsCountsAndDeletesThemByName()
        Dim map As New MapClass()
        SharedState.MxApplication = New ApplicationClass(map, New EditorClass())
        Dim line As IPointCollection = New PolylineClass()
        line.AddPoint(Pt(0, 0))
        line.AddPoint(Pt(4, 3))
        Dim area As IPointCollection = New PolygonClass()
        ' The last point repeats the first, closing the ring of the polygon.
        For Each c In {Pt(0, 0), Pt(0, 2), Pt(2, 2), Pt(0, 0)}
            area.AddPoint(c)
        Next
        ET_DrawPoint(Pt(1, 1), "a")
        ET_DrawPolylineGraphic(line, "b")
        ET_DrawPolygonGraphic(area, "c")
        ET_DrawPoint(Pt(5, 5), "a")
        ET_DrawPoint(Pt(6, 6), "a")
        ETN_DeleteGraphicElements("a", True, True)
        ' Of the three points named a, one is removed by the delete call and two remain.
        Assert.Equal("'a','a','b','c'", Names(map))

        Assert.Equal(2, ET_SelectGraphicsByName("a", "esriGeometryMarkerSymbol", "Add"))
        Assert.Equal(3, ET_SelectGraphicsByName("", "ESRI_FillSymbol", "Add"))
        Assert.Equal(1, ET_SelectGraphicsByName("c", "esriGeometryAny", "PickRemove"))
        Assert.Equal(0, ET_SelectGraphicsByName("c", "esriGeometryAny", "Remove"))
        Assert.Equal(1, ET_SelectGraphicsByName("b", "esriGeometryLine", "Add"))
        ' Grouping the selection leaves nothing selected and puts one unnamed group in place of b,
        ' so the names go from a,a,b,c to '',a,a,c.
        Assert.True(ET_GroupSelectedGraphics())
        Assert.Equal(0, ET_CountSelectedGraphics())
        Assert.Equal("'','a','a','c'", Names(map))

        ET_GroupGraphicsByName("ac", New List(Of String) From {"a", "c"}, True)
        ' Grouping by the names a and c under "ac" leaves a single element named "ac-Group" in
        ' place of those three.
        Assert.Equal("'','ac-Group'", Names(map))
        ETN_DeleteGraphicElements("ac-Group", True)
        Assert.Equal("''", Names(map))
        ' A name of a single space together with the group kind selects the one unnamed group that
        ' is left.
        Assert.Equal(1, ET_SelectGraphicsByName(" ", "esriGeometryGroup", "Add"))
        Assert.True(ET_DeleteSelectedGraphics())
        Assert.Equal("", Names(map))
        ' With the map already empty there is nothing to delete, and the call returns False.
        Assert.False(ET_DeleteSelectedGraphics())
    End Sub

    <Fact>
    Public Sub TheEditorsCurrentLayerSuitsTheShapeTypeOfItsClass()
        Dim editor As New EditorClass()
        SharedState.MxApplication = New ApplicationClass(New MapClass(), editor)
        ' With no current layer, no shape type is suitable.
        Assert.False(ET_IsSuitableAll("esriGeometryAll"))
        editor.SetCurrentLayer(New FeatureLayerClass With {.FeatureClass = New FeatureClass("lines", esriGeometryType.esriGeometryPolyline, Nothing)}, 0)
        ' With a polyline class as the current layer, the polyline-or-polygon kind is suitable,
        ' while point and AnyLine are not.
        Assert.True(ET_IsSuitableAll("esriGeometryPolylinePolygon"))
        Assert.False(ET_IsSuitableAll("esriGeometryPoint"))
        Assert.False(ET_IsSuitableAll("esriGeometryAnyLine"))
    End Sub

End Class
