using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace SelleNex
{
    /// The writers of regions of the TIN: clusters, Thiessen polygons, the polygons that the
    /// constraint edges enclose and the gaps between them. Each writes polygon records as
    /// wAggregatePolygons does: an Int32 count, then each ring's (x, y) doubles closed by (0,0),
    /// the outer ring first, and a last (0,0). Each returns the negated record count, 1000001 on
    /// cancel and 1000099 on error.
    public partial class clsTin
    {
        /// <summary>
        /// The outlines of the groups of points that TIN edges no longer than dDist join (the
        /// triangles whose three edges are that short), with their holes when bHoles is set.
        /// </summary>
        public int writeClusterPolygons(double dDist, string outFileName, bool bHoles, ref frmRun frmProg)
        {
            return writeRegions(outFileName, "writeClusterPolygons", ref frmProg,
                t => isDataTriangle(t) && t.he.edgeLength(ref _vList) <= dDist && t.he.nextHE.edgeLength(ref _vList) <= dDist
                    && t.he.nextHE.nextHE.edgeLength(ref _vList) <= dDist,
                h => true, (c, border) => true, bHoles);
        }

        /// <summary>The polygons that the constraint edges enclose, with their holes.</summary>
        public int writePolygons(string outFileName, ref frmRun frmProg)
        {
            return writeEnclosed(outFileName, "writePolygons", ref frmProg, false);
        }

        /// <summary>
        /// The gaps between the input polygons: the enclosed regions whose border is nowhere the
        /// inside (the EdgeHull side) of an input polygon's arc.
        /// </summary>
        public int cleanPolygonGaps(string outFileName, ref frmRun frmProg)
        {
            return writeEnclosed(outFileName, "cleanPolygonGaps", ref frmProg, true);
        }

        /// <summary>
        /// The triangles of the regions that the centre lines run through (the enclosed regions on
        /// the EdgeHull side of the arcs), each as a PolygonZ record like WriteTIN2ZT's: int 5, its
        /// corners as double x, double y, single z, then two (0, 0, 0) points. dMin and dMax bound
        /// the centre lines, not the triangles.
        /// </summary>
        public int createVoronoiPolygonZTins(string outFileName, double dMin, double dMax, ref frmRun frmProg)
        {
            try
            {
                int n = 0;
                using (var bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create)))
                {
                    foreach (var c in findRegions(t => true, h => h.edgeType == 0 && h.twinHE.edgeType == 0))
                    {
                        var border = regionBorder(c);
                        if (!c.All(isDataTriangle) || !border.Any(h => h.edgeType > 0))
                            continue;
                        foreach (var t in c)
                        {
                            bOut.Write(5);
                            clsHEdge h = t.he;
                            for (int k = 0; k < 3; k++, h = h.nextHE)
                            {
                                clsVertex v = _vList[h.v2 - 1];
                                bOut.Write(v.x); bOut.Write(v.y); bOut.Write(v.z);
                            }
                            for (int k = 0; k < 2; k++)
                            {
                                bOut.Write(_dZero); bOut.Write(_dZero); bOut.Write((float)_dZero);
                            }
                            n++;
                        }
                    }
                }
                return -n;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("createVoronoiPolygonZTins failed with message: " + ex.Message + tCommon.ET_GetVerString(), "createVoronoiPolygonZTins", false);
                return 1000099;
            }
        }

        private int writeEnclosed(string outFileName, string sLoc, ref frmRun frmProg, bool bGaps)
        {
            // regions of all triangles that no constraint edge parts; the one with the frame is outside
            return writeRegions(outFileName, sLoc, ref frmProg, t => true,
                h => h.edgeType == 0 && h.twinHE.edgeType == 0,
                (c, border) => c.All(isDataTriangle) && !(bGaps && border.Any(h => h.edgeType > 0)), true);
        }

        /// <summary>
        /// Writes one polygon record per region: the triangles that inRegion takes, joined across
        /// the half-edges that pass lets through, kept when keep (given the region and its border
        /// half-edges) says so. Holes are written when bHoles is set.
        /// </summary>
        private int writeRegions(string outFileName, string sLoc, ref frmRun frmProg, Func<clsTriangle, bool> inRegion,
            Func<clsHEdge, bool> pass, Func<HashSet<clsTriangle>, List<clsHEdge>, bool> keep, bool bHoles)
        {
            try
            {
                if (frmProg != null)
                {
                    frmProg.initStep("Finding the regions", "", 1, 2, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }
                var regions = findRegions(inRegion, pass);
                if (frmProg != null)
                {
                    if (frmProg.cancelPressed)
                        return 1000001;
                    frmProg.updateProgress("Writing the regions", "", 2);
                }

                int nOut = 0;
                using (var bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create)))
                {
                    foreach (var c in regions)
                    {
                        var border = regionBorder(c);
                        if (!keep(c, border))
                            continue;
                        var rings = new List<List<clsPoint>>();
                        foreach (var ring in traceRings(c, border))
                        {
                            var pts = new List<clsPoint>();
                            foreach (var id in ring)
                                pts.Add(_vList[id - 1]);
                            rings.Add(pts);
                        }
                        rings.Sort((a, b) => Math.Abs(ringArea(b)).CompareTo(Math.Abs(ringArea(a))));
                        if (!bHoles)
                            rings.RemoveRange(1, rings.Count - 1);
                        writePolygonRecord(bOut, rings);
                        nOut++;
                    }
                }
                if (frmProg != null)
                    frmProg.Hide();
                return -nOut;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry(sLoc + " failed with message: " + ex.Message + tCommon.ET_GetVerString(), sLoc, false);
                return 1000099;
            }
        }

        /// <summary>The regions of the triangles that inRegion takes, joined across the half-edges that pass lets through.</summary>
        private List<HashSet<clsTriangle>> findRegions(Func<clsTriangle, bool> inRegion, Func<clsHEdge, bool> pass)
        {
            var regions = new List<HashSet<clsTriangle>>();
            var taken = new HashSet<clsTriangle>();
            foreach (var t0 in _tList)
            {
                if (taken.Contains(t0) || !inRegion(t0))
                    continue;
                var c = new HashSet<clsTriangle> { t0 };
                var queue = new Queue<clsTriangle>();
                queue.Enqueue(t0);
                taken.Add(t0);
                while (queue.Count > 0)
                {
                    clsHEdge h = queue.Dequeue().he;
                    for (int s = 0; s < 3; s++, h = h.nextHE)
                    {
                        if (h.twinHE == null || taken.Contains(h.twinHE.triangle) || !pass(h) || !inRegion(h.twinHE.triangle))
                            continue;
                        taken.Add(h.twinHE.triangle);
                        c.Add(h.twinHE.triangle);
                        queue.Enqueue(h.twinHE.triangle);
                    }
                }
                regions.Add(c);
            }
            return regions;
        }

        /// <summary>The half-edges of the region's triangles whose far side is not in the region.</summary>
        private static List<clsHEdge> regionBorder(HashSet<clsTriangle> c)
        {
            var border = new List<clsHEdge>();
            foreach (var t in c)
            {
                clsHEdge h = t.he;
                for (int s = 0; s < 3; s++, h = h.nextHE)
                    if (h.twinHE == null || !c.Contains(h.twinHE.triangle))
                        border.Add(h);
            }
            return border;
        }

        /// <summary>
        /// The rings (vertex ids) of a region's border: from each border half-edge, on to the next
        /// one that leaves its end vertex inside the region.
        /// </summary>
        private List<List<int>> traceRings(HashSet<clsTriangle> c, List<clsHEdge> border)
        {
            var isBorder = new HashSet<clsHEdge>(border);
            var used = new HashSet<clsHEdge>();
            var rings = new List<List<int>>();
            foreach (var b in border)
            {
                if (used.Contains(b))
                    continue;
                var ring = new List<int>();
                clsHEdge h = b;
                do
                {
                    used.Add(h);
                    ring.Add(h.v2);
                    clsHEdge g = h.nextHE;
                    while (!isBorder.Contains(g))
                        g = g.twinHE.nextHE;
                    h = g;
                } while (h != b && ring.Count <= border.Count);
                rings.Add(ring);
            }
            return rings;
        }

        private static double ringArea(List<clsPoint> ring)
        {
            double a = 0;
            for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
                a += (ring[j].x * ring[i].y - ring[i].x * ring[j].y) / 2;
            return a;
        }

        private void writePolygonRecord(BinaryWriter bOut, List<List<clsPoint>> rings)
        {
            int eC = 1;
            foreach (var r in rings)
                eC += r.Count + 1;
            bOut.Write(eC);
            foreach (var r in rings)
            {
                foreach (var p in r)
                {
                    bOut.Write(p.x);
                    bOut.Write(p.y);
                }
                bOut.Write(_dZero);
                bOut.Write(_dZero);
            }
            bOut.Write(_dZero);
            bOut.Write(_dZero);
        }

        /// <summary>
        /// One Thiessen polygon per data point, in the order of the points: the part of the plane
        /// nearer to it than to its TIN neighbours, cut where the points' convex hull, moved out
        /// by dBufferDist, ends.
        /// </summary>
        public int writeThiessen(string outFileName, double dBufferDist, ref frmRun frmProg)
        {
            try
            {
                var pts = new List<clsPoint>();
                for (int k = _initNum; k < _vList.Count; k++)
                    pts.Add(_vList[k]);
                if (pts.Count == 0)
                    return 1000099;
                if (frmProg != null)
                {
                    frmProg.initStep("Building Thiessen polygons", "", 0, pts.Count, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // the hull moved out by dBufferDist, cut from a box that holds it
                var hull = convexHull(pts);
                double xMin = double.MaxValue, yMin = double.MaxValue, xMax = double.MinValue, yMax = double.MinValue;
                foreach (var p in pts)
                {
                    xMin = Math.Min(xMin, p.x); yMin = Math.Min(yMin, p.y);
                    xMax = Math.Max(xMax, p.x); yMax = Math.Max(yMax, p.y);
                }
                double m = 2 * dBufferDist + 1;
                var clip = new List<clsPoint> { new clsPoint(xMin - m, yMin - m, 0f), new clsPoint(xMax + m, yMin - m, 0f),
                                                new clsPoint(xMax + m, yMax + m, 0f), new clsPoint(xMin - m, yMax + m, 0f) };
                for (int i = 0; i < hull.Count && hull.Count > 1; i++)
                {
                    clsPoint a = hull[i], b = hull[(i + 1) % hull.Count];
                    double nx = b.y - a.y, ny = a.x - b.x, len = Math.Sqrt(nx * nx + ny * ny);
                    // the outer side of a counter-clockwise hull is to the right of each edge
                    clip = clipHalfPlane(clip, nx, ny, (nx * a.x + ny * a.y) + dBufferDist * len);
                }

                int nOut = 0;
                using (var bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create)))
                {
                    for (int k = _initNum; k < _vList.Count; k++)
                    {
                        clsVertex v = _vList[k];
                        var cell = clip;
                        clsHEdge h0 = v.he, h = h0;
                        do
                        {
                            // h ends at v; its start is a neighbour
                            int nb = h.nextHE.nextHE.v2;
                            if (nb > _initNum)
                            {
                                clsVertex w = _vList[nb - 1];
                                double nx = w.x - v.x, ny = w.y - v.y;
                                cell = clipHalfPlane(cell, nx, ny, (nx * (v.x + w.x) + ny * (v.y + w.y)) / 2);
                            }
                            h = h.nextHE.twinHE;
                        } while (h != null && h != h0);
                        if (cell.Count < 3)
                            continue;
                        writePolygonRecord(bOut, new List<List<clsPoint>> { cell });
                        nOut++;
                        if (frmProg != null && nOut % 100 == 0)
                        {
                            if (frmProg.cancelPressed)
                                return 1000001;
                            frmProg.updateProgress("Building Thiessen polygons", "", nOut);
                        }
                    }
                }
                if (frmProg != null)
                    frmProg.Hide();
                return -nOut;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("writeThiessen failed with message: " + ex.Message + tCommon.ET_GetVerString(), "writeThiessen", false);
                return 1000099;
            }
        }

        /// <summary>The part of a convex polygon where nx * x + ny * y is at most c.</summary>
        private static List<clsPoint> clipHalfPlane(List<clsPoint> poly, double nx, double ny, double c)
        {
            var res = new List<clsPoint>();
            for (int i = 0; i < poly.Count; i++)
            {
                clsPoint a = poly[i], b = poly[(i + 1) % poly.Count];
                double da = nx * a.x + ny * a.y - c, db = nx * b.x + ny * b.y - c;
                if (da <= 0)
                    res.Add(a);
                if ((da < 0 && db > 0) || (da > 0 && db < 0))
                {
                    double u = da / (da - db);
                    res.Add(new clsPoint(a.x + u * (b.x - a.x), a.y + u * (b.y - a.y), 0f));
                }
            }
            return res;
        }

        /// <summary>The convex hull of the points, counter-clockwise (monotone chain).</summary>
        private static List<clsPoint> convexHull(List<clsPoint> pts)
        {
            var s = new List<clsPoint>(pts);
            s.Sort((a, b) => a.x != b.x ? a.x.CompareTo(b.x) : a.y.CompareTo(b.y));
            var hull = new List<clsPoint>();
            for (int pass = 0; pass < 2; pass++)
            {
                int start = hull.Count;
                foreach (var p in s)
                {
                    while (hull.Count >= start + 2 && orient(hull[hull.Count - 2], hull[hull.Count - 1], p.x, p.y) <= 0)
                        hull.RemoveAt(hull.Count - 1);
                    hull.Add(p);
                }
                hull.RemoveAt(hull.Count - 1);
                s.Reverse();
            }
            return hull;
        }
    }
}
