// clsTin's lists and the build: the point file read, the frame, the point location, the edge split
// and the Delaunay test that the insertion in clsTin_ops calls, the interpolations, and the
// PolygonZ triangle writer.
global using BriveLia;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace SelleNex
{
    public partial class clsTin
    {
        // All vertices; half-edges hold 1-based ids, so id k is _vList[k - 1]. Ids 1 to 4 are the
        // outer frame (its edges are the hull, without twins), 5 to 8 the inner frame, data from 9.
        private List<clsVertex> _vList = new List<clsVertex>();
        private List<clsTriangle> _tList = new List<clsTriangle>();
        private List<clsTriangle> tList => _tList;
        // Number of data vertices, the progress range of wNodes.
        private int _dnodes;
        // The height of the frame vertices: no data, never written.
        private readonly float _zNAN = float.MinValue;
        private readonly double _dZero = 0.0;
        // Vertices with an id up to this one are the frame.
        private int _initNum = 8;
        // Where the next point search starts.
        private clsTriangle _lastTriangle;
        // A point this close to a data vertex is that vertex; _dTol is the on-an-edge distance.
        private double _dFuzzy;
        private double _dTol;

        /// <summary>
        /// Builds the Delaunay TIN of the points in binFileName (a 40-byte header: double Xmin, Ymin,
        /// single Zmin, double Xmax, Ymax, single Zmax; then double x, y, single z records). A point
        /// within dFuzzy of a vertex adds nothing. Data triangles get inDA 1, frame triangles 0.
        /// Returns -1, or 1000001 when cancelled, 1000099 on an error.
        /// </summary>
        public int CreateTin(string binFileName, double dFuzzy, ref frmRun frmProg)
        {
            string section = "CreateTin";
            try
            {
                CleanUp();
                var pts = new List<clsPoint>();
                double x0, y0, x1, y1;
                using (var bIn = new BinaryReader(File.OpenRead(binFileName)))
                {
                    x0 = bIn.ReadDouble(); y0 = bIn.ReadDouble(); bIn.ReadSingle();
                    x1 = bIn.ReadDouble(); y1 = bIn.ReadDouble(); bIn.ReadSingle();
                    long n = (bIn.BaseStream.Length - 40) / 20;
                    for (long i = 0; i < n; i++)
                    {
                        var p = new clsPoint(bIn.ReadDouble(), bIn.ReadDouble(), bIn.ReadSingle());
                        x0 = Math.Min(x0, p.x); y0 = Math.Min(y0, p.y); x1 = Math.Max(x1, p.x); y1 = Math.Max(y1, p.y);
                        pts.Add(p);
                    }
                }

                int count = pts.Count, max = 0, step = 1;
                tCommon.ComputeDecimalScale(ref count, ref max, ref step);
                if (frmProg != null)
                {
                    frmProg.initStep("Building the TIN", "", 0, max, step);
                    Application.DoEvents();
                }

                buildFrame(x0, y0, x1, y1);
                _dFuzzy = dFuzzy;
                for (int i = 0; i < pts.Count; i++)
                {
                    if (frmProg != null && i % step == 0)
                    {
                        if (frmProg.cancelPressed)
                        {
                            tCommon.ET_WriteLogEntry("CreateTin - user stopped processing", section, false);
                            return 1000001;
                        }
                        frmProg.updateProgress("", "", i);
                    }
                    modifyTriangleNetwork(pts[i].x, pts[i].y, pts[i].z);
                }

                foreach (clsTriangle t in _tList)
                    t.inDA = t.he.v2 > _initNum & t.he.nextHE.v2 > _initNum & t.he.nextHE.nextHE.v2 > _initNum ? 1 : 0;
                _dnodes = _vList.Count - _initNum;
                if (frmProg != null) frmProg.Hide();
                return -1;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("Error in CreateTin: " + ex.Message + tCommon.ET_GetVerString(), section, false);
                return 1000099;
            }
        }

        /// <summary>
        /// Writes each data triangle as a polygon record with z: int 5 (the points that follow),
        /// its three corners as double x, double y, single z, then two (0, 0, 0) points that end
        /// the part and the polygon. Returns minus the number of triangles, 1000001 when
        /// cancelled, 1000099 on an error.
        /// </summary>
        public int WriteTIN2ZT(string outFileName, ref frmRun frmProg)
        {
            string section = "WriteTIN2ZT";
            try
            {
                int count = _tList.Count, max = 0, step = 1, n = 0;
                tCommon.ComputeDecimalScale(ref count, ref max, ref step);
                if (frmProg != null) frmProg.initStep("Writing the triangles", "", 0, max, step);
                using (var bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create)))
                {
                    for (int i = 0; i < _tList.Count; i++)
                    {
                        if (frmProg != null && i % step == 0)
                        {
                            if (frmProg.cancelPressed)
                            {
                                tCommon.ET_WriteLogEntry("WriteTIN2ZT - user stopped processing", section, false);
                                return 1000001;
                            }
                            frmProg.updateProgress("", "", i);
                        }
                        if (_tList[i].inDA == 0) continue;
                        bOut.Write(5);
                        clsHEdge h = _tList[i].he;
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
                if (frmProg != null) frmProg.Hide();
                return -n;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("Error in WriteTIN2ZT: " + ex.Message + tCommon.ET_GetVerString(), section, false);
                return 1000099;
            }
        }

        /// <summary>Releases the vertices and triangles; the TIN is empty afterwards.</summary>
        public bool CleanUp()
        {
            _vList.Clear();
            _tList.Clear();
            _lastTriangle = null;
            _dnodes = 0;
            return true;
        }

        public bool ReleaseData() => CleanUp();

        /// <summary>
        /// The eight frame vertices (z = _zNAN) on two rectangles around the extent, and the ten
        /// counter-clockwise triangles between them; the outer rectangle's edges have no twin.
        /// </summary>
        private void buildFrame(double x0, double y0, double x1, double y1)
        {
            double d = Math.Max(x1 - x0, y1 - y0);
            if (!(d > 0)) d = Math.Max(1.0, Math.Max(Math.Abs(x0), Math.Abs(y0)) * 1e-6);
            _dTol = d * 1e-9;
            foreach (double o in new[] { 3 * d, d })
            {
                _vList.Add(new clsVertex(x0 - o, y0 - o, _zNAN));
                _vList.Add(new clsVertex(x1 + o, y0 - o, _zNAN));
                _vList.Add(new clsVertex(x1 + o, y1 + o, _zNAN));
                _vList.Add(new clsVertex(x0 - o, y1 + o, _zNAN));
            }
            int[,] tri = { { 1, 2, 6 }, { 1, 6, 5 }, { 2, 3, 7 }, { 2, 7, 6 }, { 3, 4, 8 }, { 3, 8, 7 }, { 4, 1, 5 }, { 4, 5, 8 }, { 5, 6, 7 }, { 5, 7, 8 } };
            var edges = new Dictionary<int, clsHEdge>();
            for (int r = 0; r < 10; r++)
            {
                var t = new clsTriangle();
                _tList.Add(t);
                var h = new clsHEdge[3];
                for (int k = 0; k < 3; k++)
                {
                    int from = tri[r, k], to = tri[r, (k + 1) % 3];
                    h[k] = new clsHEdge(from, to) { triangle = t };
                    edges[from * 16 + to] = h[k];
                    _vList[to - 1].he = h[k];
                }
                h[0].nextHE = h[1]; h[1].nextHE = h[2]; h[2].nextHE = h[0];
                t.he = h[0];
            }
            foreach (var kv in edges)
                kv.Value.twinHE = edges.TryGetValue(kv.Key % 16 * 16 + kv.Key / 16, out clsHEdge tw) ? tw : null;
            for (int v = 1; v <= 4; v++)
                _vList[v - 1].he = edges[(v == 1 ? 4 : v - 1) * 16 + v];
            _lastTriangle = _tList[8];
        }

        // Twice the signed area of (a, b, p): positive when p is left of a to b.
        private static double orient(clsPoint a, clsPoint b, double px, double py) =>
            (b.x - a.x) * (py - a.y) - (b.y - a.y) * (px - a.x);

        /// <summary>
        /// Locates (x, y), walking from _lastTriangle: the data vertex it lies within _dFuzzy of,
        /// else the half-edge it lies on, else the triangle that holds it; null outside the hull.
        /// </summary>
        private object getTriangleEnclosing(double x, double y)
        {
            clsTriangle t = _lastTriangle ?? (_tList.Count > 0 ? _tList[0] : null);
            int steps = 0;
            while (t != null)
            {
                clsHEdge h = t.he, cross = null;
                for (int k = 0; k < 3 && cross == null; k++, h = h.nextHE)
                {
                    clsVertex a = _vList[h.nextHE.nextHE.v2 - 1], b = _vList[h.v2 - 1];
                    if (orient(a, b, x, y) < -_dTol * Math.Sqrt((b.x - a.x) * (b.x - a.x) + (b.y - a.y) * (b.y - a.y))) cross = h;
                }
                if (cross == null) break;
                if (cross.twinHE == null) return null;
                t = cross.twinHE.triangle;
                // A walk that does not end is left for a search of every triangle.
                if (++steps > _tList.Count + 10)
                {
                    t = _tList.Find(q => orient(_vList[q.he.nextHE.nextHE.v2 - 1], _vList[q.he.v2 - 1], x, y) >= 0
                        & orient(_vList[q.he.v2 - 1], _vList[q.he.nextHE.v2 - 1], x, y) >= 0
                        & orient(_vList[q.he.nextHE.v2 - 1], _vList[q.he.nextHE.nextHE.v2 - 1], x, y) >= 0);
                    break;
                }
            }
            if (t == null) return null;

            // The corners of t and those across its edges, data vertices only.
            clsHEdge e = t.he;
            for (int k = 0; k < 3; k++, e = e.nextHE)
            {
                foreach (int id in new[] { e.v2, e.twinHE?.nextHE.v2 ?? 0 })
                {
                    if (id <= _initNum) continue;
                    clsVertex v = _vList[id - 1];
                    double dist = Math.Sqrt((v.x - x) * (v.x - x) + (v.y - y) * (v.y - y));
                    if (dist <= _dFuzzy | dist <= _dTol) return v;
                }
            }
            for (int k = 0; k < 3; k++, e = e.nextHE)
            {
                clsVertex a = _vList[e.nextHE.nextHE.v2 - 1], b = _vList[e.v2 - 1];
                if (Math.Abs(orient(a, b, x, y)) <= _dTol * Math.Sqrt((b.x - a.x) * (b.x - a.x) + (b.y - a.y) * (b.y - a.y)) && e.twinHE != null)
                    return e;
            }
            return t;
        }

        /// <summary>
        /// Inserts p on the edge of h0 (A to B, triangles A-B-C and B-A-D): the two triangles become
        /// four around the new vertex, which is last in _vList; then the edges facing it are
        /// flipped until the triangles around it pass the Delaunay test.
        /// </summary>
        private bool splitAnEdge(clsPoint p, ref clsHEdge h0)
        {
            clsHEdge t0 = h0.twinHE;
            if (t0 == null) return false;
            clsTriangle t1 = h0.triangle, t2 = t0.triangle, t3 = new clsTriangle(), t4 = new clsTriangle();
            _vList.Add(new clsVertex(p.x, p.y, p.z));
            int vN = _vList.Count, a = t0.v2, b = h0.v2, c = h0.nextHE.v2, d = t0.nextHE.v2;
            _tList.Add(t3);
            _tList.Add(t4);
            clsHEdge hBC = h0.nextHE, hCA = hBC.nextHE, hAD = t0.nextHE, hDB = hAD.nextHE;
            clsHEdge e1 = new clsHEdge(vN, c), e1t = new clsHEdge(c, vN), e2 = new clsHEdge(vN, d), e2t = new clsHEdge(d, vN);
            clsHEdge f1 = new clsHEdge(vN, b) { edgeType = h0.edgeType, index = h0.index };
            clsHEdge f2 = new clsHEdge(vN, a) { edgeType = t0.edgeType, index = t0.index };
            // A-P-C and P-B-C
            h0.v2 = vN; h0.nextHE = e1; e1.nextHE = hCA; e1.triangle = t1; t1.he = h0;
            f1.nextHE = hBC; hBC.nextHE = e1t; e1t.nextHE = f1; f1.triangle = hBC.triangle = e1t.triangle = t3; t3.he = f1;
            // B-P-D and P-A-D
            t0.v2 = vN; t0.nextHE = e2; e2.nextHE = hDB; e2.triangle = t2; t2.he = t0;
            f2.nextHE = hAD; hAD.nextHE = e2t; e2t.nextHE = f2; f2.triangle = hAD.triangle = e2t.triangle = t4; t4.he = f2;
            h0.twinHE = f2; f2.twinHE = h0; t0.twinHE = f1; f1.twinHE = t0;
            e1.twinHE = e1t; e1t.twinHE = e1; e2.twinHE = e2t; e2t.twinHE = e2;
            t3.inDA = t1.inDA;
            t4.inDA = t2.inDA;
            if (_vList[b - 1].he == h0) _vList[b - 1].he = f1;
            if (_vList[a - 1].he == t0) _vList[a - 1].he = f2;
            _vList[vN - 1].he = h0;
            _lastTriangle = t3;
            legalize(hCA); legalize(hBC); legalize(hDB); legalize(hAD);
            return true;
        }

        // Flips h (the edge facing a new vertex) when the vertex across it is inside the circle of
        // h's triangle, then checks the two edges that face the new vertex after the flip.
        private void legalize(clsHEdge h)
        {
            clsHEdge t = h.twinHE;
            if (t == null || h.edgeType != 0 || t.edgeType != 0 || h.index != 0 || t.index != 0) return;
            int iM = t.v2, iA = h.v2, iN = h.nextHE.v2, iB = t.nextHE.v2;
            clsVertex m = _vList[iM - 1], a = _vList[iA - 1], n = _vList[iN - 1], b = _vList[iB - 1];
            if (convexity_criterion(ref m, ref a, ref n, ref b) >= 0) return;
            clsHEdge c41 = h.nextHE, c42 = c41.nextHE, c13 = t.nextHE, c23 = c13.nextHE;
            if (a.he == h) a.he = c23;
            if (m.he == t) m.he = c42;
            h.v2 = iN; h.nextHE = c42; c42.nextHE = c13; c13.nextHE = h; c13.triangle = h.triangle; h.triangle.he = h;
            t.v2 = iB; t.nextHE = c23; c23.nextHE = c41; c41.nextHE = t; c41.triangle = t.triangle; t.triangle.he = c41;
            legalize(c13);
            legalize(c23);
        }

        /// <summary>
        /// The Delaunay test of the quad (m, a, n, b) whose diagonal is m-a: negative when b lies
        /// inside the circle through m, a and n (the diagonal is to be flipped), else zero or
        /// positive. The vertices are not changed.
        /// </summary>
        private double convexity_criterion(ref clsVertex m, ref clsVertex a, ref clsVertex n, ref clsVertex b)
        {
            double adx = m.x - b.x, ady = m.y - b.y, bdx = a.x - b.x, bdy = a.y - b.y, cdx = n.x - b.x, cdy = n.y - b.y;
            double t1 = (adx * adx + ady * ady) * (bdx * cdy - cdx * bdy);
            double t2 = (bdx * bdx + bdy * bdy) * (cdx * ady - adx * cdy);
            double t3 = (cdx * cdx + cdy * cdy) * (adx * bdy - bdx * ady);
            double det = (t1 + t2 + t3) * Math.Sign(orient(m, a, n.x, n.y));
            // Co-circular within rounding counts as no flip.
            return det > 1e-12 * (Math.Abs(t1) + Math.Abs(t2) + Math.Abs(t3)) ? -det : 0;
        }

        // A half-edge of a data triangle whose twin lies outside the data: it ends on the outline.
        private clsHEdge outlineEdge()
        {
            foreach (clsTriangle t in _tList)
            {
                clsHEdge h = t.he;
                for (int k = 0; k < 3; k++, h = h.nextHE)
                    if (t.inDA > 0 && h.twinHE != null && h.twinHE.triangle.inDA == 0) return h;
            }
            return null;
        }

        // Length of the edge, for the hull test.

        /// <summary>The height at (x, y) on the plane of triangle t.</summary>
        private float tinInterpolation(ref clsTriangle t, double x, double y)
        {
            clsVertex a = _vList[t.he.nextHE.nextHE.v2 - 1], b = _vList[t.he.v2 - 1], c = _vList[t.he.nextHE.v2 - 1];
            double area = orient(a, b, c.x, c.y);
            double wa = orient(b, c, x, y) / area, wb = orient(c, a, x, y) / area;
            return (float)(wa * a.z + wb * b.z + (1 - wa - wb) * c.z);
        }

        /// <summary>The height at (x, y) along edge h, from its start to its end.</summary>
        private float edgeInterpolation(ref clsHEdge h, double x, double y)
        {
            clsVertex a = _vList[h.nextHE.nextHE.v2 - 1], b = _vList[h.v2 - 1];
            double len2 = (b.x - a.x) * (b.x - a.x) + (b.y - a.y) * (b.y - a.y);
            double s = len2 > 0 ? Math.Max(0, Math.Min(1, ((x - a.x) * (b.x - a.x) + (y - a.y) * (b.y - a.y)) / len2)) : 0;
            return (float)(a.z + s * (b.z - a.z));
        }

        /// <summary>
        /// Where the segment from "from" to "to" crosses theEdge (past "from"), with the edge's
        /// height there; null when it does not. When it crosses at an end of the edge, v0 is
        /// that vertex, else v0 is null.
        /// </summary>
        private clsPoint getIntersectingEdge(clsPoint from, clsPoint to, ref clsHEdge theEdge, ref clsVertex v0)
        {
            clsVertex a = _vList[theEdge.nextHE.nextHE.v2 - 1], b = _vList[theEdge.v2 - 1];
            double rx = to.x - from.x, ry = to.y - from.y, sx = b.x - a.x, sy = b.y - a.y;
            double denom = rx * sy - ry * sx;
            if (denom == 0) return null;
            double qx = a.x - from.x, qy = a.y - from.y;
            double t = (qx * sy - qy * sx) / denom, u = (qx * ry - qy * rx) / denom;
            const double eps = 1e-9;
            if (t <= eps || t > 1 + eps || u < -eps || u > 1 + eps) return null;
            if (u <= eps) { v0 = a; return new clsPoint(a.x, a.y, a.z); }
            if (u >= 1 - eps) { v0 = b; return new clsPoint(b.x, b.y, b.z); }
            v0 = null;
            return new clsPoint(a.x + u * sx, a.y + u * sy, (float)(a.z + u * (b.z - a.z)));
        }
    }
}
