/*
 * Runs the TIN class's region outputs on arcs and points. Each test writes its input, builds a TIN
 * with CreateTin or CreateTin2, runs one output into out.bin, and checks counts, areas and
 * coordinates through Records and Area. The tests expect each output method to return minus the
 * number of records written, for example -2 for two cluster outlines. The last two tests check the
 * codes for a missing or cut input and for a cancel set on a frmRun. Arcs and Points write fixed
 * file names, so each call overwrites the previous input.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelleNex;
using Xunit;

namespace CsTests
{
    /// The TIN jobs on arcs (aggregate, centre lines, polygons, gaps) and on points (clusters,
    /// Thiessen polygons), each from a small input file written here.
    public class TinRegionTests : IDisposable
    {
        /// <summary>
        /// xUnit makes an instance per test, so each test gets its own folder.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "tinreg" + Guid.NewGuid().ToString("N"));
        private frmRun _noForm = null;

        public TinRegionTests() { Directory.CreateDirectory(_dir); }
        public void Dispose() { Directory.Delete(_dir, true); }

        // segment file: Int32 id, Int32 count, then per point Double x, Double y, Int16 type
        private string Arcs(params double[][] arcs)
        {
            // A fixed name: the cut-file test copies this file's bytes before it calls Arcs again
            // and overwrites it.
            string f = Path.Combine(_dir, "arcs.bin");
            using (var w = new BinaryWriter(File.Create(f)))
                for (int i = 0; i < arcs.Length; i++)
                {
                    // Ids run from 1 in argument order; the count is the number of pairs.
                    w.Write(i + 1);
                    w.Write(arcs[i].Length / 2);
                    for (int k = 0; k < arcs[i].Length; k += 2)
                    {
                        w.Write(arcs[i][k]);
                        w.Write(arcs[i][k + 1]);
                        w.Write((short)0);
                    }
                }
            return f;
        }

        // point file: Xmin, Ymin (Double), Zmin (Single), Xmax, Ymax, Zmax, then x, y (Double), z (Single)
        private string Points(params double[] xy)
        {
            string f = Path.Combine(_dir, "pts.bin");
            using (var w = new BinaryWriter(File.Create(f)))
            {
                // Values at even indexes are x and values at odd indexes are y.
                var xs = xy.Where((v, i) => i % 2 == 0).ToList();
                var ys = xy.Where((v, i) => i % 2 == 1).ToList();
                // The extent's z fields are written as 0 and every point's z as 1; these tests
                // check only x and y.
                w.Write(xs.Min()); w.Write(ys.Min()); w.Write(0f);
                w.Write(xs.Max()); w.Write(ys.Max()); w.Write(0f);
                for (int k = 0; k < xy.Length; k += 2)
                {
                    w.Write(xy[k]);
                    w.Write(xy[k + 1]);
                    w.Write(1f);
                }
            }
            return f;
        }

        // records of a count, then (x, y) pairs, (0,0) closing each part: each record's parts
        private static List<List<double[]>> Records(string f)
        {
            var recs = new List<List<double[]>>();
            using (var r = new BinaryReader(File.OpenRead(f)))
                while (r.BaseStream.Position < r.BaseStream.Length)
                {
                    // n counts every pair, the (0,0) separators included.
                    int n = r.ReadInt32();
                    var parts = new List<double[]>();
                    var part = new List<double>();
                    for (int i = 0; i < n; i++)
                    {
                        double x = r.ReadDouble(), y = r.ReadDouble();
                        // A (0,0) pair ends the current part and empty parts are dropped, so all
                        // geometry here stays away from the origin.
                        if (x == 0 && y == 0)
                        {
                            if (part.Count > 0) parts.Add(part.ToArray());
                            part = new List<double>();
                        }
                        else { part.Add(x); part.Add(y); }
                    }
                    // Vertices after the last (0,0) of a record are not kept.
                    recs.Add(parts);
                }
            return recs;
        }

        private static double Area(double[] p)
        {
            double a = 0;
            // Shoelace sum, where j trails i and starts at the last vertex so the ring closes:
            // (1,1),(1,3),(3,3),(3,1) sums to -4, and Abs gives 4.
            for (int i = 0, j = p.Length - 2; i < p.Length; j = i, i += 2)
                a += (p[j] * p[i + 1] - p[i] * p[j + 1]) / 2;
            return Math.Abs(a);
        }

        /// <summary>
        /// Every output in this class goes to this one file.
        /// </summary>
        private string Out => Path.Combine(_dir, "out.bin");

        [Fact]
        public void SquaresSharingASideAggregateAndAGapNarrowerThanTheToleranceCloses()
        {
            // clockwise rings: the inside lies right of each arc; the third square is 0.5 away
            string arcs = Arcs(new double[] { 1, 1, 1, 3, 3, 3, 3, 1, 1, 1 }, new double[] { 3, 1, 3, 3, 5, 3, 5, 1, 3, 1 },
                               new double[] { 5.5, 1, 5.5, 3, 7.5, 3, 7.5, 1, 5.5, 1 });
            // With 0.1, the touching squares merge to 8 and the square 0.5 away stays at 4; with
            // 3.0 the 0.5×2 gap closes as well, giving 4+4+4+1 = 13.
            foreach (var (aggTol, areas) in new[] { (0.1, new double[] { 8, 4 }), (3.0, new double[] { 13 }) })
            {
                var tin = new clsTin();
                Assert.Equal(-1, tin.CreateTin2(arcs, 0.001, "arc", "edge", ref _noForm));
                Assert.Equal(-areas.Length, tin.wAggregatePolygons(Out, aggTol, ref _noForm));
                // Each record must be a single part; areas are rounded and sorted descending to
                // match the expected list.
                Assert.Equal(areas, Records(Out).Select(r => Math.Round(Area(r.Single()), 6)).OrderByDescending(x => x));
            }
        }

        [Fact]
        public void AChannelBetweenTwoArcsGivesItsCentreLine()
        {
            var tin = new clsTin();
            // Shores at y=1 and y=3 from x 1 to 9, running in opposite directions, so the centre
            // is y=2.
            Assert.Equal(-1, tin.CreateTin2(Arcs(new double[] { 9, 1, 7, 1, 5, 1, 3, 1, 1, 1 },
                                                 new double[] { 1, 3, 3, 3, 5, 3, 7, 3, 9, 3 }), 0.001, "arc", "edge", ref _noForm));
            // Only the sign is checked, because the number of lines is not fixed here.
            Assert.True(tin.wCenterLinesIn(Out, 0, 0, ref _noForm) < 0);
            // Collects every y (odd index) from every part of every record.
            var pts = Records(Out).SelectMany(r => r).SelectMany(p => p.Where((v, i) => i % 2 == 1)).ToList();
            Assert.NotEmpty(pts);
            Assert.All(pts, y => Assert.Equal(2, y, 6));
        }

        [Fact]
        public void ABranchingChannelGivesThreeLinesMeetingOnTheMainCentreLine()
        {
            // a T of water, clockwise, with a vertex every unit along its shores
            var ring = new List<double>();
            // A bar x 1..13, y 1..3 with a stem x 6..8 rising to y 9, listed clockwise and ending
            // on the start.
            double[] corners = { 1, 1, 1, 3, 6, 3, 6, 9, 8, 9, 8, 3, 13, 3, 13, 1, 1, 1 };
            for (int k = 0; k < corners.Length - 2; k += 2)
            {
                double dx = corners[k + 2] - corners[k], dy = corners[k + 3] - corners[k + 1];
                // n is the side's length in units: (1,3)→(6,3) gives n=5 and the vertices x=1..5;
                // the side's end corner comes from the next side.
                int n = (int)Math.Max(Math.Abs(dx), Math.Abs(dy));
                for (int i = 0; i < n; i++)
                    ring.AddRange(new[] { corners[k] + dx * i / n, corners[k + 1] + dy * i / n });
            }
            // Closes the ring on its start, which the loop never adds last.
            ring.AddRange(new double[] { 1, 1 });
            var tin = new clsTin();
            Assert.Equal(-1, tin.CreateTin2(Arcs(ring.ToArray()), 0.001, "arc", "edge", ref _noForm));
            // Three lines: the bar's two arms and the stem.
            Assert.Equal(-3, tin.wCenterLinesIn(Out, 0, 0, ref _noForm));
            var lines = Records(Out).Select(r => r.Single()).ToList();
            // Exact checks: each vertex lies on x=7, the stem's centre, or on y=2, the bar's
            // centre.
            Assert.All(lines, l => Assert.All(Enumerable.Range(0, l.Length / 2), i => Assert.True(l[2 * i] == 7 || l[2 * i + 1] == 2)));
            // Each line reaches (7,2), where they meet.
            Assert.All(lines, l => Assert.Contains(Enumerable.Range(0, l.Length / 2), i => l[2 * i] == 7 && l[2 * i + 1] == 2));
        }

        [Fact]
        public void ALakeGivesItsTrianglesAsPolygonZRecords()
        {
            var tin = new clsTin();
            // a clockwise lake, and an arc outside it whose triangles are not the lake's
            Assert.Equal(-1, tin.CreateTin2(Arcs(new double[] { 1, 1, 1, 5, 5, 5, 5, 1, 1, 1 }, new double[] { 7, 1, 7, 5 }),
                                            0.001, "arc", "edge", ref _noForm));
            int n = tin.createVoronoiPolygonZTins(Out, 0, 0, ref _noForm);
            double area = 0;
            using (var r = new BinaryReader(File.OpenRead(Out)))
                for (int k = 0; k < -n; k++)
                {
                    // Each record holds five vertices of double x, double y and single z; only the
                    // first three are kept as the triangle.
                    Assert.Equal(5, r.ReadInt32());
                    var p = new double[6];
                    for (int i = 0; i < 5; i++)
                    {
                        double x = r.ReadDouble(), y = r.ReadDouble();
                        r.ReadSingle();
                        if (i < 3) { p[2 * i] = x; p[2 * i + 1] = y; }
                    }
                    // All the corners lie in 1..5, so no triangle comes from the arc at x=7.
                    Assert.All(p, v => Assert.InRange(v, 1, 5));
                    area += Area(p);
                }
            // The lake's triangles must tile its 4×4 area.
            Assert.Equal(16, area, 6);
        }

        [Fact]
        public void ASquareOutlineWithAPointInsideBuildsOnePolygon()
        {
            var tin = new clsTin();
            // the points near the side make the TIN cross it until the side is recovered
            Assert.Equal(-1, tin.CreateTin(Arcs(new double[] { 1, 1, 1, 5, 5, 5, 5, 1, 1, 1 }, new double[] { 3, 1.2 }, new double[] { 3, 0.8 }),
                                           0.001, "point", "edge", ref _noForm));
            Assert.Equal(-1, tin.writePolygons(Out, ref _noForm));
            // One record of one part: the 4×4 square.
            Assert.Equal(16, Area(Records(Out).Single().Single()), 6);
        }

        [Fact]
        public void TwoPolygonsWithAGapGiveTheGap()
        {
            var tin = new clsTin();
            // a bar, and an arch standing on it: the room under the arch is the gap
            Assert.Equal(-1, tin.CreateTin2(Arcs(new double[] { 1, 1, 1, 3, 7, 3, 7, 1, 1, 1 },
                                                 new double[] { 1, 3, 1, 7, 7, 7, 7, 3, 6, 3, 6, 6, 2, 6, 2, 3, 1, 3 }),
                                            0.001, "arc", "edge", ref _noForm));
            Assert.Equal(-1, tin.cleanPolygonGaps(Out, ref _noForm));
            Assert.Equal(12, Area(Records(Out).Single().Single()), 6);
        }

        [Fact]
        public void TwoPointClustersGiveTwoOutlinesAndTheHoleWhenAsked()
        {
            // a ring of points around an empty square, and a small group far from it
            var xy = new List<double>();
            // A 7×7 grid of integer points without the 3..5 block, which leaves 40 points around
            // an empty square.
            for (int i = 1; i <= 7; i++)
                for (int j = 1; j <= 7; j++)
                    if (i < 3 || i > 5 || j < 3 || j > 5)
                        xy.AddRange(new double[] { i, j });
            // A right triangle with legs of 1 (area 0.5), far from the grid.
            xy.AddRange(new double[] { 30, 30, 31, 30, 30, 31 });
            foreach (var holes in new[] { false, true })
            {
                var tin = new clsTin();
                Assert.Equal(-1, tin.CreateTin(Points(xy.ToArray()), 0.001, ref _noForm));
                // Distance 1.5 joins neighbouring grid points at spacing 1 but not the far group,
                // so there are two records.
                Assert.Equal(-2, tin.writeClusterPolygons(1.5, Out, holes, ref _noForm));
                // Sorting on the first x puts the grid (from x=1) before the group at 30.
                var recs = Records(Out).OrderBy(r => r[0][0]).ToList();
                // When holes are asked for, the grid's record gains a second part.
                Assert.Equal(holes ? 2 : 1, recs[0].Count);
                // The grid's outline runs 1..7, so it is 6×6 = 36.
                Assert.Equal(36, Area(recs[0][0]), 6);
                Assert.Equal(0.5, Area(recs[1].Single()), 6);
            }
        }

        [Fact]
        public void FourPointsGiveFourThiessenPolygonsCutAtTheBuffer()
        {
            var tin = new clsTin();
            Assert.Equal(-1, tin.CreateTin(Points(10, 10, 20, 10, 20, 20, 10, 20), 0.001, ref _noForm));
            // The buffer is 2 around points 10 apart, and there is one cell per point.
            Assert.Equal(-4, tin.writeThiessen(Out, 2, ref _noForm));
            var cells = Records(Out).Select(r => r.Single()).ToList();
            // Each cell runs from its point ±2 to the midpoint 15: 7×7 = 49.
            Assert.All(cells, c => Assert.Equal(49, Area(c), 6));
            // Every coordinate lies within the square widened by the buffer.
            Assert.All(cells, c => Assert.All(c, v => Assert.InRange(v, 8, 22)));
        }

        [Fact]
        public void CancelledAggregationAndCentreLinesLeaveTheirOutputFileFree()
        {
            var tin = new clsTin();
            Assert.Equal(-1, tin.CreateTin2(Arcs(new double[] { 1, 1, 1, 3, 3, 3, 3, 1, 1, 1 }), 0.001, "arc", "edge", ref _noForm));
            using (var form = new frmRun())
            {
                // A using variable is read-only and cannot be passed by ref, hence this copy.
                var f = form;
                form.cancelPressed = true;
                // With cancelPressed set before the call, 1000001 is expected.
                Assert.Equal(1000001, tin.wAggregatePolygons(Out, 0.1, ref f));
                // This File.Open overload asks for no sharing, so it fails if the cancelled call
                // still holds the file.
                File.Open(Out, FileMode.Open, FileAccess.ReadWrite).Close();
                Assert.Equal(1000001, tin.wCenterLinesIn(Out, 0, 0, ref f));
                File.Open(Out, FileMode.Open, FileAccess.ReadWrite).Close();
            }
        }

        [Fact]
        public void CreateTin2GivesTheErrorAndCancelCodes()
        {
            var tin = new clsTin();
            Assert.Equal(1000099, tin.CreateTin2(Path.Combine(_dir, "missing.bin"), 0.001, "arc", "edge", ref _noForm));
            string cut = Path.Combine(_dir, "cut.bin");
            // 30 bytes of a 62-byte file: the 8-byte header, one 18-byte vertex and 4 bytes of the
            // next, so the file ends mid-vertex.
            File.WriteAllBytes(cut, File.ReadAllBytes(Arcs(new double[] { 1, 1, 1, 5, 5, 5 })).Take(30).ToArray());
            Assert.Equal(1000099, tin.CreateTin2(cut, 0.001, "arc", "edge", ref _noForm));
            using (var form = new frmRun())
            {
                var f = form;
                form.cancelPressed = true;
                // The cancel is set before the build, so 1000001 is expected rather than -1.
                Assert.Equal(1000001, tin.CreateTin2(Arcs(new double[] { 1, 1, 1, 5, 5, 5 }), 0.001, "arc", "edge", ref f));
            }
        }
    }
}
