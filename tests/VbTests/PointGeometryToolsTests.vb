Imports System.Windows.Forms
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Nts = NetTopologySuite

Public Class PointGeometryToolsTests

    ''' <summary>A point shapefile of (x, y, weight) in a new folder; gives the folder.</summary>
    Private Shared Function PointFile(ByVal pts As IEnumerable(Of Double())) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "pgt" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Nts.IO.Esri.Shapefile.WriteAllFeatures(pts.Select(Function(p) New Nts.Features.Feature(
            New Nts.Geometries.Point(p(0), p(1)), New Nts.Features.AttributesTable From {{"W", p(2)}})), IO.Path.Combine(folder, "pts.shp"))
        Return folder
    End Function

    Private Shared Function Open(ByVal folder As String, ByVal name As String) As IFeatureClass
        Return CType(New ShapefileWorkspaceFactory().OpenFromFile(folder, 0), IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    ''' <summary>Each row of the class as its shape's points "x y" and the values of the named fields.</summary>
    Private Shared Function Rows(ByVal fc As IFeatureClass, ParamArray fields() As Integer) As List(Of String)
        Dim result As New List(Of String)
        Dim cursor = fc.Search(Nothing, False)
        Dim f = cursor.NextFeature()
        Do While f IsNot Nothing
            Dim pts As New List(Of String)
            If TypeOf f.Shape Is IPoint Then
                pts.Add(CType(f.Shape, IPoint).X & " " & CType(f.Shape, IPoint).Y)
            Else
                Dim pc = CType(f.Shape, IPointCollection)
                For i = 0 To pc.PointCount - 1
                    pts.Add(pc.Point(i).X & " " & pc.Point(i).Y)
                Next
            End If
            result.Add(String.Join(",", pts) & String.Concat(fields.Select(Function(n) "|" & f.Value(fc.FindField("s" & n)).ToString())))
            f = cursor.NextFeature()
        Loop
        Return result
    End Function

    <Fact>
    Public Sub TwoParallelRowsGiveTwoLines()
        ' Rows 12 apart with points 10 apart: the gap is clamped to 12, so the rows' ends could be
        ' joined across, but that turn is too sharp for a line.
        Dim folder = PointFile(Enumerable.Range(0, 10).SelectMany(Function(i) {New Double() {i * 10, 0, 0}, New Double() {i * 10, 12, 0}}))
        Dim outFC = PointGeometryTools.ETC_ConnectLinearPoints(Open(folder, "pts"), IO.Path.Combine(folder, "lines.shp"), 15)
        Assert.NotNull(outFC)
        ' Saved under the name asked for; the temporary class is gone.
        Assert.Equal({"lines", "pts"}, IO.Directory.GetFiles(folder, "*.shp").Select(Function(f) IO.Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n))
        Dim lines = Rows(Open(folder, "lines"), 64617)
        Assert.Equal(2, lines.Count)
        Assert.All(lines, Sub(l) Assert.Equal(10, l.Split(","c).Length))
        Assert.All(lines, Sub(l) Assert.EndsWith("|90", l))
        Assert.Contains(lines, Function(l) l.Split(","c).All(Function(p) p.Split(" "c, "|"c)(1) = "12"))
    End Sub

    <Fact>
    Public Sub PointsInOneRowGiveOneLine()
        ' All on y = 0, so the extent has no height: the gap is not clamped to that 0.
        Dim folder = PointFile(Enumerable.Range(0, 5).Select(Function(i) New Double() {i * 10, 0, 0}))
        Assert.NotNull(PointGeometryTools.ETC_ConnectLinearPoints(Open(folder, "pts"), IO.Path.Combine(folder, "lines.shp"), 15))
        Assert.Equal({"0 0,10 0,20 0,30 0,40 0|40"}, Rows(Open(folder, "lines"), 64617).Select(Function(l) String.Join(",", l.Split("|"c)(0).Split(","c).OrderBy(Function(p) CDbl(p.Split(" "c)(0)))) & "|" & l.Split("|"c)(1)))
    End Sub

    <Fact>
    Public Sub EachPointIsJoinedToItsClosestPointWithinTheCutOff()
        ' (0,0) and (2,0) are each other's closest; (7,0) is closest to (2,0); (50,0) lies beyond the cut-off.
        Dim folder = PointFile({New Double() {0, 0, 0}, New Double() {2, 0, 0}, New Double() {7, 0, 0}, New Double() {50, 0, 0}})
        Dim outFC = PointGeometryTools.ET_ConnectToClosestPoint(Open(folder, "pts"), IO.Path.Combine(folder, "near.shp"), 10, True)
        Assert.NotNull(outFC)
        Assert.Equal({"0 0,2 0|0|0|1", "2 0,0 0|1|1|0", "7 0,2 0|0|2|1"}, Rows(Open(folder, "near"), 64562, 64584, 64606).OrderBy(Function(r) r))
    End Sub

    ' Two runs of points 10 apart, slightly zigzag, with a gap of 30 between them.
    Private Shared ReadOnly RoadPoints As Double()() = {
        New Double() {0, 0, 0}, New Double() {10, 1, 0}, New Double() {20, 0, 0}, New Double() {30, 1, 0},
        New Double() {60, 0, 0}, New Double() {70, 1, 0}, New Double() {80, 0, 0}, New Double() {90, 1, 0}}

    <Fact>
    Public Sub RoadPointsAcrossAGapWiderThanTheMaximumStayTwoLines()
        ' Edges up to 25 long also skip a point; those short cuts are fixed away.
        Dim folder = PointFile(RoadPoints)
        Assert.NotNull(PointGeometryTools.ETC_ConnectRoadPoints(Open(folder, "pts"), IO.Path.Combine(folder, "roads.shp"), 2, 25))
        Dim lines = Rows(Open(folder, "roads")).Select(Function(l) String.Join(",", l.Split(","c).OrderBy(Function(p) CDbl(p.Split(" "c)(0))))).OrderBy(Function(l) l.Length).ToList()
        Assert.Equal({"0 0,10 1,20 0,30 1", "60 0,70 1,80 0,90 1"}, lines)
    End Sub

    <Fact>
    Public Sub DensifiedPointsLeaveTheGapOpen()
        Dim folder = PointFile(RoadPoints)
        Assert.NotNull(PointGeometryTools.ETC_DensifyPoints(Open(folder, "pts"), IO.Path.Combine(folder, "dense.shp"), 6, 25))
        Dim pts = Rows(Open(folder, "dense"), 64562)
        ' The 8 points, and one in the middle of each of the 6 edges (10.05 long, split in two).
        Assert.Equal(8, pts.Where(Function(p) p.EndsWith("|0")).Count())
        Assert.Equal(6, pts.Where(Function(p) p.EndsWith("|1")).Count())
        Assert.Contains("5 0.5|1", pts)
        Assert.DoesNotContain(pts, Function(p) CDbl(p.Split(" "c)(0)) > 30 AndAlso CDbl(p.Split(" "c)(0)) < 60)
    End Sub

    <Fact>
    Public Sub WeedingKeepsTheHeavierOfTwoClosePoints()
        Dim folder = PointFile({New Double() {0, 0, 1}, New Double() {1, 0, 5}, New Double() {20, 0, 1}, New Double() {23, 5, 2}})
        Assert.NotNull(PointGeometryTools.ETC_WeedPointsbyWeight(Open(folder, "pts"), IO.Path.Combine(folder, "weeded.shp"), "W", 2, 30, 1, False))
        Assert.Equal({"1 0|1", "20 0|2", "23 5|3"}, Rows(Open(folder, "weeded"), 64584).OrderBy(Function(r) r))
    End Sub

    <Fact>
    Public Sub FewerThanTwoPointsGiveNothingAndTheFunctionsMessage()
        Dim folder = PointFile({New Double() {5, 5, 0}})
        Dim titles As New List(Of String)
        Assert.Null(ClosingDialogs(Function() PointGeometryTools.ETC_ConnectLinearPoints(Open(folder, "pts"), IO.Path.Combine(folder, "lines.shp"), 10), titles))
        Assert.Equal({"s64521"}, titles)
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "lines.shp")))
    End Sub

End Class
