using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using SelleNex;
using Xunit;

namespace CsTests
{
    /// <summary>The TIN build from a point file and its writers, read back from their files.</summary>
    public class TinTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "tin1-" + Guid.NewGuid().ToString("N"));
        private frmRun noForm = null;

        public TinTests() => Directory.CreateDirectory(dir);
        public void Dispose() => Directory.Delete(dir, true);

        // The point file as PointExporter writes it: Xmin, Ymin, (single) Zmin, Xmax, Ymax, (single) Zmax,
        // then x, y, (single) z per point.
        private string PointFile(IEnumerable<(double x, double y, float z)> pts)
        {
            var p = pts.ToList();
            string file = Path.Combine(dir, Guid.NewGuid().ToString("N") + ".bin");
            using (var w = new BinaryWriter(File.Create(file)))
            {
                w.Write(p.Min(q => q.x)); w.Write(p.Min(q => q.y)); w.Write(p.Min(q => q.z));
                w.Write(p.Max(q => q.x)); w.Write(p.Max(q => q.y)); w.Write(p.Max(q => q.z));
                foreach (var q in p) { w.Write(q.x); w.Write(q.y); w.Write(q.z); }
            }
            return file;
        }

        private static IEnumerable<(double x, double y, float z)> Grid(int nx, int ny, Func<int, int, float> z = null) =>
            from j in Enumerable.Range(0, ny) from i in Enumerable.Range(0, nx) select ((double)i, (double)j, z?.Invoke(i, j) ?? 0f);

        private clsTin Build(string file)
        {
            var tin = new clsTin();
            Assert.Equal(-1, tin.CreateTin(file, 0.001, ref noForm));
            return tin;
        }

        // WriteTIN2ZT's records: int 5, three (double x, double y, single z) corners, two zero points.
        private List<(double x, double y)[]> Triangles(clsTin tin)
        {
            string file = Path.Combine(dir, "tri.bin");
            int ret = tin.WriteTIN2ZT(file, ref noForm);
            var tris = new List<(double, double)[]>();
            using (var r = new BinaryReader(File.OpenRead(file)))
                while (r.BaseStream.Position < r.BaseStream.Length)
                {
                    Assert.Equal(5, r.ReadInt32());
                    var pts = Enumerable.Range(0, 5).Select(_ => (x: r.ReadDouble(), y: r.ReadDouble(), z: r.ReadSingle())).ToList();
                    Assert.True(pts.Skip(3).All(q => q.x == 0 && q.y == 0 && q.z == 0));
                    tris.Add(pts.Take(3).Select(q => (q.x, q.y)).ToArray());
                }
            Assert.Equal(-tris.Count, ret);
            return tris;
        }

        private static bool InCircle((double x, double y)[] t, (double x, double y) p)
        {
            double ax = t[0].x - p.x, ay = t[0].y - p.y, bx = t[1].x - p.x, by = t[1].y - p.y, cx = t[2].x - p.x, cy = t[2].y - p.y;
            double det = (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay);
            double orient = (t[1].x - t[0].x) * (t[2].y - t[0].y) - (t[1].y - t[0].y) * (t[2].x - t[0].x);
            return det * Math.Sign(orient) > 1e-9;
        }

        [Fact]
        public void CreateTinGivesTheDelaunayTrianglesOfTheData()
        {
            var square = new List<(double, double, float)> { (0, 0, 1), (1, 0, 2), (1, 1, 3), (0, 1, 4), (0.5, 0.5, 5) };
            var cases = new[]
            {
                (pts: square, tris: 4, vertices: 5),
                (pts: Grid(5, 5).ToList(), tris: 32, vertices: 25),
                (pts: square.Concat(new[] { (0.5004, 0.5, 9f), (1.0, 0.0, 9f) }).ToList(), tris: 4, vertices: 5),
            };
            foreach (var c in cases)
            {
                var tris = Triangles(Build(PointFile(c.pts)));
                Assert.Equal(c.tris, tris.Count);
                // The vertices are the points, less those within dFuzzy of an earlier one.
                var vertices = tris.SelectMany(t => t).Distinct().ToList();
                Assert.Equal(c.vertices, vertices.Count);
                foreach (var t in tris)
                    Assert.DoesNotContain(vertices, p => InCircle(t, p));
            }
        }

        // wNodes' records: int type, double x, double y, single z.
        private List<(int type, double x, double y, float z)> Nodes(clsTin tin, bool peaks, bool noFlat)
        {
            string file = Path.Combine(dir, "nodes.bin");
            int ret = tin.wNodes(file, peaks, noFlat, ref noForm);
            var nodes = new List<(int, double, double, float)>();
            using (var r = new BinaryReader(File.OpenRead(file)))
                while (r.BaseStream.Position < r.BaseStream.Length)
                    nodes.Add((r.ReadInt32(), r.ReadDouble(), r.ReadDouble(), r.ReadSingle()));
            Assert.Equal(-nodes.Count, ret);
            return nodes;
        }

        [Fact]
        public void WNodesWritesEveryDataNodeOrOnlyThePeakAndThePit()
        {
            // A flat grid with a cone at (1,1) and a bowl at (3,3).
            string file = PointFile(Grid(5, 5, (i, j) => i == 1 && j == 1 ? 5f : i == 3 && j == 3 ? -5f : 0f));
            var all = Nodes(Build(file), false, false);
            Assert.Equal(25, all.Count);
            Assert.All(all, n => Assert.Equal(0, n.type));
            Assert.Equal(Grid(5, 5).Select(p => (p.x, p.y)).OrderBy(p => p), all.Select(n => (n.x, n.y)).OrderBy(p => p));

            // The peak is type 1 (no neighbour higher), the pit type 2 (no neighbour lower).
            var extremes = Nodes(Build(file), true, true);
            Assert.Equal(new[] { (1, 1.0, 1.0, 5f), (2, 3.0, 3.0, -5f) }, extremes.OrderBy(n => n.x));
        }

        // The TIN's own walks, which no public member reaches yet.
        private static object Walk(clsTin tin, string name, object[] args) =>
            typeof(clsTin).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(tin, args);

        private static List<clsTriangle> TriangleList(clsTin tin) =>
            (List<clsTriangle>)typeof(clsTin).GetField("_tList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(tin);

        [Fact]
        public void ARepeatedClusterWalkFinishesOnceTheClusterNoLongerGrows()
        {
            // Two neighbouring triangles with depth 0 in a TIN of depth 1: the walk from the first
            // pulls in the second, a second walk over the same two finds nothing new.
            var tin = Build(PointFile(Grid(4, 4)));
            var tris = TriangleList(tin);
            var first = tris.First(t => t.inDA == 1 && t.he.twinHE.triangle.inDA == 1);
            foreach (var t in tris) t.inDA = 1;
            first.inDA = 0;
            first.he.twinHE.triangle.inDA = 0;
            var h0 = first.he.nextHE;
            foreach (bool grows in new[] { true, false })
            {
                var args = new object[] { h0, true };
                var border = (List<clsHEdge>)Walk(tin, "getTriCluster", args);
                Assert.Equal(4, border.Count);
                Assert.Equal(!grows, (bool)args[1]);
                foreach (var h in border) h.edgeType = 0;
            }
        }

        [Fact]
        public void AFlowPathWithNoStopEndsWhereItsLineEnds()
        {
            // With no element to stop at, the path from (0.5, 1.25) crosses edges up to the vertex
            // (2, 2) and stops at the last vertex or edge before its line ends: that vertex, or
            // the edge x = 3.
            var tin = Build(PointFile(Grid(5, 5, (i, j) => i + j)));
            var cases = new[] { (end: (x: 2.2, y: 2.1), last: (x: 2.0, y: 2.0)), (end: (x: 3.2, y: 2.6), last: (x: 3.0, y: 2.5)) };
            foreach (var c in cases)
            {
                double x = 0.5, y = 1.25;
                var at = new object[] { x, y, 0f };
                object start = Walk(tin, "locateOnSurface", at);
                var args = new object[] { new clsPoint(x, y, 0f), new clsPoint(c.end.x, c.end.y, 0f), start, null };
                var walk = Task.Run(() => (List<clsPoint>)Walk(tin, "getSurfaceFlowPath", args));
                Assert.True(walk.Wait(5000));
                var last = walk.Result.Last();
                Assert.Equal(c.last, (Math.Round(last.x, 9), Math.Round(last.y, 9)));
            }
        }

        [Fact]
        public void WEdgesWritesEachEdgeOnce()
        {
            var tin = Build(PointFile(Grid(5, 5)));
            string file = Path.Combine(dir, "edges.bin");
            int ret = tin.wEdges(file, "All", ref noForm);
            var edges = new List<string>();
            using (var r = new BinaryReader(File.OpenRead(file)))
                while (r.BaseStream.Position < r.BaseStream.Length)
                {
                    Assert.Equal(0, r.ReadInt32());
                    var a = (r.ReadDouble(), r.ReadDouble(), r.ReadSingle());
                    var b = (r.ReadDouble(), r.ReadDouble(), r.ReadSingle());
                    edges.Add(string.Join("|", new[] { a.ToString(), b.ToString() }.OrderBy(s => s)));
                }
            // 25 vertices and 32 triangles: 25 + 32 - 1 edges.
            Assert.Equal(56, edges.Count);
            Assert.Equal(56, edges.Distinct().Count());
            Assert.Equal(-56, ret);
        }

        [Fact]
        public void WConcaveHullLeavesOutTheLongInnerEdgesOfAnL()
        {
            // An L of unit-spaced points: two rows along x to 4, two columns up to y 4.
            var pts = Grid(5, 2).Concat(Grid(2, 5).Where(p => p.y >= 2)).ToList();
            var tin = Build(PointFile(pts));
            string file = Path.Combine(dir, "hull.bin");
            Assert.Equal(-1, tin.wConcaveHull(1.2, file, ref noForm));
            var outline = new List<(double x, double y)>();
            using (var r = new BinaryReader(File.OpenRead(file)))
            {
                int n = r.ReadInt32();
                for (int i = 0; i < n; i++) outline.Add((r.ReadDouble(), r.ReadDouble()));
                Assert.Equal(r.BaseStream.Length, r.BaseStream.Position);
            }
            Assert.Equal(new[] { (0.0, 0.0), (0.0, 0.0) }, outline.Skip(outline.Count - 2));
            outline.RemoveRange(outline.Count - 2, 2);
            // Every point of the L is on its outline, and each step of the ring is one unit long.
            Assert.Equal(pts.Select(p => (p.x, p.y)).OrderBy(p => p), outline.OrderBy(p => p));
            for (int i = 0; i < outline.Count; i++)
            {
                var a = outline[i]; var b = outline[(i + 1) % outline.Count];
                Assert.Equal(1.0, Math.Sqrt((a.x - b.x) * (a.x - b.x) + (a.y - b.y) * (a.y - b.y)), 9);
            }
        }

        [Fact]
        public void CreateTinGivesTheErrorAndCancelCodes()
        {
            var tin = new clsTin();
            Assert.Equal(1000099, tin.CreateTin(Path.Combine(dir, "missing.bin"), 0.001, ref noForm));
            string shortFile = Path.Combine(dir, "short.bin");
            File.WriteAllBytes(shortFile, new byte[10]);
            Assert.Equal(1000099, tin.CreateTin(shortFile, 0.001, ref noForm));

            var form = new frmRun();
            form.cancelPressed = true;
            Assert.Equal(1000001, tin.CreateTin(PointFile(Grid(3, 3)), 0.001, ref form));
            form.Dispose();
        }
    }
}
