/*
 * Traces centerlines through the water triangles of a TIN and writes each one as a point record to
 * a binary file. It first resets every triangle's inDA flag and floods outward from the triangle
 * of _vList[1], marking open water -1. It then marks triangles that carry non-Triangle edges as 1
 * or -1. A junction pass takes each unvisited triangle next to a marked one and walks out from
 * each crossing edge that getCrossingEdges returns; the pieces meet through a dictionary keyed by
 * rounded point text, and a piece is written once a second junction reaches its key. Two more
 * passes trace lines from triangles with two or one EdgeHull edges, and a final pass resets inDA
 * and some edge labels. The walks relabel half-edges as IslandHull or LandRegionHull and later
 * passes read those labels, so the passes must run in this order.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

namespace SelleNex
{
    public partial class clsTin
    {
        /// do determination of regions and centerlines (in water) in the TIN, written to a binary output file
        #region "  wCenterLinesIn - DO determination of centerlines (in water) in the TIN "

        public int wCenterLinesIn(string outFileName, double minWidth, double maxWidth, ref frmRun frmProg)
        {
            // this returns the negated total number of centerlines written, or an error code

            BinaryWriter nOut = new BinaryWriter(File.Open(outFileName, FileMode.Create));
            // Every progress call and cancel check is gated on isui, so a null frmProg runs the
            // whole analysis without any form.
            bool isui = false;
            string nTmp;

            double xTmp = 0;
            double yTmp = 0;
            double xLoc = 0;
            double yLoc = 0;
            double dLn = 0;
            double tLn = 0;
            // nSegs counts the records written and is negated at the end, so a run that writes 12
            // lines returns -12. Cancel sets it to 1000001 and an exception to 1000099, both
            // positive, so the sign tells success apart from failure.
            int nSegs = 0;
            // Holds the longest crossing edge of the current junction; a walk that ends at land
            // with a total length below this is cut down to its end point.
            double maxLn = 0;
            // The writer is opened before the try, so a failure to open the file reaches the
            // caller as an exception rather than as 1000099.
            try
            {
                if (frmProg != null)
                    isui = true;

                // initialize the inDA values to 0 these denote  if visited in the analysis
                //   < 0           triangle contained is in Water
                //   0             not in water so we don't care ( should not happen since we exclude no depths )
                //   > 0           triangle contains points that have already been visited ! so we cannot revisit

                if (isui)
                {
                    // Later passes move this display on with updateProgress at stages 2 to 5, and
                    // DoEvents lets the form paint before the long loops start.
                    frmProg.initStep("Water bodies (lines)", "4", 1, 5, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // Every pass below looks for triangles by their inDA value (0 means unvisited), so
                // values left over from an earlier run would hide triangles or skip work.
                for (int i = 0, loopTo = _tList.Count - 1; i <= loopTo; i++)
                    _tList[i].inDA = 0;

                int corr = 0;

                // first - check for triangles that should be included in the analysis - those triangles with > 8 points 
                //  this is necessary in order to be consistent with the first analysis and test for water polygons (named water bodies - small in the polygon naming convention)
                for (int i = 0, loopTo1 = _tList.Count - 1; i <= loopTo1; i++)
                {
                    // Only triangles whose three v2 indices are all above 8 are touched; each
                    // later pass applies the same test in the form "any v2 < 9, skip".
                    if (_tList[i].he.v2 > 8 & _tList[i].he.nextHE.v2 > 8 & _tList[i].he.nextHE.nextHE.v2 > 8)
                    {
                        var t = _tList[i];
                        // An edge that is EdgeHull on both of its half-edges becomes a Triangle
                        // edge on both sides. This lets the flood fill, which only crosses
                        // Triangle edges, pass through it. An edge that is hull on one side only
                        // is left as it is.
                        if (t.he.edgeType == (int)clsHEdge.edgeTypes.EdgeHull & t.he.twinHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                        {
                            t.he.edgeType = (int)clsHEdge.edgeTypes.Triangle;
                            t.he.twinHE.edgeType = (int)clsHEdge.edgeTypes.Triangle;
                            corr += 1;
                        }

                        if (t.he.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull & t.he.nextHE.twinHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                        {
                            t.he.nextHE.edgeType = (int)clsHEdge.edgeTypes.Triangle;
                            t.he.nextHE.twinHE.edgeType = (int)clsHEdge.edgeTypes.Triangle;
                            corr += 1;
                        }

                        if (t.he.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull & t.he.nextHE.nextHE.twinHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                        {
                            t.he.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.Triangle;
                            t.he.nextHE.nextHE.twinHE.edgeType = (int)clsHEdge.edgeTypes.Triangle;
                            corr += 1;
                        }
                    }
                }

                clsTriangle q;
                clsTriangle tw;
                // q2 works as a FIFO queue: triangles are appended at the end and taken from index
                // 0, so the fill is breadth-first, and q is always the current head.
                var q2 = new List<clsTriangle>();

                // outside vertex 
                clsVertex v = _vList[1];
                // v2 indices are 1-based (they are read as v2 - 1), so _vList[1] is vertex number
                // 2, one of the vertices that the "> 8" tests exclude. Its triangle is marked -1
                // without checking its own edges.
                q = v.he.triangle;
                q2.Add(q);
                q.inDA = -1;

                // first step to track the outer points do it without the island detection ( not the first time around ) 
                while (q2.Count > 0)
                {
                    // For each of q's three edges, the neighbour is queued only when the shared
                    // edge is a Triangle edge, the neighbour is still at 0, and none of the
                    // neighbour's edges is EdgeHull. A neighbour that touches a hull is left at 0
                    // and never expanded, so the marking pass below classifies those border
                    // triangles.
                    if (q.he.twinHE != null)
                    {
                        if (q.he.twinHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & q.he.twinHE.triangle.inDA == 0)
                        {
                            tw = q.he.twinHE.triangle;
                            if (tw.he.edgeType != (int)clsHEdge.edgeTypes.EdgeHull & tw.he.nextHE.edgeType != (int)clsHEdge.edgeTypes.EdgeHull & tw.he.nextHE.nextHE.edgeType != (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                // The mark is set when a triangle is queued, not when it is taken
                                // off, so a triangle reached from two sides is queued only once.
                                q.he.twinHE.triangle.inDA = -1;
                                q2.Add(q.he.twinHE.triangle);
                            }
                        }
                    }

                    if (q.he.nextHE.twinHE != null)
                    {
                        if (q.he.nextHE.twinHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & q.he.nextHE.twinHE.triangle.inDA == 0)
                        {
                            tw = q.he.nextHE.twinHE.triangle;
                            if (tw.he.edgeType != (int)clsHEdge.edgeTypes.EdgeHull & tw.he.nextHE.edgeType != (int)clsHEdge.edgeTypes.EdgeHull & tw.he.nextHE.nextHE.edgeType != (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                q.he.nextHE.twinHE.triangle.inDA = -1;
                                q2.Add(q.he.nextHE.twinHE.triangle);
                            }
                        }
                    }

                    if (q.he.nextHE.nextHE.twinHE != null)
                    {
                        if (q.he.nextHE.nextHE.twinHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & q.he.nextHE.nextHE.twinHE.triangle.inDA == 0)
                        {
                            tw = q.he.nextHE.nextHE.twinHE.triangle;
                            if (tw.he.edgeType != (int)clsHEdge.edgeTypes.EdgeHull & tw.he.nextHE.edgeType != (int)clsHEdge.edgeTypes.EdgeHull & tw.he.nextHE.nextHE.edgeType != (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                q.he.nextHE.nextHE.twinHE.triangle.inDA = -1;
                                q2.Add(q.he.nextHE.nextHE.twinHE.triangle);
                            }
                        }
                    }

                    // After the head is removed, q moves to the new head; when the queue is empty
                    // the loop ends.
                    q2.RemoveAt(0);
                    if (q2.Count > 0)
                        q = q2[0];
                }

                // Now Mark triangles with edges that will not be processed in the next steps
                //   these are triangles with any edge that is not a Triangle edge - three hull edges count as water
                {
                    var loopTo2 = _tList.Count - 1;
                    for (int j = 0; j <= loopTo2; j++)
                    {
                        // Triangles that the fill reached keep -1.
                        if (tList[j].inDA == -1)
                            continue;
                        // The test compares enum values as integers. A triangle with all three
                        // edges EdgeHull becomes -1, and one with fewer becomes 1. Triangles the
                        // fill missed that have no edge above Triangle stay at 0 and are left for
                        // the junction pass.
                        if (tList[j].he.edgeType > (int)clsHEdge.edgeTypes.Triangle | tList[j].he.nextHE.edgeType > (int)clsHEdge.edgeTypes.Triangle | tList[j].he.nextHE.nextHE.edgeType > (int)clsHEdge.edgeTypes.Triangle)
                        {
                            var q4 = _tList[j];
                            int nC = 0;
                            if (q4.he.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                                nC += 1;
                            if (q4.he.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                                nC += 1;
                            if (q4.he.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                                nC += 1;
                            if (nC == 3)
                                _tList[j].inDA = -1;
                            else
                                _tList[j].inDA = 1; // to cut down on calcs later 
                        }
                    }
                }

                // cL holds open pieces of centerline, keyed by a point written as "x.xx   y.yy".
                // Points that round to the same text share a key: (10.004, 5) and (10.001, 5) both
                // give "10.00   5.00". A piece stays in cL until a second junction reaches its
                // key; it is then written and removed.
                var cL = new Dictionary<string, List<clsPoint>>();
                // Locs and bInW are indexed like edges. Locs[j] is the piece walked from crossing
                // edge j, or null when that edge's midpoint was already a key, and bInW[j] tells
                // whether the walk ended at land.
                var Locs = new List<List<clsPoint>>();
                var bInW = new List<bool>();

                // Scan the Triangle List for WaterBodies 
                if (isui)
                {
                    // On a cancel, the method logs the event and returns 1000001 straight away. It
                    // does this before inDA and the edge types are reset.
                    if (frmProg.cancelPressed)
                    {
                        tCommon.ET_WriteLogEntry("Centerlines (in water) Have Been Cancelled !", "Messages/Hydrography", false);
                        nSegs = 1000001;
                        return nSegs;
                    }
                    else
                        frmProg.updateProgress("Searching region triangles", "", 2);
                }

                {
                    var loopTo3 = _tList.Count - 1;
                    for (int i = 0; i <= loopTo3; i++)
                    {
                        // out of the region 
                        if (_tList[i].he.v2 < 9 | _tList[i].he.nextHE.v2 < 9 | _tList[i].he.nextHE.nextHE.v2 < 9)
                            continue;
                        // skip those points already visited 
                        if (_tList[i].inDA != 0)
                            continue;
                        // An unvisited region triangle is taken as a junction only if one of its
                        // edges, checked in the order he, nextHE, nextHE.nextHE, borders a
                        // triangle with inDA above 0 across a Triangle edge. The first such edge
                        // goes to getCrossingEdges, which also sets isSeg. If no edge matches,
                        // edges stays empty and the triangle stays at 0.
                        var fT = _tList[i];
                        q = fT; // Triangle List item 
                        var edges = new List<clsHEdge>();
                        bool isSeg = false;
                        if (fT.he.twinHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & fT.he.twinHE.triangle.inDA > 0)
                        {
                            fT.inDA = 1;
                            clsHEdge startEdge = fT.he;
                            edges = getCrossingEdges(ref startEdge, ref isSeg);
                        }
                        else if (fT.he.nextHE.twinHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & fT.he.nextHE.twinHE.triangle.inDA > 0)
                        {
                            fT.inDA = 1;
                            var startEdge = fT.he.nextHE;
                            edges = getCrossingEdges(ref startEdge, ref isSeg);
                        }
                        else if (fT.he.nextHE.nextHE.twinHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & fT.he.nextHE.nextHE.twinHE.triangle.inDA > 0)
                        {
                            fT.inDA = 1;
                            var startEdge = fT.he.nextHE.nextHE;
                            edges = getCrossingEdges(ref startEdge, ref isSeg);
                        }

                        if (edges == null)
                            continue;
                        if (edges.Count <= 0)
                            continue;
                        // find the center of the first edge ( crossing line ) 
                        Locs.Clear();
                        bInW.Clear();
                        double xSum = 0;
                        double ySum = 0;
                        bool isEnd = false;
                        int nProc = 0;
                        maxLn = 0;
                        // maxLn must be known before any walk is judged, so it is taken over all
                        // crossing edges first.
                        for (int j = 0, loopTo4 = edges.Count - 1; j <= loopTo4; j++)
                            maxLn = Math.Max(maxLn, edges[j].edgeLength(ref _vList));
                        for (int j = 0, loopTo5 = edges.Count - 1; j <= loopTo5; j++)
                        {
                            var q3 = edges[j];
                            // The midpoint averages the vertex at v2 and the twin's v2, which are
                            // the two ends of the edge. For example, ends (0,0) and (4,2) give
                            // (2,1), and the key "2.00   1.00".
                            xTmp = (_vList[q3.v2 - 1].x + _vList[q3.twinHE.v2 - 1].x) / 2.0d;
                            yTmp = (_vList[q3.v2 - 1].y + _vList[q3.twinHE.v2 - 1].y) / 2.0d;
                            nTmp = xTmp.ToString("0.00") + "   " + yTmp.ToString("0.00");
                            var cL2 = new List<clsPoint>();
                            var ptWater = new clsPoint(xTmp, yTmp, 0f);
                            tLn = 0;
                            bool bAdd = false;
                            // A new midpoint starts a walk. A midpoint that is already a key is
                            // where an earlier junction's piece ends, so that edge only adds to
                            // the average.
                            if (!cL.ContainsKey(nTmp))
                            {
                                cL2.Add(ptWater);
                                isEnd = false;
                                var fe = q3;
                                while (!isEnd)
                                {
                                    // Each step looks at the triangle across fe. If one of its
                                    // other two edges is Triangle and the other is EdgeHull, the
                                    // hull edge becomes IslandHull and the walk goes on through
                                    // the Triangle edge. If both are EdgeHull, they become
                                    // LandRegionHull and the walk stops at land. Any other case
                                    // stops the walk where it is.
                                    if (fe.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & fe.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                                    {
                                        // leads to an island do not add to the centerline guide 
                                        fe.twinHE.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.IslandHull;
                                        fe = fe.twinHE.nextHE;
                                    }
                                    else if (fe.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & fe.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                                    {
                                        // leads to an island do not add to the centerline guide 
                                        fe.twinHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.IslandHull;
                                        fe = fe.twinHE.nextHE.nextHE;
                                    }
                                    // both of next edges are Island points then mark the current triangle as a water land designated triangle 
                                    else if (fe.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull & fe.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                                    {
                                        fe.twinHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.LandRegionHull;
                                        fe.twinHE.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.LandRegionHull;
                                        fe = fe.twinHE.nextHE;
                                        bAdd = true;
                                        isEnd = true;
                                    }
                                    else
                                    {
                                        isEnd = true;
                                    }

                                    if (!isEnd)
                                    {
                                        // Each step adds the midpoint of the edge just entered and
                                        // adds its distance from the previous point to tLn; going
                                        // from (2,1) to (2,4) adds 3.
                                        xLoc = (_vList[fe.v2 - 1].x + _vList[fe.twinHE.v2 - 1].x) / 2.0d;
                                        yLoc = (_vList[fe.v2 - 1].y + _vList[fe.twinHE.v2 - 1].y) / 2.0d;
                                        dLn = Math.Sqrt((xLoc - xTmp) * (xLoc - xTmp) + (yLoc - yTmp) * (yLoc - yTmp));
                                        cL2.Add(new clsPoint(xLoc, yLoc, 0f));
                                        xTmp = xLoc;
                                        yTmp = yLoc;
                                        tLn += dLn;
                                    }

                                    if (bAdd)
                                    {
                                        // the walk ended at a land region - search along for the break point 
                                        clsPoint ptEnd;
                                        // At land, the end point comes from findBreakPoint when
                                        // the piece has at least two points. A walk that stopped
                                        // on its first step falls back to the vertex at fe's v2.
                                        if (cL2.Count > 1)
                                        {
                                            ptEnd = findBreakPoint(ref fe, ref cL2);
                                            xLoc = ptEnd.x;
                                            yLoc = ptEnd.y;
                                        }
                                        else
                                        {
                                            xLoc = _vList[fe.v2 - 1].x;
                                            yLoc = _vList[fe.v2 - 1].y;
                                            ptEnd = new clsPoint(xLoc, yLoc, 0f);
                                        }

                                        // Setting the end triangle to 1 makes it a candidate for
                                        // the two later passes, which only look at inDA above 0.
                                        // It can also let unvisited triangles later in _tList
                                        // qualify as junctions.
                                        fe.triangle.inDA = 1;
                                        dLn = Math.Sqrt((xLoc - xTmp) * (xLoc - xTmp) + (yLoc - yTmp) * (yLoc - yTmp));
                                        cL2.Add(ptEnd);
                                        tLn += dLn;
                                    }
                                }

                                // check for too small or something else 
                                if (tLn < maxLn & bAdd)
                                {
                                    // small line - keep only the end point 
                                    cL2.Clear();
                                    // A land walk shorter than the longest crossing edge keeps
                                    // only its end point and is not counted in nProc. With
                                    // crossing edges 4 and 6 long, a walk totalling 5 is cut down
                                    // this way.
                                    cL2.Add(new clsPoint(xLoc, yLoc, 0f));
                                    Locs.Add(cL2);
                                    bInW.Add(true);
                                }
                                else if (bAdd)
                                {
                                    Locs.Add(cL2);
                                    bInW.Add(true);
                                    // ptWater is the crossing midpoint as it was before the walk;
                                    // xTmp and yTmp have moved on since, so ptWater is what goes
                                    // into the average.
                                    xSum += ptWater.x;
                                    ySum += ptWater.y;
                                    nProc += 1;
                                }
                                else
                                {
                                    Locs.Add(cL2);
                                    bInW.Add(false);
                                    xSum += ptWater.x;
                                    ySum += ptWater.y;
                                    nProc += 1;
                                }
                            }
                            else
                            {
                                // The earlier piece ending here is closed in the loop below, which
                                // finds the null entry.
                                xSum += ptWater.x;
                                ySum += ptWater.y;
                                nProc += 1;
                                Locs.Add(null);
                                bInW.Add(false);
                            }
                        }

                        // Do another check for the 3 segment problem  create a new third vertex via the Breakpoint and first locator point  
                        clsPoint T0;
                        // isSeg comes from getCrossingEdges. When it is set and exactly three
                        // crossings were counted, replace3SegProblem picks the junction; if it
                        // returns null, the counted midpoints are averaged, so (0,0), (6,0) and
                        // (3,3) give (3,1).
                        if (isSeg & nProc == 3)
                        {
                            T0 = replace3SegProblem(ref edges, ref Locs, ref cL);
                            if (T0 is null)
                                T0 = new clsPoint(xSum / nProc, ySum / nProc, 0f);
                        }
                        else
                        {
                            // With only one new crossing, its midpoint alone would place the
                            // junction on the edge itself, and with none (every crossing a short
                            // line) there is nothing to average. All crossing edges are averaged
                            // instead. For edges with midpoints (0,0), (4,0) and (2,6), the
                            // junction is (2,2).
                            if (nProc <= 1)
                            {
                                // at most one new crossing - center on all the crossing edges 
                                xSum = 0;
                                ySum = 0;
                                nProc = 0;
                                for (int j = 0, loopTo6 = edges.Count - 1; j <= loopTo6; j++)
                                {
                                    var he = edges[j];
                                    xTmp = (_vList[he.v2 - 1].x + _vList[he.twinHE.v2 - 1].x) / 2.0d;
                                    yTmp = (_vList[he.v2 - 1].y + _vList[he.twinHE.v2 - 1].y) / 2.0d;
                                    xSum += xTmp;
                                    ySum += yTmp;
                                    nProc += 1;
                                }
                            }

                            // nProc is never zero here, because edges holds at least one item
                            // and the branch above refills the sums from all of them.
                            T0 = new clsPoint(xSum / nProc, ySum / nProc, 0f);
                        }

                        // Each crossing edge is now joined to the junction T0. A null entry closes
                        // a stored piece, a piece of several points gets T0 at its front and is
                        // stored, and a single point closes the stored piece at its key, if there
                        // is one.
                        for (int j = 0, loopTo6 = edges.Count - 1; j <= loopTo6; j++)
                        {
                            if (Locs[j] is null)
                            {
                                var he = edges[j];
                                xTmp = (_vList[he.v2 - 1].x + _vList[he.twinHE.v2 - 1].x) / 2.0d;
                                yTmp = (_vList[he.v2 - 1].y + _vList[he.twinHE.v2 - 1].y) / 2.0d;
                                nTmp = xTmp.ToString("0.00") + "   " + yTmp.ToString("0.00");
                                if (cL.ContainsKey(nTmp))
                                {
                                    var T2 = cL[nTmp];
                                    T2.Add(T0);
                                    if (T2.Count > 1)
                                    {
                                        // add the lines to the binaryFile label it as a water line of length T2.Count ( don't forget 0,0 is needed at the end ) 
                                        nOut.Write(T2.Count + 1);
                                        foreach (var qT in T2)
                                        {
                                            nOut.Write(qT.x);
                                            nOut.Write(qT.y);
                                        }

                                        nOut.Write(_dZero);
                                        nOut.Write(_dZero);
                                        nSegs += 1;
                                    }

                                    // The key is removed whether or not anything was written, so a
                                    // stored piece is closed at most once.
                                    cL.Remove(nTmp);
                                }

                                continue;
                            }

                            clsPoint T1;
                            if (Locs[j].Count > 1)
                            {
                                // With the junction first, the piece runs from T0 outward. A walk
                                // that ended at land is keyed by its crossing midpoint, which sits
                                // at index 1 after the insert. Any other walk is keyed by its last
                                // point, where a later junction's crossing edge may begin. If the
                                // key is already taken, the piece is not stored and is never
                                // written.
                                Locs[j].Insert(0, T0);
                                if (bInW[j])
                                    // endpoints are Island Triangles - centerline should be entirely in water 
                                    T1 = Locs[j][1];
                                else
                                    T1 = Locs[j][Locs[j].Count - 1];
                                nTmp = T1.x.ToString("0.00") + "   " + T1.y.ToString("0.00");
                                if (!cL.ContainsKey(nTmp))
                                    cL.Add(nTmp, Locs[j]);
                                continue;
                            }

                            // A single point is either a short land walk that was cut down or a
                            // walk that stopped at once. If a stored piece ends at that point, T0
                            // is added to it and it is written; otherwise the point is dropped.
                            T1 = Locs[j][0];
                            nTmp = T1.x.ToString("0.00") + "   " + T1.y.ToString("0.00");
                            if (cL.ContainsKey(nTmp))
                            {
                                var T3 = cL[nTmp];
                                T3.Add(T0);
                                if (T3.Count > 1)
                                {
                                    // Write the lines to the binary file 
                                    nOut.Write(T3.Count + 1);
                                    foreach (var qT in T3)
                                    {
                                        nOut.Write(qT.x);
                                        nOut.Write(qT.y);
                                    }

                                    nOut.Write(_dZero);
                                    nOut.Write(_dZero);
                                    nSegs += 1;
                                }

                                cL.Remove(nTmp);
                            }
                        }
                    }
                }

                // now add the leftovers 
                // do the leftovers that have not been self-canceled 
                foreach (var K in cL)
                {
                    // Pieces that no second junction reached are written as they stand, running
                    // from their one junction outward.
                    var T = K.Value;
                    if (T is null)
                        continue;
                    if (T.Count <= 1)
                        continue;
                    nOut.Write(T.Count + 1);
                    foreach (var qT in T)
                    {
                        nOut.Write(qT.x);
                        nOut.Write(qT.y);
                    }

                    nOut.Write(_dZero);
                    nOut.Write(_dZero);
                    nSegs += 1;
                }

                cL.Clear();
                Locs.Clear();

                #endregion
                #region "  Region of Determination  "

                if (isui)
                {
                    // Cancel is only checked between passes. Records already written stay in the
                    // file, the form is not hidden, and the finally block closes the writer.
                    if (frmProg.cancelPressed)
                    {
                        tCommon.ET_WriteLogEntry("Centerlines (in water) Have Been Cancelled !", "Messages/Hydrography", false);
                        nSegs = 1000001;
                        return nSegs;
                    }
                    else
                        frmProg.updateProgress("Searching region boundaries", "", 3);
                }

                {
                    var loopTo8 = _tList.Count - 1;
                    for (int i = 0; i <= loopTo8; i++)
                    {
                        // Second pass: triangles with inDA above 0 and exactly two EdgeHull edges,
                        // so that a single Triangle edge is their one way on into the mesh. Such a
                        // triangle may have been marked in the marking pass or may be where a
                        // junction walk ended.
                        if (_tList[i].he.v2 < 9 | _tList[i].he.nextHE.v2 < 9 | _tList[i].he.nextHE.nextHE.v2 < 9)
                            continue;
                        if (_tList[i].inDA <= 0)
                            continue;
                        var tr = _tList[i];
                        int nc = 0;
                        if (tr.he.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            nc += 1;
                        if (tr.he.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            nc += 1;
                        if (tr.he.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            nc += 1;
                        if (nc != 2)
                            continue;
                        // one edge of the triangle is a Triangle edge - find it ! and mark the other two as land region 
                        clsHEdge qt;
                        // qt is the Triangle edge; if neither he nor he.nextHE is Triangle, the
                        // third edge is used without a check.
                        if (tr.he.edgeType == (int)clsHEdge.edgeTypes.Triangle)
                            qt = tr.he;
                        else if (tr.he.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle)
                            qt = tr.he.nextHE;
                        else
                            qt = tr.he.nextHE.nextHE;
                        // The line starts at the vertex held as v2 of qt.nextHE. After the
                        // relabel, this triangle has no EdgeHull edge left, so the third pass,
                        // which needs exactly one, passes over it.
                        clsVertex vt = _vList[qt.nextHE.v2 - 1];
                        clsHEdge zt = qt.nextHE;
                        qt.nextHE.edgeType = (int)clsHEdge.edgeTypes.LandRegionHull;
                        qt.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.LandRegionHull;

                        var startPt = new clsPoint(vt.x, vt.y, 0f);
                        var endPt = new clsPoint(vt.x, vt.y, 0f);
                        nTmp = startPt.x.ToString("0.00") + "   " + startPt.y.ToString("0.00");
                        if (cL.ContainsKey(nTmp))
                            continue;
                        var ptList = new List<clsPoint>();
                        // add the first point to the list in the triangle
                        ptList.Add(startPt);
                        // The second point is qt's midpoint, and the walk then follows the same
                        // three rules as the junction walk.
                        xLoc = (_vList[qt.v2 - 1].x + _vList[qt.twinHE.v2 - 1].x) / 2.0d;
                        yLoc = (_vList[qt.v2 - 1].y + _vList[qt.twinHE.v2 - 1].y) / 2.0d;
                        ptList.Add(new clsPoint(xLoc, yLoc, 0f));
                        bool isFin = false;
                        bool bEnd = false;
                        while (!isFin)
                        {
                            if (qt.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & qt.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                // leads to an island do not add to the centerline guide 
                                qt.twinHE.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.IslandHull;
                                qt = qt.twinHE.nextHE; // sets us up for the next step
                            }
                            else if (qt.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & qt.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                // leads to an island do not add to the centerline guide 
                                qt.twinHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.IslandHull;
                                qt = qt.twinHE.nextHE.nextHE; // sets us up for the next step
                            }
                            // both of next edges are Island points then mark the current triangle as a water land designated triangle 
                            else if (qt.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull & qt.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                qt.twinHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.LandRegionHull;
                                qt.twinHE.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.LandRegionHull;
                                qt = qt.twinHE.nextHE; // sets us up for the next step
                                bEnd = true;
                                isFin = true;
                            }
                            else
                            {
                                isFin = true;
                            }

                            if (!isFin)
                            {
                                xLoc = (_vList[qt.v2 - 1].x + _vList[qt.twinHE.v2 - 1].x) / 2.0d;
                                yLoc = (_vList[qt.v2 - 1].y + _vList[qt.twinHE.v2 - 1].y) / 2.0d;
                                ptList.Add(new clsPoint(xLoc, yLoc, 0f));
                                if (ptList.Count == 2)
                                {
                                    startPt = findStartPoint(ref zt, ref ptList);
                                    ptList.RemoveAt(0);
                                    ptList.Insert(0, startPt);
                                }
                            }

                            if (bEnd)
                            {
                                // ptList always holds at least the start vertex and qt's midpoint
                                // here, so the end point comes from findBreakPoint.
                                if (ptList.Count > 1)
                                    endPt = findBreakPoint(ref qt, ref ptList);
                                else
                                    endPt = new clsPoint(xLoc, yLoc, 0f);
                                ptList.Add(endPt);
                            }
                        }

                        // A walk that takes no step and does not reach land leaves two points and
                        // is dropped here. lineLen gives the length of the line, and lines shorter
                        // than minWidth are skipped: with minWidth 5, a line of length 3.2 is not
                        // kept.
                        if (ptList.Count >= 3)
                        {
                            tLn = lineLen(ref ptList);
                            if (tLn < minWidth)
                                continue; // too short for a centerline 

                            // check for duplicates in the arrays
                            nTmp = endPt.x.ToString("0.00") + "   " + endPt.y.ToString("0.00");
                            if (cL.ContainsKey(nTmp))
                                continue;
                            Locs.Add(ptList);
                        }
                    }
                }

                // add the found lines to the file 
                foreach (var cTmp in Locs)
                {
                    if (cTmp is null)
                        continue;
                    if (cTmp.Count <= 1)
                        continue;
                    // Same record layout as the junction pieces: count plus one, the points, then
                    // the closing _dZero pair.
                    nOut.Write(cTmp.Count + 1);
                    foreach (var T in cTmp)
                    {
                        nOut.Write(T.x);
                        nOut.Write(T.y);
                    }

                    nOut.Write(_dZero);
                    nOut.Write(_dZero);
                    nSegs += 1;
                }

                Locs.Clear();

                if (isui)
                {
                    if (frmProg.cancelPressed)
                    {
                        tCommon.ET_WriteLogEntry("Centerlines (in water) Have Been Cancelled !", "Messages/Hydrography", false);
                        nSegs = 1000001;
                        return nSegs;
                    }
                    else
                        frmProg.updateProgress("Searching region boundaries", "", 4);
                }

                {
                    var loopTo9 = _tList.Count - 1;
                    for (int i = 0; i <= loopTo9; i++)
                    {
                        // Third pass: triangles with inDA above 0 and exactly one EdgeHull edge.
                        // qt is the edge after the hull edge and zt the one after that, so the
                        // line starts at the midpoints of the two non-hull edges, for example
                        // (1,0) and then (0,1), and walks on through zt.
                        if (_tList[i].he.v2 < 9 | _tList[i].he.nextHE.v2 < 9 | _tList[i].he.nextHE.nextHE.v2 < 9)
                            continue;
                        if (_tList[i].inDA <= 0)
                            continue;
                        var tr = _tList[i];
                        int nc = 0;
                        if (tr.he.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            nc += 1;
                        if (tr.he.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            nc += 1;
                        if (tr.he.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            nc += 1;
                        if (nc != 1)
                            continue;
                        // one edge of the triangle is a hull edge - find it ! and set the coordinates up 
                        clsHEdge qt;
                        if (tr.he.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            qt = tr.he.nextHE;
                        else if (tr.he.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            qt = tr.he.nextHE.nextHE;
                        else
                            qt = tr.he;
                        var ptList = new List<clsPoint>();
                        // add the first point to the list in the triangle
                        xTmp = (_vList[qt.v2 - 1].x + _vList[qt.twinHE.v2 - 1].x) / 2.0d;
                        yTmp = (_vList[qt.v2 - 1].y + _vList[qt.twinHE.v2 - 1].y) / 2.0d;
                        ptList.Add(new clsPoint(xTmp, yTmp, 0f));
                        clsHEdge zt = qt.nextHE;
                        xLoc = (_vList[zt.v2 - 1].x + _vList[zt.twinHE.v2 - 1].x) / 2.0d;
                        yLoc = (_vList[zt.v2 - 1].y + _vList[zt.twinHE.v2 - 1].y) / 2.0d;
                        ptList.Add(new clsPoint(xLoc, yLoc, 0f));
                        bool isFin = false;
                        // Only the two island rules carry this walk on. Any other neighbour,
                        // including one whose other two edges are both EdgeHull, ends it with no
                        // relabel and no end point.
                        while (!isFin)
                        {
                            if (zt.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & zt.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                // leads to an island do not add to the centerline guide 
                                zt.twinHE.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.IslandHull;
                                zt = zt.twinHE.nextHE; // sets us up for the next step
                            }
                            else if (zt.twinHE.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.Triangle & zt.twinHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.EdgeHull)
                            {
                                // leads to an island do not add to the centerline guide 
                                zt.twinHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.IslandHull;
                                zt = zt.twinHE.nextHE.nextHE; // sets us up for the next step
                            }
                            else
                            {
                                isFin = true;
                            }

                            if (!isFin)
                            {
                                xLoc = (_vList[zt.v2 - 1].x + _vList[zt.twinHE.v2 - 1].x) / 2.0d;
                                yLoc = (_vList[zt.v2 - 1].y + _vList[zt.twinHE.v2 - 1].y) / 2.0d;
                                ptList.Add(new clsPoint(xLoc, yLoc, 0f));
                            }
                        }

                        // There is no length filter here, and each line has at least the two
                        // starting midpoints, so every triangle that reaches this point gives one
                        // record below.
                        Locs.Add(ptList);
                    }
                }

                // add the found lines to the file 
                foreach (var kT in Locs)
                {
                    var cTmp = kT;
                    if (cTmp is null)
                        continue;
                    if (cTmp.Count > 1)
                    {
                        nOut.Write(cTmp.Count + 1);
                        foreach (var T in cTmp)
                        {
                            nOut.Write(T.x);
                            nOut.Write(T.y);
                        }

                        nOut.Write(_dZero);
                        nOut.Write(_dZero);
                        nSegs = nSegs + 1;
                    }
                }

                if (isui)
                {
                    if (frmProg.cancelPressed)
                    {
                        tCommon.ET_WriteLogEntry("Centerlines (in water) Have Been Cancelled !", "Messages/Hydrography", false);
                        nSegs = 1000001;
                        return nSegs;
                    }
                    else
                        frmProg.updateProgress("cleanup?", "", 5);
                }

                // finally cleanup the unused triangles and set them back to zero.
                for (int i = 0, loopTo10 = _tList.Count - 1; i <= loopTo10; i++)
                {
                    // Triangles outside the region, unvisited ones and water triangles go back to
                    // 0, while triangles with inDA above 0 keep their value. In those triangles
                    // only, IslandHull and LandHull edges are set back to EdgeHull on both
                    // half-edges.
                    if (_tList[i].he.v2 < 9 | _tList[i].he.nextHE.v2 < 9 | _tList[i].he.nextHE.nextHE.v2 < 9)
                        _tList[i].inDA = 0;
                    else if (_tList[i].inDA > 0)
                    {
                        var t = _tList[i];
                        var h = t.he;
                        if (h.edgeType == (int)clsHEdge.edgeTypes.IslandHull | h.edgeType == (int)clsHEdge.edgeTypes.LandHull)
                        {
                            h.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
                            h.twinHE.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
                        }

                        if (h.nextHE.edgeType == (int)clsHEdge.edgeTypes.IslandHull | h.nextHE.edgeType == (int)clsHEdge.edgeTypes.LandHull)
                        {
                            h.nextHE.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
                            h.nextHE.twinHE.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
                        }

                        if (h.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.IslandHull | h.nextHE.nextHE.edgeType == (int)clsHEdge.edgeTypes.LandHull)
                        {
                            h.nextHE.nextHE.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
                            h.nextHE.nextHE.twinHE.edgeType = (int)clsHEdge.edgeTypes.EdgeHull;
                        }
                    }
                    else
                        _tList[i].inDA = 0;
                }

                // On success the writer is closed, the form is hidden and the count is negated
                // before the return.
                nOut.Close();
                if (isui)
                    frmProg.Hide();
                nSegs = 0 - nSegs;
            }
            catch (Exception e)
            {
                // Any exception is logged with its message and the version string and is reported
                // as 1000099; records already written stay in the file.
                tCommon.ET_WriteLogEntry("Error: " + e.Message + tCommon.ET_GetVerString(), "Error in Centerline Detection", false);

                nSegs = 1000099;
            }
            finally
            {
                // Runs on every exit from the try, including the cancel returns, which skip the
                // Close and Hide above.
                nOut.Close();
            }

            return nSegs;
        }

        #endregion
    }
}
