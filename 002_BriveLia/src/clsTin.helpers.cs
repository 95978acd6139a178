// The centre-line and aggregation helpers that wCenterLinesIn and wAggregatePolygons call.
using System;
using System.Collections.Generic;

namespace SelleNex
{
    public partial class clsTin
    {
        #region "  Helpers of wCenterLinesIn  "

        /// <summary>
        /// Walks around the region of untaken (inDA 0) data triangles that holds startEdge's
        /// triangle, across Triangle edges, marking each triangle it takes with inDA 1. Returns
        /// the region's crossing edges (its half-edges whose far triangle has inDA > 0), in order
        /// around the region, starting with startEdge. isSeg is set when the region is that one
        /// triangle.
        /// </summary>
        private List<clsHEdge> getCrossingEdges(ref clsHEdge startEdge, ref bool isSeg)
        {
            var edges = new List<clsHEdge>();
            var region = new HashSet<clsTriangle> { startEdge.triangle };
            var crossed = new HashSet<clsHEdge>();
            int tri = (int)clsHEdge.edgeTypes.Triangle;
            startEdge.triangle.inDA = 1;
            edges.Add(startEdge);
            clsHEdge h = startEdge.nextHE;
            int guard = 6 * _tList.Count + 6;
            while (h != startEdge && guard-- > 0)
            {
                clsHEdge tw = h.twinHE;
                if (crossed.Contains(h))
                    h = tw.nextHE;
                else if (tw != null && h.edgeType == tri && tw.edgeType == tri && !region.Contains(tw.triangle)
                         && tw.triangle.inDA == 0 && isDataTriangle(tw.triangle))
                {
                    crossed.Add(h);
                    crossed.Add(tw);
                    region.Add(tw.triangle);
                    tw.triangle.inDA = 1;
                    h = tw.nextHE;
                }
                else
                {
                    if (tw != null && h.edgeType == tri && tw.edgeType == tri && !region.Contains(tw.triangle) && tw.triangle.inDA > 0)
                        edges.Add(h);
                    h = h.nextHE;
                }
            }
            isSeg = region.Count == 1;
            return edges;
        }

        /// <summary>
        /// End point of a centre line that reaches the land-region triangle of fe (fe and
        /// fe.nextHE are its two shore edges, fe.v2 its tip): where the line's last direction
        /// meets the shore, or the tip when it meets neither shore edge.
        /// </summary>
        private clsPoint findBreakPoint(ref clsHEdge fe, ref List<clsPoint> pts)
        {
            clsPoint hit = shoreHit(pts[pts.Count - 1], pts[pts.Count - 2], fe);
            clsVertex tip = _vList[fe.v2 - 1];
            return hit ?? new clsPoint(tip.x, tip.y, 0f);
        }

        /// <summary>
        /// Start point of a centre line that leaves the land-region triangle of zt (zt and
        /// zt.nextHE are its shore edges): where the line's first direction, taken backwards, meets
        /// the shore; the first point when the line is too short to give a direction.
        /// </summary>
        private clsPoint findStartPoint(ref clsHEdge zt, ref List<clsPoint> pts)
        {
            if (pts.Count < 3)
                return pts[0];
            return shoreHit(pts[1], pts[2], zt) ?? pts[0];
        }

        /// <summary>Where the ray from p, directed away from q, meets the edge e or e.nextHE.</summary>
        private clsPoint shoreHit(clsPoint p, clsPoint q, clsHEdge e)
        {
            double dx = p.x - q.x, dy = p.y - q.y;
            for (int s = 0; s < 2; s++, e = e.nextHE)
            {
                clsVertex a = _vList[e.nextHE.nextHE.v2 - 1], b = _vList[e.v2 - 1];
                double ex = b.x - a.x, ey = b.y - a.y;
                double den = dx * ey - dy * ex;
                if (den == 0)
                    continue;
                double tRay = ((a.x - p.x) * ey - (a.y - p.y) * ex) / den;
                double uSeg = ((a.x - p.x) * dy - (a.y - p.y) * dx) / den;
                if (tRay >= 0 && uSeg >= 0 && uSeg <= 1)
                    return new clsPoint(p.x + tRay * dx, p.y + tRay * dy, 0f);
            }
            return null;
        }

        /// <summary>
        /// Junction of a one-triangle region with three lines: when two of the lines leave its
        /// crossings in nearly opposite directions (one channel running through), the third line
        /// joins that channel at the foot of its crossing on the line between the other two
        /// crossings. A line's direction comes from its walked points (locs), or for a crossing
        /// that an earlier line already reached, from that waiting line in cL. Null when no such
        /// pair exists or a line gives no direction.
        /// </summary>
        private clsPoint replace3SegProblem(ref List<clsHEdge> edges, ref List<List<clsPoint>> locs, ref Dictionary<string, List<clsPoint>> cL)
        {
            if (edges.Count != 3 || locs.Count != 3)
                return null;
            var mid = new clsPoint[3];
            var dir = new double[3, 2];
            for (int j = 0; j < 3; j++)
            {
                clsVertex a = _vList[edges[j].v2 - 1], b = _vList[edges[j].twinHE.v2 - 1];
                mid[j] = new clsPoint((a.x + b.x) / 2.0d, (a.y + b.y) / 2.0d, 0f);
                clsPoint next = null;
                string key = mid[j].x.ToString("0.00") + "   " + mid[j].y.ToString("0.00");
                if (locs[j] != null)
                    next = locs[j][locs[j].Count > 1 ? 1 : 0];
                else if (cL.ContainsKey(key) && cL[key].Count > 1)
                    next = cL[key][cL[key].Count - 2];
                double dx = next == null ? 0 : next.x - mid[j].x, dy = next == null ? 0 : next.y - mid[j].y;
                double len = Math.Sqrt(dx * dx + dy * dy);
                if (len == 0)
                    return null;
                dir[j, 0] = dx / len;
                dir[j, 1] = dy / len;
            }
            for (int j = 0; j < 3; j++)
            {
                int k = (j + 1) % 3, m = (j + 2) % 3;
                if (dir[j, 0] * dir[k, 0] + dir[j, 1] * dir[k, 1] > -0.9)
                    continue;
                double bx = mid[k].x - mid[j].x, by = mid[k].y - mid[j].y;
                double u = ((mid[m].x - mid[j].x) * bx + (mid[m].y - mid[j].y) * by) / (bx * bx + by * by);
                return new clsPoint(mid[j].x + u * bx, mid[j].y + u * by, 0f);
            }
            return null;
        }

        #endregion

        #region "  Helper of wAggregatePolygons  "

        /// <summary>True when v lies inside the ring through the end vertices of the run's half-edges.</summary>
        private bool insideRing(ref clsVertex v, ref List<clsHEdge> run)
        {
            bool inside = false;
            for (int i = 0, j = run.Count - 1; i < run.Count; j = i++)
            {
                clsVertex a = _vList[run[i].v2 - 1], b = _vList[run[j].v2 - 1];
                if ((a.y > v.y) != (b.y > v.y) && v.x < (b.x - a.x) * (v.y - a.y) / (b.y - a.y) + a.x)
                    inside = !inside;
            }
            return inside;
        }

        #endregion

        /// <summary>Length of the polyline through pts.</summary>
        private double lineLen(ref List<clsPoint> pts)
        {
            double len = 0;
            for (int i = 1; i < pts.Count; i++)
                len += Math.Sqrt((pts[i].x - pts[i - 1].x) * (pts[i].x - pts[i - 1].x) + (pts[i].y - pts[i - 1].y) * (pts[i].y - pts[i - 1].y));
            return len;
        }
    }
}
