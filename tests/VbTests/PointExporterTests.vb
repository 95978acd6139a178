Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports Nts = NetTopologySuite.Features

''' <summary>The point export: every vertex of a feature class, with its height, to the TIN's point file.</summary>
Public Class PointExporterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own empty
    ''' folder, which Dispose deletes again.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "pe" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' One output path serves every export in a test; Export deletes the file after reading it, so
    ''' no later run in the same test can see an earlier run's points.
    ''' </summary>
    Private ReadOnly outFile As String = Path.Combine(folder, "points.bin")

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete takes the test's shapefiles with it, along with any output that
        ' Export did not delete.
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>A shapefile of the shapes, the n-th with the height H = 10 n.</summary>
    Private Function Shp(ByVal name As String, ByVal ParamArray shapes As Geometry()) As IFeatureClass
        ' The parameter is named path, and Visual Basic names are not case-sensitive, so it hides
        ' the Path class; the class must be reached as IO.Path.
        Dim path As String = IO.Path.Combine(folder, name & ".shp")
        ' The attribute is 10 * (i + 1) because Select's index starts at 0. The first shape gets H
        ' = 10, the second 20, the third 30.
        Shapefile.WriteAllFeatures(shapes.Select(Function(g, i) CType(New Nts.Feature(g, New Nts.AttributesTable From {{"H", 10.0 * (i + 1)}}), Nts.IFeature)), path)
        Return FeatureClass.Open(path)
    End Function

    Private Shared Function Zs(ByVal ParamArray c As Double()) As Coordinate()
        ' Reads the flat values as x, y, z triples, and integer division drops any values left
        ' over. For example, Zs(0, 0, 1, 10, 0, 2) gives (0, 0, 1) and (10, 0, 2).
        Return Enumerable.Range(0, c.Length \ 3).Select(Function(i) CType(New CoordinateZ(c(3 * i), c(3 * i + 1), c(3 * i + 2)), Coordinate)).ToArray()
    End Function

    ''' <summary>Exports (closing the message box it may show); gives its result, and the file as text:
    ''' the header's x and y bounds, then each record's x y z.</summary>
    Private Function Export(ByVal fc As IFeatureClass, ByVal sHeightSource As String, ByVal dDensify As Double, ByVal aP As Long,
                            ByRef text As String, Optional ByRef sMessage As String = "") As Integer
        ' Idle is raised while a modal dialog waits for input. On each Idle, every modal form that
        ' is open is closed, so a dialog the exporter shows cannot hold up the test.
        Dim closer As EventHandler = Sub(s, e) Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
        AddHandler Application.Idle, closer
        Dim result As Integer
        Try
            result = PointExporter.ETM_WritePointCoords(fc, outFile, sHeightSource, Nothing, dDensify, aP, "export", sMessage)
        Finally
            ' The handler is removed in Finally, even when the export throws, so it cannot close
            ' dialogs that later code opens.
            RemoveHandler Application.Idle, closer
        End Try
        ' Text starts as Nothing, so a run that writes no file can't pass on the previous export's
        ' text.
        text = Nothing
        If Not File.Exists(outFile) Then Return result
        Using r As New BinaryReader(File.OpenRead(outFile))
            ' The header is two corners, each written as Double x, Double y and Single z. Only the
            ' x and y bounds go into the text, so heights are checked only in the records.
            Dim h = {r.ReadDouble(), r.ReadDouble(), r.ReadSingle(), r.ReadDouble(), r.ReadDouble(), r.ReadSingle()}
            text = String.Format("{0} {1} {2} {3}", h(0), h(1), h(3), h(4))
            ' Each record is 20 bytes (8 + 8 + 4), and records are read until the stream ends.
            While r.BaseStream.Position < r.BaseStream.Length
                text &= String.Format("|{0} {1} {2}", r.ReadDouble(), r.ReadDouble(), r.ReadSingle())
            End While
        End Using
        File.Delete(outFile)
        Return result
    End Function

    <Fact>
    Public Sub WritesTheHeaderAndEveryVertexWithItsZFromTheGeometryAFieldOrZero()
        ' These two table texts are height sources; the expected z values below show that the
        ' first takes Z from the geometry and the second writes 0.
        Dim geometryZ As String = StringTable.setMsgBox(175503)
        Dim zero As String = StringTable.setMsgBox(65535)
        Dim text As String = Nothing
        Dim points = Shp("points", New Point(New CoordinateZ(1, 2, 5)), New Point(New CoordinateZ(3, 1, 6)), New Point(New CoordinateZ(0, 4, 7)))
        Assert.Equal(3, Export(points, geometryZ, 0, 100, text))
        Assert.Equal("0 1 3 4|1 2 5|3 1 6|0 4 7", text)
        ' With the field H as the source, the three points get 10, 20 and 30, whatever their Z.
        Assert.Equal(3, Export(points, "H", 0, 100, text))
        Assert.Equal("0 1 3 4|1 2 10|3 1 20|0 4 30", text)

        ' A line densified to segments of at most 2.5, with its height from the field.
        Dim line = Shp("line", New LineString(Zs(0, 0, 1, 10, 0, 2)))
        ' The line is 10 long, so a step of 2.5 cuts it into 4 pieces, giving 5 vertices, all with
        ' the one feature's H = 10.
        Assert.Equal(5, Export(line, "H", 2.5, 100, text))
        Assert.Equal("0 0 10 0|0 0 10|2.5 0 10|5 0 10|7.5 0 10|10 0 10", text)

        ' The ring is closed, so it has 5 coordinates, and the closing vertex is written as a
        ' record of its own.
        Dim square = Shp("square", New Polygon(New LinearRing(Zs(0, 0, 3, 0, 2, 3, 2, 2, 3, 2, 0, 3, 0, 0, 3))))
        Assert.Equal(5, Export(square, zero, 0, 100, text))
        Assert.Equal("0 0 2 2|0 0 0|0 2 0|2 2 0|2 0 0|0 0 0", text)
        Assert.Equal(5, Export(square, geometryZ, 0, 100, text))
        Assert.Equal("0 0 2 2|0 0 3|0 2 3|2 2 3|2 0 3|0 0 3", text)

        ' The multipoint branch too writes 0 when asked for Z = 0.
        Dim multi = Shp("multi", New MultiPoint({New Point(New CoordinateZ(1, 1, 4)), New Point(New CoordinateZ(2, 3, 8))}))
        Assert.Equal(2, Export(multi, zero, 0, 100, text))
        Assert.Equal("1 1 2 3|1 1 0|2 3 0", text)

        ' Without the height field nothing is written.
        Assert.Equal(0, Export(points, "NOFIELD", 0, 100, text))
        Assert.Null(text)
    End Sub

    <Fact>
    Public Sub TheTrialsPointLimitStopsTheExportAtItsCount()
        Dim points = Shp("points", New Point(1, 2), New Point(3, 1), New Point(0, 4))
        Dim text As String = Nothing
        Dim sMessage As String = ""
        ' The limit is 2 and there are 3 points, so the run stops with -99 after two records. The
        ' header still spans all three points (0 1 3 4), including (0, 4), which was never
        ' written.
        Assert.Equal(-99, Export(points, "H", 0, 2, text, sMessage))
        Assert.Equal(StringTable.setMsgBox(175677), sMessage)
        Assert.Equal("0 1 3 4|1 2 10|3 1 20", text)
    End Sub

    <Fact>
    Public Sub AHeightThatIsNoNumberStopsTheExportAndLeavesTheFileClosed()
        Dim path As String = IO.Path.Combine(folder, "text.shp")
        Shapefile.WriteAllFeatures({CType(New Nts.Feature(New Point(1, 2), New Nts.AttributesTable From {{"T", "high"}}), Nts.IFeature)}, path)
        Dim text As String = Nothing
        ' Only the header is written, with the one point's bounds 1 2 1 2, and no record, because
        ' the text "high" is no height.
        Assert.Equal(-99, Export(FeatureClass.Open(path), "T", 0, 100, text))
        Assert.Equal("1 2 1 2", text)
    End Sub

    <Fact>
    Public Sub ThePointFileBuildsATin()
        Dim points = Shp("points", New Point(New CoordinateZ(0, 0, 1)), New Point(New CoordinateZ(4, 0, 2)),
                         New Point(New CoordinateZ(4, 4, 3)), New Point(New CoordinateZ(0, 4, 4)), New Point(New CoordinateZ(2, 2, 5)))
        Dim sMessage As String = ""
        ' This call bypasses Export, so the point file stays in place for the TIN to read.
        Assert.Equal(5, PointExporter.ETM_WritePointCoords(points, outFile, StringTable.setMsgBox(175503), Nothing, 0, 100, "export", sMessage))
        Dim noForm As frmRun = Nothing
        ' -1 is the success result, as it is for runTIN's TIN jobs.
        Assert.Equal(-1, New clsTin().CreateTin(outFile, 0.001, noForm))
    End Sub

End Class
