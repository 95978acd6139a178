Imports System.IO
Imports System.Windows.Forms

''' <summary>runTIN's jobs, each on point, arc or TIN files written here; no progress form (bP False).</summary>
Public Class RunTinTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test writes into its own
    ''' folder, which Dispose removes.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "runtin-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Function NewFile(Optional ByVal ext As String = ".bin") As String
        ' Each call gives a new random name, so no two runs in a test share an output file.
        Return Path.Combine(dir, Guid.NewGuid().ToString("N") & ext)
    End Function

    ''' <summary>A point file: Xmin, Ymin, (Single) Zmin, Xmax, Ymax, (Single) Zmax, then x, y, (Single) z per point.</summary>
    Private Function PointFile(ByVal pts As IList(Of Double())) As String
        Dim f = NewFile()
        Using w As New BinaryWriter(File.Create(f))
            ' Each minimum and maximum is taken per axis over all the points, so the two header
            ' corners need not be points of the file. The z bounds are narrowed to Single, as the
            ' point records are.
            w.Write(pts.Min(Function(p) p(0))) : w.Write(pts.Min(Function(p) p(1))) : w.Write(CSng(pts.Min(Function(p) p(2))))
            w.Write(pts.Max(Function(p) p(0))) : w.Write(pts.Max(Function(p) p(1))) : w.Write(CSng(pts.Max(Function(p) p(2))))
            For Each p In pts
                ' Each point takes 20 bytes: two Doubles and a Single.
                w.Write(p(0)) : w.Write(p(1)) : w.Write(CSng(p(2)))
            Next
        End Using
        Return f
    End Function

    ''' <summary>A segment file: per line Int32 id, Int32 count, then x, y and Int16 type 0 per point.</summary>
    Private Function SegmentFile(ParamArray ByVal lines As Double()()) As String
        Dim f = NewFile(".seg")
        Using w As New BinaryWriter(File.Create(f))
            For i = 0 To lines.Length - 1
                ' The ids count up from 1, and the count is the number of x, y pairs; for example,
                ' 6 values give 3 points.
                w.Write(i + 1) : w.Write(lines(i).Length \ 2)
                For k = 0 To lines(i).Length - 1 Step 2
                    ' 0S writes an Int16, so every point takes 18 bytes, with type 0.
                    w.Write(lines(i)(k)) : w.Write(lines(i)(k + 1)) : w.Write(0S)
                Next
            Next
        End Using
        Return f
    End Function

    ''' <summary>A jittered 6 by 6 grid with a hill at (1.5, 1.5) and a hollow at (3.5, 3.5).</summary>
    Private Shared Function Hills(ByVal seed As Integer, ByVal n As Integer) As List(Of Double())
        ' The seed is fixed, so the same seed always gives the same points. Match relies on this
        ' when it compares files byte for byte.
        Dim rnd As New Random(seed)
        Dim pts As New List(Of Double())
        For k = 0 To n - 1
            ' Column k Mod 6 and row k \ 6, plus up to 0.4 of jitter, keep one point in each unit
            ' cell. For example, k = 7 gives x in [1, 1.4) and y in [1, 1.4).
            Dim x = (k Mod 6) + rnd.NextDouble() * 0.4, y = (k \ 6) + rnd.NextDouble() * 0.4
            ' The height is a bump of +10 at (1.5, 1.5) minus a bump of 10 at (3.5, 3.5). Near the
            ' hill's centre, the hollow's term is about 10·e^-8, so z is close to 10.
            pts.Add({x, y, 10 * Math.Exp(-((x - 1.5) ^ 2 + (y - 1.5) ^ 2)) - 10 * Math.Exp(-((x - 3.5) ^ 2 + (y - 3.5) ^ 2))})
        Next
        Return pts
    End Function

    ''' <summary>Runs the job of the host TIN and the job of the points' own TIN, each into a new file: same code, same bytes.</summary>
    Private Function Match(ByVal esri As Func(Of String, Integer), ByVal own As Func(Of String, Integer)) As Integer
        Dim a = NewFile(), b = NewFile()
        Dim code = esri(a)
        ' The host TIN's job runs first. The points' own job must then give the same code and
        ' write exactly the same bytes.
        Assert.Equal(own(b), code)
        Assert.Equal(File.ReadAllBytes(b), File.ReadAllBytes(a))
        Return code
    End Function

    <Fact>
    Public Sub TheHostTinsJobsGiveWhatThePointsOwnTinGives()
        Dim p = PointFile(Hills(1, 36))
        Dim tin = NewFile(".tin")
        ' -1 is the success code. The empty type string adds no breaklines, because the input
        ' holds points only.
        Assert.Equal(-1, runTIN.tiCreateESRITin(p, tin, 0.001, "", False, 0))
        Assert.True(Match(Function(o) runTIN.tiESRITin2PolygonZTin(tin, o, False, 0),
                          Function(o) runTIN.tiCreatePolygonZTin(p, o, 0.001, False, 0)) < 0)
        ' The code is the negated count of nodes written: one node for each of the 36 points.
        Assert.Equal(-36, Match(Function(o) runTIN.tiNodesFromESRITin(tin, o, False, 0),
                                Function(o) runTIN.tiNodesFromPolygonZTin(p, o, 0.001, False, 0)))
        ' -2 or less: the hill and the hollow give at least two peaks and sinks.
        Assert.True(Match(Function(o) runTIN.tiPeaksAndSinksFromESRITin(tin, o, True, False, 0),
                          Function(o) runTIN.tiPeaksAndSinksFromPolygonZTin(p, o, 0.001, True, False, 0)) <= -2)
        Assert.True(Match(Function(o) runTIN.tiEdgesFromESRITin(tin, o, STR_ARCSOUTFLAG, False, 0),
                          Function(o) runTIN.tiEdgesFromPolygonZTin(p, o, 0.001, False, 0)) < 0)
        Dim tin2 = NewFile(".tin")
        Assert.Equal(-1, runTIN.tiPolygonZTin2ESRITin(p, tin2, 0.001, False, 0))
        ' Converting the points' own TIN into a host TIN must give the same text as building the
        ' host TIN directly.
        Assert.Equal(File.ReadAllText(tin), File.ReadAllText(tin2))
    End Sub

    <Fact>
    Public Sub ModifyingAHostTinAddsPointsAndBreaklines()
        Dim pts = Hills(2, 36)
        ' The first 30 points build the TIN, and the last 6 are added by the modify run.
        Dim p = PointFile(pts.Take(30).ToList()), q = PointFile(pts.Skip(30).ToList())
        Dim tin = NewFile(".tin"), modified = NewFile(".tin")
        Assert.Equal(-1, runTIN.tiCreateESRITin(p, tin, 0.001, "", False, 0))
        Assert.Equal(-1, runTIN.tiModifyESRITin(tin, q, modified, 0.001, "", False, 0))
        ' This code isn't checked against a value, but Match still asserts that both ways agree in
        ' code and in bytes.
        Match(Function(o) runTIN.tiESRITin2PolygonZTin(modified, o, False, 0),
              Function(o) runTIN.tiModifyPolygonZTin(p, q, o, 0.001, 0.001, False, 0))
        ' After the 6 points are added, all 36 are nodes again.
        Assert.Equal(-36, runTIN.tiNodesFromESRITin(modified, NewFile(), False, 0))

        ' A breakline becomes edges of the TIN; its nodes alone add nodes and no such edge.
        Dim line = SegmentFile({0.5, 0.5, 2.5, 4.2, 5.2, 2.7})
        Dim withEdges = NewFile(".tin"), withNodes = NewFile(".tin")
        ' With STR_EDGE, the line's pieces become TIN edges, and the edge export then reports
        ' between 2 and 100 of them.
        Assert.Equal(-1, runTIN.tiModifyESRITin(tin, line, withEdges, 0.001, STR_EDGE, False, 0))
        Assert.InRange(runTIN.tiEdgesFromESRITin(withEdges, NewFile(), "Flush (2)", False, 0), -100, -2)
        Assert.Equal(-1, runTIN.tiModifyESRITin(tin, line, withNodes, 0.001, STR_NODE, False, 0))
        ' With STR_NODE, only the line's 3 vertices are added: no such edge is found, and 30 + 3 =
        ' 33 nodes.
        Assert.Equal(0, runTIN.tiEdgesFromESRITin(withNodes, NewFile(), "Flush (2)", False, 0))
        Assert.Equal(-33, runTIN.tiNodesFromESRITin(withNodes, NewFile(), False, 0))
    End Sub

    <Fact>
    Public Sub TheWriterRunsWriteTheirFiles()
        Dim p = PointFile(Hills(3, 36))
        ' Two 2-by-2 squares sharing the side x = 3.
        Dim squares = SegmentFile({1, 1, 1, 3, 3, 3, 3, 1, 1, 1}, {3, 1, 3, 3, 5, 3, 5, 1, 3, 1})
        ' Two lines, y = 1 drawn from right to left and y = 3 drawn from left to right: the banks
        ' of a channel.
        Dim channel = SegmentFile({9, 1, 7, 1, 5, 1, 3, 1, 1, 1}, {1, 3, 3, 3, 5, 3, 7, 3, 9, 3})
        Dim barAndArch = SegmentFile({1, 1, 1, 3, 7, 3, 7, 1, 1, 1}, {1, 3, 1, 7, 7, 7, 7, 3, 6, 3, 6, 6, 2, 6, 2, 3, 1, 3})
        Dim runs As New List(Of Func(Of String, Integer)) From {
            Function(o) runTIN.tiCreateESRITin(squares, o, 0.001, STR_EDGE, False, 0),
            Function(o) runTIN.tiCreateConcaveHull(p, o, 0.001, 1.5, False, 0),
            Function(o) runTIN.tiCreateClusterPolygons(p, o, 0.001, 1.5, True, False, 0),
            Function(o) runTIN.tiCreateThiessen(p, o, 0.001, 1.0, False, 0),
            Function(o) runTIN.tiAggregatePolygons(squares, o, 0.001, 0.5, False, 0),
            Function(o) runTIN.tiCreateCenterlines(channel, o, 0.001, 0, 0, STR_HOLES, False, 0),
            Function(o) runTIN.tiCreateCenterlines(squares, o, 0.001, 0, 0, STR_HOLEZTS, False, 0),
            Function(o) runTIN.tiBuildPolygonsP(squares, o, False, 0),
            Function(o) runTIN.tiBuildPolygonsN(squares, o, 0.001, False, 0),
            Function(o) runTIN.tiCleanPolygonGaps(barAndArch, o, 0.001, False, 0)}
        For Each job In runs
            Dim o = NewFile()
            ' Each writer run must give a negative code and a file that isn't empty.
            Assert.True(job(o) < 0)
            Assert.True(New FileInfo(o).Length > 0)
        Next
        ' The same channel, asked for STR_TIN, gives 0.
        Assert.Equal(0, runTIN.tiCreateCenterlines(channel, NewFile(), 0.001, 0, 0, STR_TIN, False, 0))
    End Sub

    <Fact>
    Public Sub EachRunGivesItsCodeForAMissingInput()
        ' The missing file is never created, so every run below reads a path that does not exist.
        Dim none = Path.Combine(dir, "missing.bin"), o = NewFile()
        ' The calls run inside one lambda, so ClosingDialogs wraps the whole batch, and the codes
        ' come back in call order.
        Dim codes = ClosingDialogs(Function() New Integer() {
            runTIN.tiCreateESRITin(none, o, 0.001, "", False, 0),
            runTIN.tiCreatePolygonZTin(none, o, 0.001, False, 0),
            runTIN.tiESRITin2PolygonZTin(none, o, False, 0),
            runTIN.tiPolygonZTin2ESRITin(none, o, 0.001, False, 0),
            runTIN.tiCreateConcaveHull(none, o, 0.001, 1, False, 0),
            runTIN.tiCreateClusterPolygons(none, o, 0.001, 1, False, False, 0),
            runTIN.tiCreateThiessen(none, o, 0.001, 1, False, 0),
            runTIN.tiAggregatePolygons(none, o, 0.001, 1, False, 0),
            runTIN.tiCreateCenterlines(none, o, 0.001, 0, 0, STR_HOLES, False, 0),
            runTIN.tiBuildPolygonsP(none, o, False, 0),
            runTIN.tiBuildPolygonsN(none, o, 0.001, False, 0),
            runTIN.tiCleanPolygonGaps(none, o, 0.001, False, 0),
            runTIN.tiModifyESRITin(none, none, o, 0.001, "", False, 0),
            runTIN.tiModifyPolygonZTin(none, none, o, 0.001, 0.001, False, 0),
            runTIN.tiNodesFromESRITin(none, o, False, 0),
            runTIN.tiNodesFromPolygonZTin(none, o, 0.001, False, 0),
            runTIN.tiPeaksAndSinksFromESRITin(none, o, True, False, 0),
            runTIN.tiPeaksAndSinksFromPolygonZTin(none, o, 0.001, True, False, 0),
            runTIN.tiEdgesFromESRITin(none, o, STR_ARCSOUTFLAG, False, 0),
            runTIN.tiEdgesFromPolygonZTin(none, o, 0.001, False, 0)})
        ' createTopology in the topology tests gives 1000098 for a missing file and 1000099 for a
        ' file cut short. Here only tiBuildPolygonsP gives 1000098, and the rest give E or R.
        Const E = 1000099, R = RET_ERR_SPECIFYERR
        ' A modify run whose TIN cannot be read reports each skipped step and gives 0.
        Assert.Equal({E, E, R, E, E, E, E, E, E, 1000098, E, E, 0, E, R, R, R, R, R, R}, codes)
    End Sub

End Class
