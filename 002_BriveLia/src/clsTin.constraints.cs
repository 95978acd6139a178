using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace SelleNex
{
    /// TINs whose arcs are constraint edges: the builds from a segment file.
    public partial class clsTin
    {
        #region "  CreateTin2 / CreateTin (5 arguments) / CreateTin3 - TINs with constraint edges  "

        /// <summary>
        /// Builds a TIN from the arcs of a segment file (the records clsTopology.createTopology
        /// reads: Int32 id, Int32 count, then per point Double x, Double y and Int16 type). Every
        /// vertex is inserted and every arc segment becomes an edge of the TIN, marked EdgeHull on
        /// the half-edge whose triangle lies to the right of the arc (the inside of a clockwise
        /// ring, as the host stores polygon rings). The mode strings (what the file holds, how its
        /// arcs are used) are not read: all three builds insert the arcs as edges. Returns -1 on
        /// success, 1000001 on cancel, 1000099 on error.
        /// </summary>
        public int CreateTin2(string binFileName, double dFuzzy, string sType, string sBreak, ref frmRun frmProg)
        {
            return createArcTin(binFileName, dFuzzy, ref frmProg);
        }

        public int CreateTin(string binFileName, double dTol, string sType, string sBreak, ref frmRun frmProg)
        {
            return createArcTin(binFileName, dTol, ref frmProg);
        }

        public int CreateTin3(string binFileName, double dFuzzy, string sType, string breakType, ref frmRun frmProg)
        {
            return createArcTin(binFileName, dFuzzy, ref frmProg);
        }

        private int createArcTin(string binFileName, double dFuzzy, ref frmRun frmProg)
        {
            try
            {
                // the arcs, with the points clsTopology drops ((0,0) separators, type -1) left out
                var arcs = new List<List<clsPoint>>();
                using (var br = new BinaryReader(File.Open(binFileName, FileMode.Open, FileAccess.Read)))
                {
                    long len = br.BaseStream.Length;
                    while (br.BaseStream.Position < len)
                    {
                        br.ReadInt32();
                        int n = br.ReadInt32();
                        var arc = new List<clsPoint>();
                        for (int i = 0; i < n; i++)
                        {
                            double x = br.ReadDouble();
                            double y = br.ReadDouble();
                            short pType = br.ReadInt16();
                            if (x != 0.0 && y != 0.0 && pType != -1)
                                arc.Add(new clsPoint(x, y, 0f));
                        }
                        if (arc.Count > 0)
                            arcs.Add(arc);
                    }
                }
                if (arcs.Count == 0)
                    return 1000099;

                double xMin = double.MaxValue, yMin = double.MaxValue, xMax = double.MinValue, yMax = double.MinValue;
                foreach (var arc in arcs)
                    foreach (var p in arc)
                    {
                        xMin = Math.Min(xMin, p.x); yMin = Math.Min(yMin, p.y);
                        xMax = Math.Max(xMax, p.x); yMax = Math.Max(yMax, p.y);
                    }
                CleanUp();
                buildFrame(xMin, yMin, xMax, yMax);
                _dFuzzy = dFuzzy;

                if (frmProg != null)
                {
                    frmProg.initStep("Building the TIN from arcs", "", 1, 2, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // insert the vertices, keeping each arc as vertex ids
                var arcIds = new List<List<int>>();
                var idOf = new Dictionary<clsVertex, int>();
                foreach (var arc in arcs)
                {
                    var ids = new List<int>();
                    foreach (var p in arc)
                    {
                        clsVertex v = modifyTriangleNetwork(p.x, p.y, p.z);
                        if (v == null)
                            continue;
                        if (!idOf.TryGetValue(v, out int id))
                            idOf.Add(v, id = _vList.Count);
                        if (ids.Count == 0 || ids[ids.Count - 1] != id)
                            ids.Add(id);
                    }
                    arcIds.Add(ids);
                }
                _dnodes = _vList.Count - _initNum;

                if (frmProg != null)
                {
                    if (frmProg.cancelPressed)
                        return 1000001;
                    frmProg.updateProgress("Inserting the arcs as edges", "", 2);
                }

                // recover each segment as an edge and mark it
                foreach (var ids in arcIds)
                    for (int i = 0; i < ids.Count - 1; i++)
                        recoverSegment(ids[i], ids[i + 1], 0);

                foreach (var t in _tList)
                    t.inDA = isDataTriangle(t) ? 1 : 0;
                if (frmProg != null)
                    frmProg.Hide();
                return -1;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("CreateTin2 failed with message: " + ex.Message + tCommon.ET_GetVerString(), "CreateTin2", false);
                return 1000099;
            }
        }

        /// <summary>
        /// Makes the segment from vertex ia to vertex ib an edge of the TIN, by flipping the edges
        /// that cross it (a vertex lying on it splits it in two), and marks it EdgeHull on the side
        /// to its right. False when it crosses another constraint edge.
        /// </summary>
        private bool recoverSegment(int ia, int ib, int depth)
        {
            if (ia == ib)
                return true;
            clsVertex a = _vList[ia - 1], b = _vList[ib - 1];
            clsHEdge hab = findHEdge(ia, ib);
            if (hab != null)
                return markSegment(a, b, hab);
            double abx = b.x - a.x, aby = b.y - a.y, ab2 = abx * abx + aby * aby;
            for (int k = _initNum; k < _vList.Count; k++)
            {
                if (k == ia - 1 || k == ib - 1)
                    continue;
                clsVertex c = _vList[k];
                double acx = c.x - a.x, acy = c.y - a.y, dot = acx * abx + acy * aby;
                if (Math.Abs(abx * acy - aby * acx) <= 1e-9 * ab2 && dot > 0 && dot < ab2)
                    return depth < 64 && recoverSegment(ia, k + 1, depth + 1) & recoverSegment(k + 1, ib, depth + 1);
            }

            var queue = new Queue<clsHEdge>();
            var seen = new HashSet<clsHEdge>();
            foreach (var t in _tList)
            {
                clsHEdge h = t.he;
                for (int s = 0; s < 3; s++, h = h.nextHE)
                    if (h.twinHE != null && !seen.Contains(h.twinHE) && crosses(h.twinHE.v2, h.v2, ia, ib))
                    {
                        seen.Add(h);
                        queue.Enqueue(h);
                    }
            }
            int guard = 10 * queue.Count + 100;
            while (queue.Count > 0 && guard-- > 0)
            {
                clsHEdge e = queue.Dequeue();
                if (e.edgeType != 0 || e.twinHE.edgeType != 0)
                    return false;
                int p = e.nextHE.v2, q = e.twinHE.nextHE.v2;
                if (crosses(e.twinHE.v2, e.v2, p, q))
                {
                    flipEdge(e);
                    if (crosses(p, q, ia, ib))
                        queue.Enqueue(e);
                }
                else
                    queue.Enqueue(e);
            }

            hab = findHEdge(ia, ib);
            return hab != null && markSegment(a, b, hab);
        }

        // Marks the edge from a to b (hab runs from a to b) EdgeHull on the side to its right.
        private bool markSegment(clsVertex a, clsVertex b, clsHEdge hab)
        {
            if (orient(a, b, _vList[hab.nextHE.v2 - 1].x, _vList[hab.nextHE.v2 - 1].y) < 0 || hab.twinHE == null)
                hab.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
            else
                hab.twinHE.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
            return true;
        }

        /// <summary>True when the segments i-j and k-l (vertex ids) cross at a point inside both.</summary>
        private bool crosses(int i, int j, int k, int l)
        {
            clsVertex a = _vList[i - 1], b = _vList[j - 1], c = _vList[k - 1], d = _vList[l - 1];
            return orient(a, b, c.x, c.y) * orient(a, b, d.x, d.y) < 0 && orient(c, d, a.x, a.y) * orient(c, d, b.x, b.y) < 0;
        }

        /// <summary>Turns the diagonal h (and its twin) of the quad of its two triangles.</summary>
        private void flipEdge(clsHEdge h)
        {
            clsHEdge t = h.twinHE, a1 = h.nextHE, a2 = a1.nextHE, b1 = t.nextHE, b2 = b1.nextHE;
            clsTriangle ta = h.triangle, tb = t.triangle;
            int o = t.v2, d = h.v2;
            if (_vList[d - 1].he == h)
                _vList[d - 1].he = b2;
            if (_vList[o - 1].he == t)
                _vList[o - 1].he = a2;
            h.v2 = a1.v2;
            t.v2 = b1.v2;
            h.nextHE = a2; a2.nextHE = b1; b1.nextHE = h;
            t.nextHE = b2; b2.nextHE = a1; a1.nextHE = t;
            b1.triangle = ta; a1.triangle = tb;
            ta.he = h; tb.he = t;
        }

        /// <summary>The half-edge from vertex ia to vertex ib, or null.</summary>
        private clsHEdge findHEdge(int ia, int ib)
        {
            clsHEdge h0 = _vList[ib - 1].he, h = h0;
            while (h != null)
            {
                if (h.v2 == ib && h.nextHE.nextHE.v2 == ia)
                    return h;
                h = h.nextHE.twinHE;
                if (h == h0)
                    break;
            }
            foreach (var t in _tList)
            {
                h = t.he;
                for (int s = 0; s < 3; s++, h = h.nextHE)
                    if (h.v2 == ib && h.nextHE.nextHE.v2 == ia)
                        return h;
            }
            return null;
        }

        /// <summary>A triangle of the data area: none of its vertices belongs to the frame.</summary>
        private bool isDataTriangle(clsTriangle t)
        {
            return t.he.v2 > _initNum && t.he.nextHE.v2 > _initNum && t.he.nextHE.nextHE.v2 > _initNum;
        }

        #endregion
    }
}
