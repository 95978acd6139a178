' Tests the geoprocessing side against real shapefiles that NetTopologySuite writes into a
' temporary folder owned by the instance. It covers the function factory's listing and lookup by
' name, the duplicate-marking tool's parameter validation against a map that holds the point
' layer, and DuplicateChecker.MarkDuplicates writing its marks. xUnit makes a new instance for
' each test, so each test gets a fresh folder. Dispose clears GPUtilities.HostMap, which the
' validation test sets, and deletes the folder.
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports Nts = NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

Public Class GeoprocessingTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "gp" & Guid.NewGuid().ToString("N"))

    ''' <summary>A point shapefile whose NAME values are a, b, a, c, a, b.</summary>
    Private Function MakePoints() As String
        Directory.CreateDirectory(folder)
        Dim shp = Path.Combine(folder, "points.shp")
        Dim features As New List(Of Nts.IFeature)
        For Each name In {"a", "b", "a", "c", "a", "b"}
            Dim attributes As New Nts.AttributesTable From {{"NAME", name}}
            ' Each point's x is the running feature count, so the six points lie at (0,1) through
            ' (5,1).
            features.Add(New Nts.Feature(New NetTopologySuite.Geometries.Point(features.Count, 1), attributes))
        Next
        Shapefile.WriteAllFeatures(features, shp)
        Return shp
    End Function

    Private Shared Function Marks(shp As String, field As String) As Integer()
        Return Shapefile.ReadAllFeatures(shp).Select(Function(f) CInt(f.Attributes(field))).ToArray()
    End Function

    <Fact>
    Public Sub FactoryListsItsToolsAndCreatesThemByName()
        Dim factory As IGPFunctionFactory = New LORBEVANFactory
        Dim names = factory.GetFunctionNames()
        Dim listed As New List(Of String)
        ' The enumerator is reset before the walk, and Next gives Nothing after the last name,
        ' which ends the loop.
        names.Reset()
        Dim name = names.Next()
        While name IsNot Nothing
            listed.Add(name.Name)
            Assert.Equal(name.Name, factory.GetFunctionName(name.Name).Name)
            Assert.IsType(Of LORBEVANFactory)(name.Factory)
            name = names.Next()
        End While
        ' The factory lists exactly two tools, in this order.
        Assert.Equal({"ExportToGoogleEarth", "FieldMarkDuplicates"}, listed.ToArray())

        Dim tool = factory.GetFunction("FieldMarkDuplicates")
        Assert.IsType(Of LORBEVANFieldMarkDuplicates)(tool)
        Assert.Equal("FieldMarkDuplicates", CType(tool.FullName, IGPName).Name)
        ' An unknown name gives Nothing from both lookups rather than throwing.
        Assert.Null(factory.GetFunction("NoSuchTool"))
        Assert.Null(factory.GetFunctionName("NoSuchTool"))
    End Sub

    <Fact>
    Public Sub MarkDuplicatesToolValidatesItsParameters()
        Dim tool As IGPFunction = New LORBEVANFieldMarkDuplicates
        Dim params = tool.ParameterInfo
        Assert.Equal(4, params.Count)
        Assert.Equal(esriGPParameterType.esriGPParameterTypeDerived, CType(params.Element(3), IGPParameter).ParameterType)
        ' With no values set, validation reports an error as its first message.
        Assert.Equal(esriGPMessageType.esriGPMessageTypeError, tool.Validate(params, True, Nothing).GetMessage(0).Type)

        Dim map As New MapClass
        Dim fc = FeatureClass.Open(MakePoints())
        map.AddLayer(New FeatureLayerClass With {.Name = fc.AliasName, .FeatureClass = fc})
        ' Validation looks up the first parameter as a layer of this map. Dispose clears the map
        ' again.
        GPUtilities.HostMap = map
        Dim i = 0
        ' The three values are the input layer, the field and the choice, in parameter order. The
        ' fourth parameter is derived and gets no text.
        For Each value In {"points", "NAME", StringTable.GetString(212226)}
            CType(params.Element(i), IGPParameter).Value.SetAsText(value)
            i += 1
        Next
        Dim messages = tool.Validate(params, True, Nothing)
        Assert.Equal(4, messages.Count)
        For i = 0 To messages.Count - 1
            Assert.Equal(esriGPMessageType.esriGPMessageTypeEmpty, messages.GetMessage(i).Type)
        Next
        ' The derived output's schema gets the mark field; the choice keeps its value.
        Assert.Equal(StringTable.GetString(212226), CType(params.Element(2), IGPParameter).Value.GetAsText())
        Dim output = New GPUtilitiesClass().DecodeDETable(CType(params.Element(3), IGPParameter).Value)
        ' FindField gives -1 for a missing field, so this asserts that the output schema has a
        ' field named NAME followed by a suffix from the string table.
        Assert.NotEqual(-1, output.Fields.FindField("NAME" & StringTable.GetString(212231)))
    End Sub

    <Fact>
    Public Sub MarkDuplicatesWritesTheMarksToTheShapefile()
        Dim shp = MakePoints()
        ' The names are a, b, a, c, a, b. With False, every feature whose name occurs more than
        ' once is marked, so only c stays 0. With True, the first of each name stays 0 and each
        ' later repeat gets 1.
        Assert.True(DuplicateChecker.MarkDuplicates(FeatureClass.Open(shp), "NAME", False, "ALLDUP"))
        Assert.True(DuplicateChecker.MarkDuplicates(FeatureClass.Open(shp), "NAME", True, "REPEAT"))
        Assert.Equal({1, 1, 1, 0, 1, 1}, Marks(shp, "ALLDUP"))
        Assert.Equal({0, 0, 1, 0, 1, 1}, Marks(shp, "REPEAT"))

        ' An unknown field makes the call return False and leaves no OTHER field behind in the
        ' shapefile.
        Assert.False(DuplicateChecker.MarkDuplicates(FeatureClass.Open(shp), "NOFIELD", True, "OTHER"))
        Assert.Equal(-1, FeatureClass.Open(shp).FindField("OTHER"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GPUtilities.HostMap = Nothing
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

End Class
