// clsTin and the host's TIN datasets: writing the TIN as one and reading one back, and modifying a
// TIN with more points or with breaklines.
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace SelleNex
{
    public partial class clsTin
    {
        /// <summary>
        /// Writes the TIN as the host's TIN dataset sOutName (replacing one of that name): every vertex
        /// as a node, in order, so the frame stays nodes 1 to 8; every triangle with the types of its
        /// edges and inDA as its data-area flag. Returns -1, 1000001 when cancelled, 1000099 on an error.
        /// </summary>
        public int writeTin(string sOutName, ref frmRun frmProg)
        {
            string section = "writeTin";
            try
            {
                int count = _tList.Count, max = 0, step = 1;
                tCommon.ComputeDecimalScale(ref count, ref max, ref step);
                if (frmProg != null)
                {
                    frmProg.initStep("Writing the TIN", "", 0, max, step);
                    Application.DoEvents();
                }
                ITinEdit tin = new TinClass();
                IEnvelope ext = new EnvelopeClass();
                for (int i = _initNum; i < _vList.Count; i++)
                {
                    clsVertex v = _vList[i];
                    if (i == _initNum) ext.PutCoords(v.x, v.y, v.x, v.y);
                    else ext.PutCoords(Math.Min(ext.XMin, v.x), Math.Min(ext.YMin, v.y), Math.Max(ext.XMax, v.x), Math.Max(ext.YMax, v.y));
                }
                tin.InitNew(ext);
                foreach (clsVertex v in _vList)
                    tin.AddPointZ(new PointClass { X = v.x, Y = v.y, Z = v.z }, 0);
                for (int i = 0; i < _tList.Count; i++)
                {
                    if (frmProg != null && i % step == 0)
                    {
                        if (frmProg.cancelPressed)
                        {
                            tCommon.ET_WriteLogEntry("writeTin - user stopped processing", section, false);
                            return 1000001;
                        }
                        frmProg.updateProgress("", "", i);
                    }
                    clsHEdge h = _tList[i].he;
                    int t = tin.AddTriangle(h.nextHE.nextHE.v2, h.v2, h.nextHE.v2, _tList[i].inDA != 0);
                    for (int k = 0; k < 3; k++, h = h.nextHE)
                        tin.SetEdgeType(3 * (t - 1) + k + 1, (esriTinEdgeType)h.edgeType);
                }
                object overwrite = true;
                tin.SaveAs(sOutName, ref overwrite);
                if (frmProg != null) frmProg.Hide();
                return -1;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("Error in writeTin: " + ex.Message + tCommon.ET_GetVerString(), section, false);
                return 1000099;
            }
        }

        /// <summary>
        /// Reads the host's TIN dataset sInTin, as writeTin writes it, into this TIN: its nodes become
        /// the vertices (nodes 1 to 8 the frame), its triangles the half-edges, twinned where two
        /// triangles share an edge. False when it cannot be read or the reading is cancelled.
        /// </summary>
        public bool ReadESRITin(string sInTin, ref frmRun frmProg)
        {
            string section = "ReadESRITin";
            try
            {
                CleanUp();
                ITin tin = new TinClass();
                tin.Init(sInTin);
                var adv = (ITinAdvanced)tin;
                int count = adv.TriangleCount, max = 0, step = 1;
                tCommon.ComputeDecimalScale(ref count, ref max, ref step);
                if (frmProg != null)
                {
                    frmProg.initStep("Reading the TIN", "", 0, max, step);
                    Application.DoEvents();
                }
                for (int i = 1; i <= adv.NodeCount; i++)
                {
                    ITinNode n = adv.GetNode(i);
                    _vList.Add(new clsVertex(n.X, n.Y, (float)n.Z));
                }
                var edges = new Dictionary<long, clsHEdge>();
                for (int i = 1; i <= adv.TriangleCount; i++)
                {
                    if (frmProg != null && i % step == 0)
                    {
                        if (frmProg.cancelPressed)
                        {
                            tCommon.ET_WriteLogEntry("ReadESRITin - user stopped processing", section, false);
                            CleanUp();
                            return false;
                        }
                        frmProg.updateProgress("", "", i);
                    }
                    ITinTriangle tt = adv.GetTriangle(i);
                    var t = new clsTriangle { inDA = tt.IsInsideDataArea ? 1 : 0 };
                    var h = new clsHEdge[3];
                    for (int k = 0; k < 3; k++)
                    {
                        int from = tt.get_Node(k).Index, to = tt.get_Node((k + 1) % 3).Index;
                        h[k] = new clsHEdge(from, to) { triangle = t, edgeType = (int)tt.get_Edge(k).Type };
                        edges[(long)from << 32 | (uint)to] = h[k];
                    }
                    h[0].nextHE = h[1]; h[1].nextHE = h[2]; h[2].nextHE = h[0];
                    t.he = h[0];
                    _tList.Add(t);
                }
                // Twins; a vertex keeps a half-edge that ends at it, on the hull the one without a twin.
                foreach (var kv in edges)
                {
                    clsHEdge h = kv.Value;
                    h.twinHE = edges.TryGetValue(kv.Key << 32 | kv.Key >> 32, out clsHEdge tw) ? tw : null;
                    clsVertex v = _vList[h.v2 - 1];
                    if (v.he == null || h.twinHE == null) v.he = h;
                }
                double d = Math.Max(tin.Extent.Width, tin.Extent.Height);
                _dTol = (d > 0 ? d : 1.0) * 1e-9;
                _dnodes = _vList.Count - _initNum;
                _lastTriangle = _tList.Count > 0 ? _tList[0] : null;
                if (frmProg != null) frmProg.Hide();
                return true;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("Error in ReadESRITin: " + ex.Message + tCommon.ET_GetVerString(), section, false);
                CleanUp();
                return false;
            }
        }

        /// <summary>
        /// Adds the points of binFileName (a point file, as CreateTin reads) to the TIN; a point within
        /// dFuzzy of a vertex adds nothing, one outside the frame is left out. Returns -1, 1000001 when
        /// cancelled, 1000099 on an error. UpdateAVs then sets the data area.
        /// </summary>
        public int ModifyTin(string binFileName, double dFuzzy, ref frmRun frmProg)
        {
            return readModifyInput(binFileName, false, "ModifyTin", dFuzzy, ref frmProg, out _);
        }

        /// <summary>
        /// Adds the breaklines of binFileName (a segment file, as CreateTin3 reads) to the TIN: their
        /// vertices, with the height of the surface where they fall, and each of their segments as an
        /// edge marked EdgeHull. sType and breakType name the input (STR_POINT) and this use (STR_EDGE).
        /// Returns -1, 1000001 when cancelled, 1000099 on an error. A segment that crosses an edge marked
        /// before it stays as far as it can, as in CreateTin3.
        /// </summary>
        public int ModifyTin2(string binFileName, double dFuzzy, string sType, string breakType, ref frmRun frmProg)
        {
            int ret = readModifyInput(binFileName, true, "ModifyTin2", dFuzzy, ref frmProg, out List<List<int>> lines);
            if (ret != -1) return ret;
            foreach (List<int> ids in lines)
                for (int i = 0; i < ids.Count - 1; i++)
                    recoverSegment(ids[i], ids[i + 1], 0);
            return -1;
        }

        /// <summary>
        /// As ModifyTin2, with only the breaklines' vertices added (breakType STR_NODE): the surface
        /// gets their points and no edges.
        /// </summary>
        public int ModifyTin3(string binFileName, double dFuzzy, string sType, string breakType, ref frmRun frmProg)
        {
            return readModifyInput(binFileName, true, "ModifyTin3", dFuzzy, ref frmProg, out _);
        }

        /// <summary>
        /// Brings the TIN's derived values up to date after a change: each triangle's data-area flag
        /// (inDA 1 when none of its corners is a frame vertex, else 0) and the node count. Returns -1,
        /// or 1000099 on an error.
        /// </summary>
        public int UpdateAVs()
        {
            try
            {
                foreach (clsTriangle t in _tList)
                    t.inDA = isDataTriangle(t) ? 1 : 0;
                _dnodes = _vList.Count - _initNum;
                return -1;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("Error in UpdateAVs: " + ex.Message + tCommon.ET_GetVerString(), "UpdateAVs", false);
                return 1000099;
            }
        }

        // The parts (lines) of a segment file, each as its points; (0, 0) points and type -1 are left out.
        private List<clsPoint> readBreaklines(BinaryReader r, List<int> partStarts)
        {
            var pts = new List<clsPoint>();
            while (r.BaseStream.Position < r.BaseStream.Length)
            {
                r.ReadInt32();
                partStarts.Add(pts.Count);
                for (int n = r.ReadInt32(); n > 0; n--)
                {
                    double x = r.ReadDouble(), y = r.ReadDouble();
                    if (r.ReadInt16() != -1 && x != 0.0 && y != 0.0) pts.Add(new clsPoint(x, y, 0f));
                }
            }
            return pts;
        }

        /// <summary>
        /// Reads the input of a modify step (breaklines from a segment file, else a point file) and
        /// inserts its points; a breakline's point takes the surface's height there (0 outside the data
        /// area). Gives the vertex ids of each breakline.
        /// </summary>
        private int readModifyInput(string binFileName, bool breaklines, string section, double dFuzzy,
            ref frmRun frmProg, out List<List<int>> parts)
        {
            parts = new List<List<int>>();
            try
            {
                var starts = new List<int>();
                var pts = new List<clsPoint>();
                using (var r = new BinaryReader(File.OpenRead(binFileName)))
                {
                    if (breaklines) pts = readBreaklines(r, starts);
                    else
                    {
                        r.BaseStream.Seek(40, SeekOrigin.Begin);
                        for (long n = (r.BaseStream.Length - 40) / 20; n > 0; n--)
                            pts.Add(new clsPoint(r.ReadDouble(), r.ReadDouble(), r.ReadSingle()));
                    }
                }
                int count = pts.Count, max = 0, step = 1;
                tCommon.ComputeDecimalScale(ref count, ref max, ref step);
                if (frmProg != null)
                {
                    frmProg.initStep("Adding to the TIN", "", 0, max, step);
                    Application.DoEvents();
                }
                _dFuzzy = dFuzzy;
                for (int i = 0; i < pts.Count; i++)
                {
                    if (frmProg != null && i % step == 0)
                    {
                        if (frmProg.cancelPressed)
                        {
                            tCommon.ET_WriteLogEntry(section + " - user stopped processing", section, false);
                            return 1000001;
                        }
                        frmProg.updateProgress("", "", i);
                    }
                    if (starts.Contains(i)) parts.Add(new List<int>());
                    clsPoint p = pts[i];
                    float z = breaklines ? surfaceZ(p.x, p.y) : p.z;
                    clsVertex v = modifyTriangleNetwork(p.x, p.y, z);
                    if (v == null || !breaklines) continue;
                    int id = v == _vList[_vList.Count - 1] ? _vList.Count : _vList.IndexOf(v) + 1;
                    List<int> ids = parts[parts.Count - 1];
                    if (ids.Count == 0 || ids[ids.Count - 1] != id) ids.Add(id);
                }
                if (frmProg != null) frmProg.Hide();
                return -1;
            }
            catch (Exception ex)
            {
                tCommon.ET_WriteLogEntry("Error in " + section + ": " + ex.Message + tCommon.ET_GetVerString(), section, false);
                return 1000099;
            }
        }

        // The surface's height at (x, y); 0 where the point falls on the frame's triangles.
        private float surfaceZ(double x, double y)
        {
            float z = 0f;
            object o = locateOnSurface(ref x, ref y, ref z);
            if (o is clsTriangle t && !isDataTriangle(t)) return 0f;
            if (o is clsHEdge h && (h.v2 <= _initNum || h.twinHE.v2 <= _initNum)) return 0f;
            return o == null ? 0f : z;
        }
    }
}
