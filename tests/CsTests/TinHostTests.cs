/*
 * Builds TINs from small binary input files, changes them with points or a breakline, writes them
 * with writeTin and reads them back with ReadESRITin, then compares the results through the
 * triangle and edge files the class writes. Each test works in a folder of its own, made by the
 * constructor and deleted by Dispose. The helpers write points and segments in the binary layouts
 * the class reads. Triangles and Edges turn the class's outputs into lists that can be compared.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelleNex;
using Xunit;

namespace CsTests
{
    /// <summary>A TIN written as the host's TIN dataset and read back, and TINs modified with points and breaklines.</summary>
    public class TinHostTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so this GUID-named folder is never shared
        /// between tests.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "tin3-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Passed by ref to every call and left null; the cancel tests in TinRegionTests pass a
        /// real frmRun instead.
        /// </summary>
        private frmRun noForm = null;

        public TinHostTests() => Directory.CreateDirectory(dir);
        /// <summary>
        /// The delete is recursive, so it also removes the files the class wrote into the folder.
        /// </summary>
        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>
        /// A fresh GUID per call, so that two files of one test, such as the two .tin files in the
        /// first test, never overwrite each other.
        /// </summary>
        private string NewFile(string ext) => Path.Combine(dir, Guid.NewGuid().ToString("N") + ext);

        // A point file: the extent (Zmin, Zmax single), then double x, double y, single z per point.
        private string PointFile(IEnumerable<(double x, double y, float z)> pts)
        {
            // Materialised once, because the header takes six passes over the points and callers
            // may pass a lazy Concat.
            var p = pts.ToList();
            string file = NewFile(".bin");
            using (var w = new BinaryWriter(File.Create(file)))
            {
                // For the diamond's tips alone the header is 0, 0, 5 then 10, 10, 25, since z = x
                // + 2y is lowest at (5, 0) and highest at (5, 10).
                w.Write(p.Min(q => q.x)); w.Write(p.Min(q => q.y)); w.Write(p.Min(q => q.z));
                w.Write(p.Max(q => q.x)); w.Write(p.Max(q => q.y)); w.Write(p.Max(q => q.z));
                // No point count is written, so the 20-byte point records run to the end of the
                // file.
                foreach (var q in p) { w.Write(q.x); w.Write(q.y); w.Write(q.z); }
            }
            return file;
        }

        // A segment file of one line: int id, int count, then double x, double y, short type per point.
        private string LineFile(params double[] xy)
        {
            string file = NewFile(".seg");
            using (var w = new BinaryWriter(File.Create(file)))
            {
                // The id is fixed at 1 and the count is the number of pairs: LineFile(2, 5, 8,
                // 5.5) gives 2 vertices; xy must hold whole pairs.
                w.Write(1); w.Write(xy.Length / 2);
                // Each vertex takes 18 bytes, with type 0 as a short.
                for (int k = 0; k < xy.Length; k += 2) { w.Write(xy[k]); w.Write(xy[k + 1]); w.Write((short)0); }
            }
            return file;
        }

        // Points on the plane z = x + 2y: the four tips of a diamond in 0..10 and n points inside it.
        private static List<(double x, double y, float z)> Diamond(int n, int seed)
        {
            // A fixed seed makes equal (n, seed) calls give equal points, which the breakline test
            // relies on when it builds Diamond(30, 4) more than once.
            var rnd = new Random(seed);
            // The tips come first, so Skip(4) leaves only the random inner points.
            var pts = new List<(double x, double y)> { (0, 5), (10, 5), (5, 0), (5, 10) };
            while (pts.Count < n + 4)
            {
                double x = rnd.NextDouble() * 10, y = rnd.NextDouble() * 10;
                // Only points with |x-5|+|y-5| < 4.5 are kept, strictly inside the tips' diamond:
                // (5, 9) gives 4 and is kept, while (9, 9) gives 8 and is dropped.
                if (Math.Abs(x - 5) + Math.Abs(y - 5) < 4.5) pts.Add((x, y));
            }
            // The z values lie on the plane z = x + 2y, which lets the breakline test check edge
            // heights against it.
            return pts.Select(p => (p.x, p.y, (float)(p.x + 2 * p.y))).ToList();
        }

        private clsTin Build(string file)
        {
            var tin = new clsTin();
            Assert.Equal(-1, tin.CreateTin(file, 0.001, ref noForm));
            return tin;
        }

        private clsTin Read(string name)
        {
            var tin = new clsTin();
            Assert.True(tin.ReadESRITin(name, ref noForm));
            return tin;
        }

        // The data triangles as WriteTIN2ZT writes them, each as its sorted corners.
        private List<string> Triangles(clsTin tin)
        {
            string file = NewFile(".tri");
            // WriteTIN2ZT returns minus its record count, so negating it gives the number of
            // records to read.
            int n = -tin.WriteTIN2ZT(file, ref noForm);
            var tris = new List<string>();
            using (var r = new BinaryReader(File.OpenRead(file)))
                for (int i = 0; i < n; i++)
                {
                    r.ReadInt32();
                    // Text is built lazily and read when string.Join runs, still in this
                    // iteration; R keeps x and y exact, F3 rounds z, and sorting makes corner
                    // order irrelevant.
                    var c = Enumerable.Range(0, 5).Select(_ => $"{r.ReadDouble():R},{r.ReadDouble():R},{r.ReadSingle():F3}").Take(3);
                    tris.Add(string.Join(" ", c.OrderBy(s => s)));
                }
            // Sorting removes the order in which the triangles were written from the comparison.
            return tris.OrderBy(s => s).ToList();
        }

        // wEdges' records for the option: each as (x1, y1, z1, x2, y2, z2).
        private List<double[]> Edges(clsTin tin, string option)
        {
            string file = NewFile(".edg");
            // The same sign rule as WriteTIN2ZT: minus the number of records.
            int n = -tin.wEdges(file, option, ref noForm);
            var edges = new List<double[]>();
            using (var r = new BinaryReader(File.OpenRead(file)))
                for (int i = 0; i < n; i++)
                {
                    r.ReadInt32();
                    // Each record, after its Int32 id, holds two endpoints of 20 bytes each.
                    edges.Add(new[] { r.ReadDouble(), r.ReadDouble(), r.ReadSingle(), r.ReadDouble(), r.ReadDouble(), r.ReadSingle() });
                }
            return edges;
        }

        [Fact]
        public void ATinWrittenAsTheHostsTinReadsBackWithItsNodesTrianglesAndEdgeTypes()
        {
            var tin = Build(PointFile(Diamond(30, 1)));
            // A two-vertex line across the diamond, added as "Edge", so the written TIN has hard
            // edges to carry over.
            Assert.Equal(-1, tin.ModifyTin2(LineFile(2, 5, 8, 5.5), 0.001, "Point", "Edge", ref noForm));
            Assert.Equal(-1, tin.UpdateAVs());
            string name = NewFile(".tin");
            Assert.Equal(-1, tin.writeTin(name, ref noForm));
            var back = Read(name);
            Assert.Equal(Triangles(tin), Triangles(back));
            // The edge lists are not sorted, so the TIN that was read must also keep the edges in
            // their order.
            Assert.Equal(Edges(tin, "Flush (2)").Select(e => string.Join(",", e)), Edges(back, "Flush (2)").Select(e => string.Join(",", e)));
            // Written again, the TIN read is the same dataset, frame and data area included.
            string again = NewFile(".tin");
            Assert.Equal(-1, Read(name).writeTin(again, ref noForm));
            Assert.Equal(File.ReadAllText(name), File.ReadAllText(again));
        }

        [Fact]
        public void ModifyTinAddsThePointsAsIfTheTinWereBuiltWithThem()
        {
            var first = Diamond(20, 2);
            // Points inside the diamond and in its corners, outside the TIN's data area.
            var more = Diamond(10, 3).Skip(4).Concat(new (double, double, float)[] { (1, 1, 3), (9, 9, 27), (1, 9, 19) }).ToList();
            string name = NewFile(".tin");
            // Built, written and read back, so ModifyTin works on a TIN that went through the host
            // format.
            Assert.Equal(-1, Build(PointFile(first)).writeTin(name, ref noForm));
            var tin = Read(name);
            Assert.Equal(-1, tin.ModifyTin(PointFile(more), 0.001, ref noForm));
            Assert.Equal(-1, tin.UpdateAVs());
            // The three corner points lie on the plane, (1,1)→3, (9,9)→27 and (1,9)→19, so one
            // build from all the points is the reference.
            Assert.Equal(Triangles(Build(PointFile(first.Concat(more)))), Triangles(tin));
        }

        [Fact]
        public void ABreaklineBecomesEdgesOnTheSurfaceAndItsNodesAloneAddNoEdge()
        {
            // Two segments: (2,5)→(5,6.5) and (5,6.5)→(8,5.5).
            string line = LineFile(2, 5, 5, 6.5, 8, 5.5);
            var tin = Build(PointFile(Diamond(30, 4)));
            Assert.Equal(-1, tin.ModifyTin2(line, 0.001, "Point", "Edge", ref noForm));
            Assert.Equal(-1, tin.UpdateAVs());
            var edges = Edges(tin, "Flush (2)");
            // The edges run along the line, at the surface's height, and cover it.
            Assert.All(edges, e => Assert.Equal(e[0] + 2 * e[1], e[2], 3));
            Assert.All(edges, e => Assert.Equal(e[3] + 2 * e[4], e[5], 3));
            double len = edges.Sum(e => Math.Sqrt((e[3] - e[0]) * (e[3] - e[0]) + (e[4] - e[1]) * (e[4] - e[1])));
            // The segment lengths are √(3²+1.5²) ≈ 3.354 and √(3²+1²) ≈ 3.162, so the edges must
            // add up to ≈ 6.516.
            Assert.Equal(Math.Sqrt(9 + 2.25) + Math.Sqrt(9 + 1), len, 9);

            var nodesOnly = Build(PointFile(Diamond(30, 4)));
            // With "Node", ModifyTin3 adds only the line's vertices, so "Flush (2)" gives no
            // records.
            Assert.Equal(-1, nodesOnly.ModifyTin3(line, 0.001, "Point", "Node", ref noForm));
            Assert.Equal(-1, nodesOnly.UpdateAVs());
            Assert.Empty(Edges(nodesOnly, "Flush (2)"));
            // The vertices' heights on the plane are 12, 18 and 19, so the result must equal a
            // build with them as plain points.
            Assert.Equal(Triangles(Build(PointFile(Diamond(30, 4).Concat(new (double, double, float)[] { (2, 5, 12), (5, 6.5f, 18), (8, 5.5f, 19) })))),
                Triangles(nodesOnly));
        }

        [Fact]
        public void MissingInputsGiveTheErrorCodes()
        {
            var tin = new clsTin();
            Assert.False(tin.ReadESRITin(NewFile(".tin"), ref noForm));
            tin = Build(PointFile(Diamond(5, 5)));
            // NewFile only makes a name, so these inputs do not exist; 1000099 is expected for
            // each.
            Assert.Equal(1000099, tin.ModifyTin(NewFile(".bin"), 0.001, ref noForm));
            Assert.Equal(1000099, tin.ModifyTin2(NewFile(".seg"), 0.001, "Point", "Edge", ref noForm));
            Assert.Equal(1000099, tin.writeTin(Path.Combine(dir, "no-such-folder", "a.tin"), ref noForm));
        }
    }
}
