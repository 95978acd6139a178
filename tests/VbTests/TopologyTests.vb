Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Runs clsTopology's steps in the order createTopology, removeDangles, constructPolygons and
''' createPolygons, each working on the state the one before it left.
''' </summary>
Public Class TopologyTests

    ''' <summary>Reads the state each step leaves for the next.</summary>
    Private Class Probe
        Inherits clsTopology
        Public ReadOnly Property Nodes As Integer
            Get
                ' _nDict and _segDict are read from within a subclass, so the probe can count what
                ' a step leaves without changing clsTopology.
                Return _nDict.Count
            End Get
        End Property
        Public ReadOnly Property Segments As Integer
            Get
                Return _segDict.Count
            End Get
        End Property
        Public ReadOnly Property Faces As List(Of clsTopRing)
            Get
                ' Only rings with orientation -1 count as faces; other rings are filtered out.
                Return _pList.Where(Function(r) r.ringOrientation = -1).ToList()
            End Get
        End Property
    End Class

    ' Segments as (ID, x1, y1, type1, x2, y2, type2, ...).
    Private Shared ReadOnly TwoSquares As Double()() = {
        New Double() {1, 20, 10, 0, 10, 10, 0, 10, 20, 0, 20, 20, 0},
        New Double() {2, 20, 10, 0, 20, 20, 0},
        New Double() {3, 20, 10, 0, 30, 10, 0, 30, 20, 0, 20, 20, 0}}
    ''' <summary>
    ''' A 30-by-30 square with a 10-by-10 square inside it, which must become its hole.
    ''' </summary>
    Private Shared ReadOnly SquareWithHole As Double()() = {
        New Double() {1, 10, 10, 0, 40, 10, 0, 40, 40, 0, 10, 40, 0, 10, 10, 0},
        New Double() {2, 20, 20, 0, 30, 20, 0, 30, 30, 0, 20, 30, 0, 20, 20, 0}}

    ''' <summary>Writes the segments to a segment file in the temp folder and gives its path.</summary>
    Private Shared Function SegmentFile(ByVal segs As IEnumerable(Of Double())) As String
        ' GetTempFileName creates an empty file; FileMode.Create then overwrites it.
        Dim path = IO.Path.GetTempFileName()
        Using bw As New BinaryWriter(File.Open(path, FileMode.Create))
            For Each seg In segs
                bw.Write(CInt(seg(0)))
                ' Every point takes three values after the id, so 13 values give (13 - 1) \ 3 = 4
                ' points.
                bw.Write((seg.Length - 1) \ 3)
                For i = 1 To seg.Length - 1 Step 3
                    bw.Write(seg(i)) : bw.Write(seg(i + 1)) : bw.Write(CShort(seg(i + 2)))
                Next
            Next
        End Using
        Return path
    End Function

    ''' <summary>Reads a polygon file: each polygon as its rings, each ring as "x,y,type" texts.</summary>
    Private Shared Function PolygonFile(ByVal path As String) As List(Of List(Of String))
        Dim polys As New List(Of List(Of String))
        Using br As New BinaryReader(File.OpenRead(path))
            ' The loop bound is evaluated once, so the polygon count is read before the first
            ' polygon.
            For p = 1 To br.ReadInt32()
                Dim rings As New List(Of String)
                Dim ring As New List(Of String)
                ' The count of point records in this polygon, including its ring markers.
                For r = 1 To br.ReadInt32()
                    Dim x = br.ReadDouble(), y = br.ReadDouble(), t = br.ReadInt16()
                    ' Type -1 ends a ring. Points after a polygon's last -1 are not added, so each
                    ' ring must be followed by one.
                    If t = -1 Then
                        If ring.Count > 0 Then rings.Add(String.Join(" ", ring))
                        ring.Clear()
                    Else
                        ' The invariant culture keeps the decimal point fixed, so the comma always
                        ' separates fields, whatever the machine's locale.
                        ring.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", x, y, t))
                    End If
                Next
                polys.Add(rings)
            Next
            ' The reads must use up the whole file, so no bytes may follow the last polygon.
            Assert.Equal(br.BaseStream.Length, br.BaseStream.Position)
        End Using
        Return polys
    End Function

    <Fact>
    Public Sub TwoSquaresSharingASideGiveTwoPolygons()
        Dim outFile = IO.Path.GetTempFileName()
        Dim topo As New clsTopology()
        ' createTopology gives minus the node count: all 3 segments end at (20,10) and (20,20), so
        ' there are 2 nodes and the result is -2.
        Assert.Equal(-2, topo.createTopology(SegmentFile(TwoSquares), Nothing))
        Assert.Equal(-1, topo.removeDangles(Nothing))
        Assert.Equal(-1, topo.constructPolygons(Nothing))
        Assert.Equal(-1, topo.createPolygons(outFile, Nothing))
        Dim polys = PolygonFile(outFile)
        Assert.Equal(2, polys.Count)
        ' Each square comes back as one ring, starting at (20,10).
        Assert.Contains(polys, Function(p) p.SequenceEqual({"20,10,0 10,10,0 10,20,0 20,20,0 20,10,0"}))
        Assert.Contains(polys, Function(p) p.SequenceEqual({"20,10,0 20,20,0 30,20,0 30,10,0 20,10,0"}))
    End Sub

    <Fact>
    Public Sub CreateTopologyJoinsSegmentEndsAndReportsBadFiles()
        Dim topo As New Probe()
        Assert.Equal(-2, topo.createTopology(SegmentFile(TwoSquares), Nothing))
        Assert.Equal(3, topo.Segments)
        ' 1000098 is returned when the segment file doesn't exist.
        Assert.Equal(1000098, New clsTopology().createTopology(IO.Path.Combine(IO.Path.GetTempPath(), "no-such-segments.bin"), Nothing))
        ' A last record cut short.
        Dim cut = SegmentFile(TwoSquares)
        ' Cutting 10 bytes leaves the last record's last 18-byte point incomplete.
        Using fs As New FileStream(cut, FileMode.Open) : fs.SetLength(fs.Length - 10) : End Using
        Assert.Equal(1000099, ClosingDialogs(Function() New clsTopology().createTopology(cut, Nothing)))
    End Sub

    <Fact>
    Public Sub CreateTopologyHeedsCancelWhileReading()
        ' 100 segments of 44 bytes: a file of 4400 bytes.
        Dim segs = Enumerable.Range(1, 100).Select(Function(i) New Double() {i, i, 1, 0, i, 2, 0})
        Dim prog As New frmRun()
        ' Cancel is set before the run, so the read stops at its first check.
        prog.cancelPressed = True
        Try
            ' A cancelled read gives 1000001.
            Assert.Equal(1000001, ClosingDialogs(Function() New clsTopology().createTopology(SegmentFile(segs), prog)))
        Finally
            prog.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RemoveDanglesTakesAwayADanglingChain()
        ' Two segments form a chain from the shared node (20,20) to (20,30) and then on to
        ' (25,35), where it ends.
        Dim segs = TwoSquares.Concat({New Double() {4, 20, 20, 0, 20, 30, 0}, New Double() {5, 20, 30, 0, 25, 35, 0}})
        Dim topo As New Probe()
        ' The chain adds the nodes (20,30) and (25,35), giving 4 nodes and -4.
        Assert.Equal(-4, topo.createTopology(SegmentFile(segs), Nothing))
        Assert.Equal(-1, topo.removeDangles(Nothing))
        Assert.Equal(3, topo.Segments)
        ' Removing the chain leaves the two squares' 3 segments and 2 nodes.
        Assert.Equal(2, topo.Nodes)
        Assert.Equal(-1, topo.constructPolygons(Nothing))
        Assert.Equal(2, topo.Faces.Count)
    End Sub

    <Fact>
    Public Sub ConstructPolygonsPutsTheHoleIntoTheSquareAroundIt()
        Dim topo As New Probe()
        ' The result codes of these steps aren't checked; only the faces are.
        topo.createTopology(SegmentFile(SquareWithHole), Nothing)
        topo.removeDangles(Nothing)
        Assert.Equal(-1, topo.constructPolygons(Nothing))
        ' The outer square's face with the hole, and the hole's own face.
        Dim faces = topo.Faces.OrderBy(Function(r) r.extentArea).ToList()
        Assert.Equal(2, faces.Count)
        ' The hole's own 10-by-10 face is the smaller one by area and holds no inner ring.
        Assert.Empty(faces(0).innerRingList)
        Dim hole = Assert.Single(faces(1).innerRingList)
        ' The larger face's single inner ring is the hole, with bounds 20 to 30 on both axes.
        Assert.Equal({20.0, 30.0, 20.0, 30.0}, {hole.xMin, hole.xMax, hole.yMin, hole.yMax})
    End Sub

    <Fact>
    Public Sub ArcSegmentIsFilledWithArcPoints()
        ' A half disc: the chord from (10,10) to (30,10), and the arc about (20,10) counter-clockwise
        ' from (30,10) to (10,10).
        Dim segs = {New Double() {1, 10, 10, 0, 30, 10, 0}, New Double() {2, 30, 10, 0, 20, 10, 1, 10, 10, 0}}
        Dim topo As New Probe()
        topo.createTopology(SegmentFile(segs), Nothing)
        topo.removeDangles(Nothing)
        Assert.Equal(-1, topo.constructPolygons(Nothing))
        Dim face = Assert.Single(topo.Faces)
        ' The arc has a radius of 10 about (20,10), so its top is at y = 20. The points that fill
        ' it keep yMax between 19.99 and 20.
        Assert.InRange(face.yMax, 19.99, 20.0)
    End Sub

    <Fact>
    Public Sub CreatePolygonsWritesTheHoleAfterItsPolygon()
        Dim outFile = IO.Path.GetTempFileName()
        Dim topo As New clsTopology()
        topo.createTopology(SegmentFile(SquareWithHole), Nothing)
        topo.removeDangles(Nothing)
        topo.constructPolygons(Nothing)
        Assert.Equal(-1, topo.createPolygons(outFile, Nothing))
        Dim polys = PolygonFile(outFile)
        Assert.Equal(2, polys.Count)
        ' The outer ring runs (10,10), (10,40), (40,40), (40,10), and the hole follows it as the
        ' second ring of the same polygon, running the other way round.
        Assert.Contains(polys, Function(p) p.SequenceEqual({
            "10,10,0 10,40,0 40,40,0 40,10,0 10,10,0",
            "20,20,0 30,20,0 30,30,0 20,30,0 20,20,0"}))
        ' The hole is also written as a polygon of its own, running the same way round as the
        ' outer square.
        Assert.Contains(polys, Function(p) p.SequenceEqual({"20,20,0 20,30,0 30,30,0 30,20,0 20,20,0"}))
    End Sub

End Class
