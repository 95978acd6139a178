Imports System.Globalization
Imports System.Xml
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
''' <summary>
''' The KML writers of the Google Earth export (the geoprocessing tool and the export wizard), with
''' the layer options both fill and the helpers around them.
''' </summary>
Partial Module ArcMapHelper

    ''' <summary>
    ''' One exported layer's settings. layerZFrom names where heights come from; layerZValue holds
    ''' the Z field's name, or the constant height as a number. styleDictionary holds one header
    ''' entry and, per symbol key, "fill or marker colour, line colour, size or width" (joined by ","
    ''' or StringTable 63047).
    ''' </summary>
    Public Structure LayerExportOptions
        Public layerName As String
        Public layerType As String
        Public projectionType As String
        Public layerNameField As String
        Public layerZFrom As String
        Public layerZValue As String
        Public layerZUnits As String
        Public settingAltitude As String
        Public labelSymbol As String
        Public spatialReference As ISpatialReference2
        Public transParam As Object
        Public transDirection As Integer
        Public layerTransparency As Integer
        Public hasZ As Boolean
        Public bExtrude As Boolean
        Public bLabel As Boolean
        Public labelScale As Double
        Public layerFields As List(Of String)
        Public numFields As List(Of String)
        Public layerFC As IFeatureClass
        Public styleDictionary As Dictionary(Of String, String)
    End Structure

    ''' <summary>
    ''' The icon of each layer's points, by layer name, as WriteKMLSchema found it in the symbol
    ''' dictionary; WriteKMLStyle writes it into the layer's styles.
    ''' </summary>
    Private ReadOnly m_LayerIcons As New Dictionary(Of String, String)

    ''' <summary>
    ''' KML's colour of a host colour: "aabbggrr" in hex, with the alpha from the transparency in
    ''' percent (0 opaque, 100 clear).
    ''' </summary>
    Public Function HexColor(ByVal pColor As IColor, ByVal transparency As Double) As String
        Dim rgbValue As Integer = pColor.RGB
        Dim alpha As Integer = CInt(Math.Round(255 * (1 - Math.Max(0, Math.Min(100, transparency)) / 100)))
        Return alpha.ToString("x2") & ((rgbValue >> 16) And 255).ToString("x2") & ((rgbValue >> 8) And 255).ToString("x2") & (rgbValue And 255).ToString("x2")
    End Function

    ''' <summary>
    ''' The tool's label symbols and the icon each one gives a point.
    ''' </summary>
    Public Function GetDefaultSchema() As Dictionary(Of String, String)
        Dim icons As String() = {"placemark_circle", "triangle", "square", "star", "donut", "polygon", "cross-hairs", "target", "open-diamond", "flag", "placemark_square"}
        Dim symbols As New Dictionary(Of String, String)
        For i As Integer = 0 To icons.Length - 1
            symbols.Add("param_LabelSymbol_" & (i + 1).ToString("00"), "http://maps.google.com/mapfiles/kml/shapes/" & icons(i) & ".png")
        Next
        Return symbols
    End Function

    ''' <summary>
    ''' Writes the layer's KML Schema (one SimpleField per exported field), which its placemarks'
    ''' ExtendedData refers to, and keeps the icon its label symbol gives in symbols for the layer's
    ''' styles.
    ''' </summary>
    Public Sub WriteKMLSchema(ByVal opts As LayerExportOptions, ByVal writer As XmlTextWriter, ByVal symbols As Dictionary(Of String, String))
        m_LayerIcons.Remove(opts.layerName)
        If symbols IsNot Nothing AndAlso opts.labelSymbol IsNot Nothing AndAlso symbols.ContainsKey(opts.labelSymbol) Then
            m_LayerIcons.Add(opts.layerName, symbols(opts.labelSymbol))
        End If
        writer.WriteStartElement("Schema")
        writer.WriteAttributeString("name", opts.layerName)
        writer.WriteAttributeString("id", KmlId(opts.layerName, "schema"))
        For Each fieldName As String In ExportFields(opts)
            Dim fieldType As esriFieldType = opts.layerFC.Fields.Field(opts.layerFC.FindField(fieldName)).Type
            writer.WriteStartElement("SimpleField")
            writer.WriteAttributeString("type", If(fieldType <= esriFieldType.esriFieldTypeInteger OrElse fieldType = esriFieldType.esriFieldTypeOID, "int", If(fieldType <= esriFieldType.esriFieldTypeDouble, "double", "string")))
            writer.WriteAttributeString("name", fieldName)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes one KML Style per symbol key of the layer's style dictionary: the icon's colour,
    ''' scale and image, the label's scale (0 hides labels), the line's colour and width and the
    ''' fill colour.
    ''' </summary>
    Public Sub WriteKMLStyle(ByVal opts As LayerExportOptions, ByVal writer As XmlTextWriter)
        If opts.styleDictionary Is Nothing Then Exit Sub
        For Each entry As KeyValuePair(Of String, String) In opts.styleDictionary
            Dim parts As String() = StyleParts(entry.Value)
            If parts Is Nothing Then Continue For
            writer.WriteStartElement("Style")
            writer.WriteAttributeString("id", KmlId(opts.layerName, entry.Key))
            writer.WriteStartElement("IconStyle")
            writer.WriteElementString("color", parts(0))
            writer.WriteElementString("scale", KmlNumber(parts(2)))
            If m_LayerIcons.ContainsKey(opts.layerName) Then
                writer.WriteStartElement("Icon")
                writer.WriteElementString("href", m_LayerIcons(opts.layerName))
                writer.WriteEndElement()
            End If
            writer.WriteEndElement()
            writer.WriteStartElement("LabelStyle")
            writer.WriteElementString("scale", If(opts.bLabel, opts.labelScale.ToString(CultureInfo.InvariantCulture), "0"))
            writer.WriteEndElement()
            writer.WriteStartElement("LineStyle")
            writer.WriteElementString("color", parts(1))
            writer.WriteElementString("width", KmlNumber(parts(2)))
            writer.WriteEndElement()
            writer.WriteStartElement("PolyStyle")
            writer.WriteElementString("color", parts(0))
            writer.WriteEndElement()
            writer.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' Writes one feature as a KML Placemark: its name from the layer's name field, its style (the
    ''' symbol key after the separator in labelValue, else the layer's one style), its exported
    ''' attributes and its geometry (Point, LineString, Polygon with inner rings, or MultiGeometry),
    ''' in outSR with the given decimal places. Heights come from the Z field, the constant zValue
    ''' (when the options hold a number) or the geometry's Z, in metres from layerZUnits, unless
    ''' groundFlag is set, which clamps the feature to the ground. The tool passes its flags as "1"
    ''' and its altitude modes by its own codes; the wizard passes them through StringTable.
    ''' </summary>
    Public Sub WriteKMLFeatures(ByVal pFeature As IFeature, ByVal opts As LayerExportOptions, ByVal writer As XmlTextWriter, _
                                ByVal decimals As Integer, ByVal zValue As Double, ByVal altitudeMode As String, _
                                ByVal extrudeFlag As String, ByVal groundFlag As String, ByVal labelValue As String, ByVal outSR As ISpatialReference2)
        Dim shape As IGeometry = pFeature.Shape
        If shape Is Nothing OrElse shape.IsEmpty Then Exit Sub
        If shape.SpatialReference IsNot Nothing AndAlso shape.SpatialReference.FactoryCode <> outSR.FactoryCode Then shape.Project(outSR)

        Dim onGround As Boolean = IsFlagOn(groundFlag)
        Dim geo As New KmlGeometryWriter With {.Writer = writer, .Decimals = decimals, .Extrude = IsFlagOn(extrudeFlag) AndAlso Not onGround, .WithHeight = Not onGround}
        If onGround Then
            geo.AltitudeMode = "clampToGround"
        ElseIf altitudeMode = "obsc_Weight" OrElse altitudeMode = StringTable.VMsg(216817) Then
            geo.AltitudeMode = "relativeToGround"
        Else
            geo.AltitudeMode = "absolute"
        End If
        Dim zField As Integer = -1
        If Not String.IsNullOrEmpty(opts.layerZValue) Then zField = opts.layerFC.FindField(opts.layerZValue)
        If zField >= 0 AndAlso Not IsDBNull(pFeature.Value(zField)) Then
            geo.Height = CDbl(pFeature.Value(zField))
        ElseIf IsNumeric(opts.layerZValue) Then
            geo.Height = zValue
        Else
            geo.Height = Double.NaN
        End If
        If opts.layerZUnits = "re_Feet" Then
            geo.Factor = 0.3048
        ElseIf opts.layerZUnits = "re_Kilometers" Then
            geo.Factor = 1000
        End If

        writer.WriteStartElement("Placemark")
        Dim nameField As Integer = -1
        If Not String.IsNullOrEmpty(opts.layerNameField) Then nameField = opts.layerFC.FindField(opts.layerNameField)
        If nameField >= 0 Then writer.WriteElementString("name", KmlText(pFeature.Value(nameField)))
        Dim styleKey As String = Nothing
        If labelValue IsNot Nothing AndAlso labelValue.Contains(StringTable.VMsg(66581)) Then
            styleKey = Split(labelValue, StringTable.VMsg(66581))(1)
        ElseIf opts.styleDictionary IsNot Nothing Then
            styleKey = opts.styleDictionary.Keys.FirstOrDefault(Function(k) StyleParts(opts.styleDictionary(k)) IsNot Nothing)
        End If
        If styleKey IsNot Nothing Then writer.WriteElementString("styleUrl", "#" & KmlId(opts.layerName, styleKey))

        writer.WriteStartElement("ExtendedData")
        writer.WriteStartElement("SchemaData")
        writer.WriteAttributeString("schemaUrl", "#" & KmlId(opts.layerName, "schema"))
        For Each fieldName As String In ExportFields(opts)
            writer.WriteStartElement("SimpleData")
            writer.WriteAttributeString("name", fieldName)
            writer.WriteString(KmlText(pFeature.Value(opts.layerFC.FindField(fieldName))))
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
        writer.WriteEndElement()

        geo.Write(shape)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes one geometry's KML elements with the settings of its placemark.
    ''' </summary>
    Private Class KmlGeometryWriter
        Public Writer As XmlTextWriter
        Public Decimals As Integer
        Public Extrude As Boolean
        Public WithHeight As Boolean
        Public AltitudeMode As String
        ''' <summary>The feature's height (before Factor); NaN takes each point's Z.</summary>
        Public Height As Double
        Public Factor As Double = 1

        Public Sub Write(ByVal shape As IGeometry)
            Select Case shape.GeometryType
                Case esriGeometryType.esriGeometryPoint
                    WritePart("Point", CType(shape, IPoint), Nothing)
                Case esriGeometryType.esriGeometryMultipoint
                    Dim points As IPointCollection = CType(shape, IPointCollection)
                    Writer.WriteStartElement("MultiGeometry")
                    For i As Integer = 0 To points.PointCount - 1
                        WritePart("Point", points.Point(i), Nothing)
                    Next
                    Writer.WriteEndElement()
                Case esriGeometryType.esriGeometryPolyline
                    Dim paths As IGeometryCollection = CType(shape, IGeometryCollection)
                    If paths.GeometryCount > 1 Then Writer.WriteStartElement("MultiGeometry")
                    For i As Integer = 0 To paths.GeometryCount - 1
                        WritePart("LineString", Nothing, CType(paths.Geometry(i), IPointCollection))
                    Next
                    If paths.GeometryCount > 1 Then Writer.WriteEndElement()
                Case esriGeometryType.esriGeometryPolygon
                    ' The host's exterior rings run clockwise and each is followed by its holes.
                    Dim rings As IGeometryCollection = CType(shape, IGeometryCollection)
                    Dim polygons As New List(Of List(Of IPointCollection))
                    For i As Integer = 0 To rings.GeometryCount - 1
                        Dim ring As IPointCollection = CType(rings.Geometry(i), IPointCollection)
                        If polygons.Count = 0 OrElse SignedArea(ring) < 0 Then polygons.Add(New List(Of IPointCollection))
                        polygons(polygons.Count - 1).Add(ring)
                    Next
                    If polygons.Count > 1 Then Writer.WriteStartElement("MultiGeometry")
                    For Each polygon As List(Of IPointCollection) In polygons
                        WritePolygon(polygon)
                    Next
                    If polygons.Count > 1 Then Writer.WriteEndElement()
            End Select
        End Sub

        Private Sub WriteSettings(ByVal element As String)
            If Extrude Then Writer.WriteElementString("extrude", "1")
            If Not WithHeight AndAlso element <> "Point" Then Writer.WriteElementString("tessellate", "1")
            Writer.WriteElementString("altitudeMode", AltitudeMode)
        End Sub

        Private Sub WritePart(ByVal element As String, ByVal point As IPoint, ByVal points As IPointCollection)
            Writer.WriteStartElement(element)
            WriteSettings(element)
            Writer.WriteElementString("coordinates", If(point IsNot Nothing, Coordinate(point), Coordinates(points)))
            Writer.WriteEndElement()
        End Sub

        Private Sub WritePolygon(ByVal rings As List(Of IPointCollection))
            Writer.WriteStartElement("Polygon")
            WriteSettings("Polygon")
            For i As Integer = 0 To rings.Count - 1
                Writer.WriteStartElement(If(i = 0, "outerBoundaryIs", "innerBoundaryIs"))
                Writer.WriteStartElement("LinearRing")
                Writer.WriteElementString("coordinates", Coordinates(rings(i)))
                Writer.WriteEndElement()
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        End Sub

        Private Function Coordinates(ByVal points As IPointCollection) As String
            Dim text As New List(Of String)
            For i As Integer = 0 To points.PointCount - 1
                text.Add(Coordinate(points.Point(i)))
            Next
            Return String.Join(" ", text)
        End Function

        Private Function Coordinate(ByVal point As IPoint) As String
            Dim format As String = "F" & Decimals
            Dim text As String = point.X.ToString(format, CultureInfo.InvariantCulture) & "," & point.Y.ToString(format, CultureInfo.InvariantCulture)
            If WithHeight Then
                Dim z As Double = If(Double.IsNaN(Height), point.Z, Height)
                If Double.IsNaN(z) Then z = 0
                text &= "," & (z * Factor).ToString(format, CultureInfo.InvariantCulture)
            End If
            Return text
        End Function

        Private Shared Function SignedArea(ByVal ring As IPointCollection) As Double
            Dim area As Double = 0
            For i As Integer = 0 To ring.PointCount - 2
                Dim a As IPoint = ring.Point(i), b As IPoint = ring.Point(i + 1)
                area += a.X * b.Y - b.X * a.Y
            Next
            Return area / 2
        End Function
    End Class

    ''' <summary>
    ''' The layer's fields that go into its schema and its placemarks' data.
    ''' </summary>
    Private Function ExportFields(ByVal opts As LayerExportOptions) As List(Of String)
        If opts.layerFields Is Nothing Then Return New List(Of String)
        Return opts.layerFields.Where(Function(f) opts.layerFC.FindField(f) >= 0 AndAlso opts.layerFC.Fields.Field(opts.layerFC.FindField(f)).Type <> esriFieldType.esriFieldTypeGeometry).ToList()
    End Function

    ''' <summary>
    ''' A style entry's parts (fill or marker colour, line colour, size or width), or Nothing when
    ''' the entry is no style (a header).
    ''' </summary>
    Private Function StyleParts(ByVal value As String) As String()
        If value Is Nothing Then Return Nothing
        Dim parts As String() = Split(value, If(value.Contains(StringTable.VMsg(63047)), StringTable.VMsg(63047), ","))
        If parts.Length < 3 Then Return Nothing
        For Each colourPart As String In {parts(0), parts(1)}
            If colourPart.Length <> 8 OrElse Not Integer.TryParse(colourPart, NumberStyles.HexNumber, CultureInfo.InvariantCulture, Nothing) Then Return Nothing
        Next
        Return parts
    End Function

    ''' <summary>A number written in the current culture, as KML writes it.</summary>
    Private Function KmlNumber(ByVal text As String) As String
        Dim number As Double
        If Not Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) Then number = 1
        Return number.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function KmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>An XML id from a layer name and a key: other characters than letters and digits become "_".</summary>
    Private Function KmlId(ByVal layerName As String, ByVal key As String) As String
        Return "id_" & String.Concat((layerName & "_" & key).Select(Function(c) If(Char.IsLetterOrDigit(c), c, "_"c)))
    End Function

    ''' <summary>
    ''' A flag the callers pass on: "1", or the wizard's StringTable 53377, the value it writes for
    ''' an open folder.
    ''' </summary>
    Private Function IsFlagOn(ByVal flag As String) As Boolean
        Return flag = "1" OrElse flag = StringTable.VMsg(53377)
    End Function

End Module
End Namespace
