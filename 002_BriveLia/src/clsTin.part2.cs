// The centre-line and aggregation helpers that wCenterLinesIn and wAggregatePolygons call. Part 2 of
// the TIN engine (the builds with constraint edges) writes them; until then they throw.
using System;
using System.Collections.Generic;

namespace SelleNex
{
    public partial class clsTin
    {
        // part 2
        private List<clsHEdge> getCrossingEdges(ref clsHEdge startEdge, ref bool isSeg) => throw new NotImplementedException();

        // part 2
        private clsPoint findBreakPoint(ref clsHEdge fe, ref List<clsPoint> pts) => throw new NotImplementedException();

        // part 2
        private clsPoint findStartPoint(ref clsHEdge zt, ref List<clsPoint> pts) => throw new NotImplementedException();

        // part 2
        private clsPoint replace3SegProblem(ref List<clsHEdge> edges, ref List<List<clsPoint>> locs,
            ref Dictionary<string, List<clsPoint>> cL) => throw new NotImplementedException();

        // part 2
        private bool bd(ref clsVertex v, ref List<clsHEdge> run) => throw new NotImplementedException();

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
