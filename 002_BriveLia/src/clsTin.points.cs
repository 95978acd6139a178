// The point tools' part of the TIN (PointGeometryTools): a TIN of a point feature class's points,
// the edge searches that join those points (along lines, to the closest point, up to a gap), the
// fixing of the edges found, and the weeding of points by weight.
using System;
using System.Collections.Generic;
using System.Linq;
using BriveLia;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace SelleNex
{
    public partial class clsTin
    {
        // The feature OID of each vertex made from a loaded point (the first point at that spot).
        private Dictionary<clsVertex, int> _vOID = new Dictionary<clsVertex, int>();
        // The edges of the list last given to UpdateEnvironment, by the vertices they meet.
        private Dictionary<int, List<clsHEdge>> _env;

        // A continuation may turn by 45 degrees at most to count as lying along a line.
        private const double _maxLinearTurnCos = 0.70710678118654757;

        #region "  LoadPoints - a TIN of a point feature class "

        /// <summary>
        /// Builds the TIN of the feature class's points; a point within dTol of one already in
        /// becomes that vertex. When sField names a field of the class, each vertex's z holds the
        /// feature's value of that field (its weight), else the point's Z. Returns minus the number
        /// of vertices made (negative on success), 0 when the class holds no point, 1000099 on error.
        /// </summary>
        public int LoadPoints(IFeatureClass pInFC, double dTol, string sField)
        {
            try
            {
                int iField = string.IsNullOrEmpty(sField) ? -1 : pInFC.FindField(sField);
                var points = new List<Tuple<clsPoint, int>>();
                IFeatureCursor cursor = pInFC.Search(null, false);
                IFeature feature;
                while ((feature = cursor.NextFeature()) != null)
                {
                    IPoint point = feature.Shape as IPoint;
                    if (point == null || point.IsEmpty) continue;
                    float z = double.IsNaN(point.Z) ? 0 : (float)point.Z;
                    if (iField >= 0)
                    {
                        object value = feature[iField];
                        z = value == null || value is DBNull ? 0 : Convert.ToSingle(value);
                    }
                    points.Add(Tuple.Create(new clsPoint(point.X, point.Y, z), feature.OID));
                }
                _dFuzzy = dTol;
                return -buildPointTin(points);
            }
            catch (Exception ex)
            {
                logPointError("LoadPoints", ex);
                return 1000099;
            }
        }

        /// <summary>
        /// (Re)builds the TIN from the points with their OIDs; gives the number of vertices made.
        /// </summary>
        private int buildPointTin(List<Tuple<clsPoint, int>> points)
        {
            CleanUp();
            _vOID = new Dictionary<clsVertex, int>();
            _env = null;
            if (points.Count == 0) return 0;
            buildFrame(points.Min(p => p.Item1.x), points.Min(p => p.Item1.y), points.Max(p => p.Item1.x), points.Max(p => p.Item1.y));
            foreach (var p in points)
            {
                clsVertex v = modifyTriangleNetwork(p.Item1.x, p.Item1.y, p.Item1.z);
                if (v != null && !_vOID.ContainsKey(v)) _vOID.Add(v, p.Item2);
            }
            foreach (clsTriangle t in _tList)
                t.inDA = t.he.v2 > _initNum & t.he.nextHE.v2 > _initNum & t.he.nextHE.nextHE.v2 > _initNum ? 1 : 0;
            _dnodes = _vList.Count - _initNum;
            return _vOID.Count;
        }

        #endregion

        #region "  Read access for the writers "

        /// <summary>The vertex with the given number (numbered from 1, as the half-edges do).</summary>
        public clsVertex Vertex(int id) => _vList[id - 1];

        /// <summary>The OID of the feature the vertex was made from; -1 for a vertex of no point.</summary>
        public int VertexOID(int id) => _vOID.TryGetValue(_vList[id - 1], out int oid) ? oid : -1;

        /// <summary>The numbers of the vertices made from the loaded points, in order.</summary>
        public List<int> PointVertices() =>
            Enumerable.Range(1, _vList.Count).Where(id => _vOID.ContainsKey(_vList[id - 1])).ToList();

        #endregion

        #region "  Edge searches "

        /// <summary>
        /// Edges joining points that lie along lines: the TIN's edges no longer than dMaxGap are
        /// taken shortest first, each point getting two at most, and an edge only where it goes on
        /// from the edge a point has already with a turn of 45 degrees or less. With bAvoidLoops no
        /// edge joins the two ends of one line. Null when no edge is found.
        /// </summary>
        public List<clsHEdge> FindLinearEdges(double dMaxGap, bool bAvoidLoops)
        {
            var taken = new Dictionary<int, List<int>>();
            var line = new Dictionary<int, int>();
            var result = new List<clsHEdge>();
            foreach (var e in pointEdges(dMaxGap))
            {
                int a = e.Item1, b = e.Item2;
                if (!goesOnStraight(taken, a, b) || !goesOnStraight(taken, b, a)) continue;
                if (bAvoidLoops && findRoot(line, a) == findRoot(line, b)) continue;
                line[findRoot(line, a)] = findRoot(line, b);
                addTo(taken, a, b);
                addTo(taken, b, a);
                result.Add(newEdge(a, b));
            }
            return result.Count > 0 ? result : null;
        }

        /// <summary>
        /// Each point's edge to its closest point, when that lies within dCutOff. Two points that
        /// are each other's closest share one edge, or get one each way with bAddDuplicates. Null
        /// when no edge is found.
        /// </summary>
        public List<clsHEdge> FindClosestPointEdges(double dCutOff, bool bAddDuplicates)
        {
            var closest = new Dictionary<int, int>();
            foreach (var n in pointNeighbours())
            {
                int best = -1;
                foreach (int w in n.Value)
                    if (best < 0 || pointDistance(n.Key, w) < pointDistance(n.Key, best)) best = w;
                if (best > 0 && pointDistance(n.Key, best) <= dCutOff) closest[n.Key] = best;
            }
            var result = new List<clsHEdge>();
            foreach (var c in closest)
            {
                bool mutual = closest.TryGetValue(c.Value, out int back) && back == c.Key;
                if (mutual && !bAddDuplicates && c.Value < c.Key) continue;
                result.Add(newEdge(c.Key, c.Value));
            }
            return result.Count > 0 ? result : null;
        }

        /// <summary>
        /// The TIN's edges between points that are no longer than dMaxGap, each once. Null when no
        /// edge is found.
        /// </summary>
        public List<clsHEdge> FindDensifyEdges(double dMaxGap)
        {
            var result = pointEdges(dMaxGap).Select(e => newEdge(e.Item1, e.Item2)).ToList();
            return result.Count > 0 ? result : null;
        }

        #endregion

        #region "  Edge fixing "

        /// <summary>
        /// Notes, for each vertex, the edges of the list that meet there: the environment that
        /// RemoveLoopEdges and FixEdges work in.
        /// </summary>
        public bool UpdateEnvironment(List<clsHEdge> oHEdges)
        {
            _env = new Dictionary<int, List<clsHEdge>>();
            foreach (var e in oHEdges)
            {
                addTo(_env, e.v2, e);
                addTo(_env, e.twinHE.v2, e);
            }
            return true;
        }

        /// <summary>
        /// Opens the loops: of the edges that close a loop, the longest goes (the list is walked
        /// shortest first and an edge between two points already joined is dropped), and so does
        /// any edge longer than dMaxGap. True when an edge was removed.
        /// </summary>
        public bool RemoveLoopEdges(List<clsHEdge> oHEdges, double dMaxGap)
        {
            var joined = new Dictionary<int, int>();
            var drop = new List<clsHEdge>();
            foreach (var e in oHEdges.OrderBy(e => e.edgeLength(ref _vList)).ToList())
            {
                int a = findRoot(joined, e.twinHE.v2), b = findRoot(joined, e.v2);
                if (a == b || e.edgeLength(ref _vList) > dMaxGap) drop.Add(e);
                else joined[a] = b;
            }
            foreach (var e in drop) removeEdge(oHEdges, e);
            return drop.Count > 0;
        }

        /// <summary>
        /// Drops, longest first, each edge that takes a short cut past a point joined to both its
        /// ends and lying within dTol of it. With bTryToFixIntersections, where three points are
        /// all joined to one another (as at a crossing), the longest of the three edges goes too.
        /// True when an edge was removed.
        /// </summary>
        public bool FixEdges(List<clsHEdge> oHEdges, double dTol, bool bTryToFixIntersections)
        {
            if (_env == null) UpdateEnvironment(oHEdges);
            int before = oHEdges.Count;
            foreach (var e in oHEdges.OrderByDescending(e => e.edgeLength(ref _vList)).ToList())
            {
                int a = e.twinHE.v2, b = e.v2;
                foreach (int c in joinedTo(a).Intersect(joinedTo(b)))
                {
                    bool shortCut = segmentDistance(c, a, b) <= dTol;
                    bool longestOfThree = bTryToFixIntersections
                        && pointDistance(a, b) >= pointDistance(a, c) && pointDistance(a, b) >= pointDistance(b, c);
                    if (shortCut || longestOfThree)
                    {
                        removeEdge(oHEdges, e);
                        break;
                    }
                }
            }
            return oHEdges.Count < before;
        }

        #endregion

        #region "  Weeding "

        /// <summary>
        /// Weeds the points by their weight (the z LoadPoints gave them): of two points closer than
        /// dLenTol the lighter goes, the closest pairs first, and with bAggressive one of two equal
        /// weights too (the later); a point stays when a point it joins within dMaxGap would be
        /// farther than dMaxGap from the one kept. Each of the iWeed passes (one at least)
        /// rebuilds the TIN from the points left, until a pass removes none. outFileName names the
        /// output in the log.
        /// </summary>
        public bool removeDataPointsByWeight(string outFileName, double dLenTol, double dMaxGap, int iWeed, bool bAggressive)
        {
            try
            {
                int removedTotal = 0;
                for (int pass = 0; pass < Math.Max(1, iWeed); pass++)
                {
                    var neighbours = pointNeighbours();
                    var removed = new HashSet<int>();
                    foreach (var e in pointEdges(dLenTol))
                    {
                        int a = e.Item1, b = e.Item2;
                        if (removed.Contains(a) || removed.Contains(b) || pointDistance(a, b) >= dLenTol) continue;
                        float wa = _vList[a - 1].z, wb = _vList[b - 1].z;
                        if (wa == wb && !bAggressive) continue;
                        int lose = wa < wb ? a : b, keep = lose == a ? b : a;
                        bool opensGap = neighbours[lose].Any(n => n != keep && !removed.Contains(n)
                            && pointDistance(lose, n) <= dMaxGap && pointDistance(keep, n) > dMaxGap);
                        if (!opensGap) removed.Add(lose);
                    }
                    if (removed.Count == 0) break;
                    removedTotal += removed.Count;
                    buildPointTin(PointVertices().Where(id => !removed.Contains(id))
                        .Select(id => Tuple.Create(new clsPoint(_vList[id - 1].x, _vList[id - 1].y, _vList[id - 1].z), VertexOID(id))).ToList());
                }
                tCommon.ET_WriteLogEntry("Weeding for " + outFileName + ": " + removedTotal + " points removed", "removeDataPointsByWeight", false);
                return true;
            }
            catch (Exception ex)
            {
                logPointError("removeDataPointsByWeight", ex);
                return false;
            }
        }

        #endregion

        #region "  Helpers "

        /// <summary>Each point vertex with the point vertices it shares a triangle edge with.</summary>
        private Dictionary<int, HashSet<int>> pointNeighbours()
        {
            var n = new Dictionary<int, HashSet<int>>();
            foreach (int id in PointVertices()) n[id] = new HashSet<int>();
            foreach (clsTriangle t in _tList)
            {
                clsHEdge h = t.he;
                for (int i = 0; i < 3; i++, h = h.nextHE)
                {
                    int a = h.v2, b = h.nextHE.v2;
                    if (n.ContainsKey(a) && n.ContainsKey(b)) { n[a].Add(b); n[b].Add(a); }
                }
            }
            return n;
        }

        /// <summary>The TIN's edges between point vertices no longer than maxLength, each once
        /// (lower number first), shortest first.</summary>
        private List<Tuple<int, int>> pointEdges(double maxLength) =>
            pointNeighbours().SelectMany(n => n.Value.Where(w => w > n.Key).Select(w => Tuple.Create(n.Key, w)))
                .Where(e => pointDistance(e.Item1, e.Item2) <= maxLength)
                .OrderBy(e => pointDistance(e.Item1, e.Item2)).ThenBy(e => e.Item1).ThenBy(e => e.Item2).ToList();

        private double pointDistance(int a, int b)
        {
            clsVertex va = _vList[a - 1], vb = _vList[b - 1];
            return Math.Sqrt((va.x - vb.x) * (va.x - vb.x) + (va.y - vb.y) * (va.y - vb.y));
        }

        /// <summary>The distance from point c to the segment a-b (to its nearer end where c lies
        /// beyond one).</summary>
        private double segmentDistance(int c, int a, int b)
        {
            clsVertex va = _vList[a - 1], vb = _vList[b - 1], vc = _vList[c - 1];
            double dx = vb.x - va.x, dy = vb.y - va.y, len2 = dx * dx + dy * dy;
            double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, ((vc.x - va.x) * dx + (vc.y - va.y) * dy) / len2));
            double px = va.x + t * dx - vc.x, py = va.y + t * dy - vc.y;
            return Math.Sqrt(px * px + py * py);
        }

        /// <summary>Whether the edge a-b may join a: a has fewer than two edges, and its one edge
        /// (if any) goes on to b turning by 45 degrees or less.</summary>
        private bool goesOnStraight(Dictionary<int, List<int>> taken, int a, int b)
        {
            if (!taken.TryGetValue(a, out List<int> at)) return true;
            if (at.Count >= 2) return false;
            clsVertex va = _vList[a - 1], vb = _vList[b - 1], vc = _vList[at[0] - 1];
            double ux = va.x - vc.x, uy = va.y - vc.y, wx = vb.x - va.x, wy = vb.y - va.y;
            return (ux * wx + uy * wy) >= _maxLinearTurnCos * Math.Sqrt((ux * ux + uy * uy) * (wx * wx + wy * wy));
        }

        /// <summary>The vertices joined to v by the environment's edges.</summary>
        private IEnumerable<int> joinedTo(int v) =>
            _env.TryGetValue(v, out List<clsHEdge> edges)
                ? edges.Select(e => e.v2 == v ? e.twinHE.v2 : e.v2).ToList()
                : new List<int>();

        private void removeEdge(List<clsHEdge> oHEdges, clsHEdge e)
        {
            oHEdges.Remove(e);
            if (_env == null) return;
            if (_env.TryGetValue(e.v2, out List<clsHEdge> l1)) l1.Remove(e);
            if (_env.TryGetValue(e.twinHE.v2, out List<clsHEdge> l2)) l2.Remove(e);
        }

        /// <summary>The half-edge from vertex a to vertex b, with its twin back.</summary>
        private static clsHEdge newEdge(int a, int b)
        {
            var e = new clsHEdge(a, b);
            e.twinHE = new clsHEdge(b, a) { twinHE = e };
            return e;
        }

        private static void addTo<T>(Dictionary<int, List<T>> d, int key, T item)
        {
            if (!d.TryGetValue(key, out List<T> l)) d[key] = l = new List<T>();
            l.Add(item);
        }

        /// <summary>The root of v's set (union-find through a parent map).</summary>
        private static int findRoot(Dictionary<int, int> parent, int v)
        {
            while (parent.TryGetValue(v, out int p) && p != v) v = p;
            return v;
        }

        private static void logPointError(string section, Exception ex)
        {
            tCommon.ET_WriteLogEntry("Unexpected error in " + section + ": " + ex.Message, section, false);
        }

        #endregion
    }
}
