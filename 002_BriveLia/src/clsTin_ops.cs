/*
 * Works on the triangulated surface held in _vList and _tList, linked by half-edges whose v2 is a
 * 1-based vertex number, so a vertex is read as _vList[v2 - 1]. trimLongEdgeTriangles flags
 * triangles reached inward across over-long edges by setting their inDA to -1. getTriCluster and
 * getClusterCrossSection walk a cluster of triangles and mark the edges they cross with edgeType
 * 1. modifyTriangleNetwork and locateOnSurface both start from getTriangleEnclosing, then insert a
 * point or interpolate a height. getSurfaceFlowPath strings together edge crossings from
 * getIntersectingEdge. splitTriangle and splitATriangle add a vertex inside a triangle and then
 * flip the surrounding edges where convexity_criterion is negative.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SelleNex {
    public partial class clsTin {
        /// <summary>
        /// Runs in two phases. First it gathers every qualifying edge longer than edgeLimit into a
        /// list sorted longest first. Then it repeatedly takes the longest edge, flags the triangle
        /// on its twin side, and queues that triangle's other two edges if they are also too long.
        /// In this way the trimming spreads inward one triangle at a time. Any exception ends the
        /// trimming silently, keeping whatever flags were already set.
        /// </summary>
        private void trimLongEdgeTriangles(double edgeLimit) {
            int i;
            List<clsHEdge> hEdgeStack = new List<clsHEdge>();
            // Kept in descending order of edgeLength, so index 0 is always the longest pending
            // edge.
            List<clsEdge> eList = new List<clsEdge>();
            bool finished;

            finished = false;

            try {
                // Create a sorted list of edges by length
                clsHEdge h, h0, hNext;
                clsVertex v;
                double length;

                // Search through the triangles around vertices 4 to 7
                for (i = 4; i <= 7; i++) {
                    v = _vList[i];
                    // The walk starts from the vertex's stored half-edge and takes one step into
                    // the next edge before testing anything.
                    h0 = v.he;
                    h = h0.nextHE; // Avoid boundary edge
                    finished = false;
                    while (finished == false) {
                        // The two v2 values are the two ends of h.nextHE. The edge is considered
                        // only when both end vertex numbers are 9 or more, so any edge touching
                        // vertices 1 to 8 is never trimmed.
                        if (!(h.nextHE.v2 < 9 | h.v2 < 9)) {
                            // Get the length
                            if (h.nextHE.edgeType == 0) {
                                hNext = h.nextHE;
                                length = hNext.edgeLength(ref _vList);
                                if (length > edgeLimit) {
                                    clsEdge newEdge = new clsEdge(hNext);
                                    newEdge.edgeLength = length;
                                    // Find its position in the sorted list
                                    bool placed = false;
                                    int j;
                                    // Inserts before the first strictly shorter entry. With
                                    // lengths [10, 6], a new 8 lands at index 1, giving [10, 8,
                                    // 6]. A new 6 finds nothing shorter, so it falls through and
                                    // is appended after the existing 6.
                                    for (j = 0; j <= (eList.Count - 1); j++) {
                                        if (newEdge.edgeLength > eList[j].edgeLength) {
                                            eList.Insert(j, newEdge);
                                            placed = true;
                                            break;
                                        }
                                    }

                                    if (placed == false) {
                                        eList.Add(newEdge);
                                    }
                                }
                            }
                        }

                        // The walk ends once the twin of the current edge is the starting
                        // half-edge. A walk that never comes back to it would keep looping.
                        if (h.twinHE == h0) {
                            // loop finished
                            finished = true;
                            break;
                        }

                        // Crosses to the neighbouring triangle through the twin and moves on to
                        // its next edge.
                        h = h.twinHE.nextHE;
                    }
                }

                // Now we have a sorted list of all edges longer than the limit.
                // Pop the top one and do the circle around it again.
                // Any edges still longer than the limit will be re-ordered in
                // the list as it is processed.
                clsHEdge hEdge, h1, h2;
                // Each pass takes the longest remaining edge, so long edges are always removed
                // before shorter ones queued later.
                while (eList.Count > 0) {
                    // Pop the top one
                    hEdge = eList[0].hEdge;

                    // Set the twin triangle to -1
                    hEdge.twinHE.triangle.inDA = -1;
                    // Marking both halves with type 4 means neither half passes the edgeType == 0
                    // test again. It also makes the triangle walks below treat this edge as a
                    // wall.
                    hEdge.edgeType = 4;
                    hEdge.twinHE.edgeType = 4;
                    eList.RemoveAt(0);

                    // Do the next edge
                    h1 = hEdge.twinHE.nextHE;
                    // h1 is one of the two remaining edges of the triangle just flagged. Its ends
                    // are h1.v2 and h1.twinHE.v2, and it gets the same vertex-number and edgeType
                    // filter as in the first phase.
                    if (!(h1.v2 < 9 | h1.twinHE.v2 < 9) && h1.edgeType == 0) {
                        length = h1.edgeLength(ref _vList);
                        // A queued h1 is taken later by the pop above, which then flags the
                        // triangle beyond h1.
                        if (length > edgeLimit) {
                            clsEdge newEdge = new clsEdge(h1);
                            newEdge.edgeLength = length;
                            bool placed = false;
                            int j;
                            for (j = 0; j <= (eList.Count - 1); j++) {
                                if (newEdge.edgeLength > eList[j].edgeLength) {
                                    eList.Insert(j, newEdge);
                                    placed = true;
                                    break;
                                }
                            }

                            if (placed == false) {
                                eList.Add(newEdge);
                            }
                        }
                    }

                    // Do the next edge
                    h2 = hEdge.twinHE.nextHE.nextHE;
                    // h2 is the third edge of the same flagged triangle and is treated exactly
                    // like h1.
                    if (!(h2.v2 < 9 | h2.twinHE.v2 < 9) && h2.edgeType == 0) {
                        length = h2.edgeLength(ref _vList);
                        if (length > edgeLimit) {
                            clsEdge newEdge = new clsEdge(h2);
                            newEdge.edgeLength = length;
                            bool placed = false;
                            int j;
                            for (j = 0; j <= (eList.Count - 1); j++) {
                                if (newEdge.edgeLength > eList[j].edgeLength) {
                                    eList.Insert(j, newEdge);
                                    placed = true;
                                    break;
                                }
                            }

                            if (placed == false) {
                                eList.Add(newEdge);
                            }
                        }
                    }
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Walks round a cluster of triangles starting from entry edge h0 and returns the edges
        /// that border triangles with inDA above 0, with h0 first. Triangles reached across an edge
        /// whose far side has inDA of 0 or less are absorbed: they get inDA 1 and the walk
        /// continues inside them. finished comes back true only when no triangle was absorbed, so a
        /// caller can repeat the call until the cluster stops growing. The call returns null if an
        /// exception occurs.
        /// </summary>
        private List<clsHEdge> getTriCluster(ref clsHEdge h0, ref bool finished) {
            bool finished2;
            clsHEdge h;
            List<clsHEdge> hEdgeStack = new List<clsHEdge>();

            finished2 = false;
            try {
                // Assumed true until the walk steps into a new triangle.
                finished = true;
                // entry edge
                h0.edgeType = 1;
                // Marking h0 as type 1 makes the walk treat the entry edge as a boundary it has
                // already crossed.
                hEdgeStack.Add(h0);
                h = h0.nextHE;
                while (!finished2) {
                    // An edge is unvisited only when both halves still have type 0. Any other type
                    // sends the walk to the perimeter branch below.
                    if (h.edgeType == 0 & h.twinHE.edgeType == 0) {
                        // The far triangle is already at positive depth, so this edge bounds the
                        // cluster. It is recorded and marked, and the walk goes on round the
                        // current triangle.
                        if (h.twinHE.triangle.inDA > 0) {
                            hEdgeStack.Add(h);
                            h.edgeType = 1;
                            h = h.nextHE;
                        } else {
                            // step down into the twin triangle, which is at depth 1
                            h.edgeType = 1;
                            h.twinHE.edgeType = 1;
                            // Marks both halves as crossed, then enters the twin triangle at the
                            // edge after the twin.
                            h = h.twinHE.nextHE;
                            h.triangle.inDA = 1;
                            finished = false;
                        }
                    } else {
                        // perimeter edge
                        switch (h.edgeType) {
                        // A crossed edge is seen again from its other side, so the walk steps back
                        // through the twin into the triangle it came from.
                        case 1:
                            h = h.twinHE.nextHE;
                            break;
                        // Any other type, such as the 4 set by trimLongEdgeTriangles, acts as a
                        // wall, and the walk turns to the next edge of the same triangle.
                        default:
                            h = h.nextHE;
                            break;
                        }
                    }

                    // Back at the entry edge means every edge of the cluster has been visited.
                    if (h == h0) {
                        finished2 = true;
                    }
                }

                return hEdgeStack;

            } catch (Exception) {
                return null;
            }
        }



        /// <summary>
        /// Follows the same cluster walk as getTriCluster, sharing its marking of edges as type 1
        /// and of absorbed triangles as inDA 1. Instead of edges, it returns the midpoints of the
        /// entry edge and of each edge leading to a triangle with positive inDA, all with z set to
        /// 0. The list follows walk order and starts with the entry edge midpoint. The result is
        /// null if an exception occurs.
        /// </summary>
        private List<clsPoint> getClusterCrossSection(ref clsHEdge h0) {
            bool finished = false;
            clsHEdge h = default(clsHEdge);
            List<clsPoint> cL = new List<clsPoint>();
            List<clsTriangle> hEList = new List<clsTriangle>();

            try {
                // Midpoint of h0's two end vertices, found through their 1-based numbers. For ends
                // at (0, 0) and (4, 2) the first point is (2, 1, 0).
                double px = (_vList[h0.v2 - 1].x + _vList[h0.twinHE.v2 - 1].x) / 2;
                double py = (_vList[h0.v2 - 1].y + _vList[h0.twinHE.v2 - 1].y) / 2;
                cL.Add(new clsPoint(px, py, 0));

                // Entry edge
                h0.edgeType = 1;
                h = h0.nextHE;

                while (!finished)
                {
                    // An edge whose halves are both type 0 is unvisited. If it borders a triangle
                    // with positive depth it is a crossing edge and its midpoint is recorded;
                    // otherwise the walk steps into the triangle beyond.
                    if ((h.edgeType == 0) & (h.twinHE.edgeType == 0)) {
                        if (h.twinHE.triangle.inDA > 0) {
                            // compute the point locations on the crossing edges
                            px = (_vList[h.v2 - 1].x + _vList[h.twinHE.v2 - 1].x) / 2;
                            py = (_vList[h.v2 - 1].y + _vList[h.twinHE.v2 - 1].y) / 2;
                            cL.Add(new clsPoint(px, py, 0));

                            // add the current edge to the list
                            h.edgeType = 1;
                            // move to next edge
                            h = h.nextHE;
                        } else {
                            // move into the twin triangle at depth 1
                            h.edgeType = 1;
                            h.twinHE.edgeType = 1;
                            h = h.twinHE.nextHE;
                            // The entered triangle joins the cluster at depth 1, so later edges
                            // leading to it count as crossing edges.
                            h.triangle.inDA = 1;
                        }
                    } else {
                        // perimeter edge
                        switch (h.edgeType) {
                        case 1:
                            // A crossed edge sends the walk back through its twin, while other
                            // marked types act as walls.
                            h = h.twinHE.nextHE;
                            break;
                        default:
                            h = h.nextHE;
                            break;
                        }
                    }

                    // finished with this triangle cluster and crossing edge list
                    if ((h == h0)) {
                        // Ends the loop once the walk returns to the entry half-edge.
                        finished = true;
                    }
                }

                return cL;

            } catch (Exception) {
                return null;
            }
        }



        /// <summary>
        /// Returns the vertex for (x, y, z), inserting it if needed. A point inside a triangle
        /// splits that triangle, and a point on an edge splits that edge. In both cases the new
        /// vertex is the last entry of _vList. A point on an existing vertex returns that vertex
        /// unchanged, keeping the old z. Returns null when nothing encloses the point, a split
        /// fails, or an exception is logged.
        /// </summary>
        private clsVertex modifyTriangleNetwork(double x, double y, float z) {
            bool success;
            clsPoint point = null;
            clsVertex v = null;
            clsVertex result = null;
            try {
                point = new clsPoint(x, y, z);

                clsHEdge h0;
                // The result may be a triangle, a half-edge or a vertex, and the type tested below
                // decides what to do.
                object o = getTriangleEnclosing(x, y);

                clsTriangle t = null;
                h0 = null;
                clsVertex v0 = null;

                if (o is clsTriangle) {
                    t = (clsTriangle)o;

                    if ((t != null)) {
                        // splitATriangle also flips the edges round the new vertex and updates
                        // _lastTriangle.
                        success = splitATriangle(point, ref t);
                        if (!success) {
                            return null;
                        }
                    }

                    // Relies on the split having appended the new vertex to the end of _vList.
                    v = _vList[(_vList.Count - 1)];
                } else if (o is clsHEdge) {
                    h0 = (clsHEdge)o;

                    if ((h0 != null)) {
                        success = splitAnEdge(point, ref h0);
                        if (!success) {
                            return null;
                        }
                    }

                    v = _vList[(_vList.Count - 1)];
                } else if (o is clsVertex) {
                    v0 = (clsVertex)o;
                    // Keeps _lastTriangle pointing at a triangle touching the matched vertex, as
                    // the split branches do for their new points.
                    _lastTriangle = v0.he.triangle;
                    v = v0;
                    // we don't need to add anything, as the vertex is there already
                } else {
                    // Reached for any other result, including null.
                    return null;
                }

                return v;
            } catch (Exception ex) {
                // Logs the failure without raising it further; the caller only receives null.
                tCommon.ET_WriteLogEntry("Unexpected error in modifyTriangleNetwork: " + ex.Message + tCommon.ET_GetVerString(), "modifyTriangleNetwork", false);
                result = null;
            }

            return result;
        }

        /// <summary>
        /// Finds where (x, y) lies and sets z to the surface height there. Inside a triangle the
        /// height comes from tinInterpolation, and on an edge from edgeInterpolation. On a vertex,
        /// x, y and z are all moved onto that vertex. Returns the enclosing triangle, half-edge or
        /// vertex, which is the kind of object getSurfaceFlowPath accepts, or null if nothing
        /// encloses the point or an error is logged.
        /// </summary>
        private object locateOnSurface(ref double x, ref double y, ref float z) {
            clsVertex v;

            object result;
            try {
                clsHEdge h;

                object o = getTriangleEnclosing(x, y);

                clsTriangle t = null;
                h = null;
                v = null;
                if (o is clsTriangle) {
                    t = (clsTriangle)o;

                    if ((t != null)) {
                        // z is passed by reference, so the caller's value is replaced with the
                        // interpolated height.
                        z = tinInterpolation(ref t, x, y);
                        _lastTriangle = t;
                    } else {
                        return null;
                    }
                } else if (o is clsHEdge) {
                    h = (clsHEdge)o;

                    if ((h != null)) {
                        z = edgeInterpolation(ref h, x, y);
                        // The edge's own triangle becomes the cached triangle.
                        _lastTriangle = h.triangle;
                    } else {
                        return null;
                    }
                } else if (o is clsVertex) {
                    v = (clsVertex)o;
                    // Snaps the caller's coordinates onto the vertex, so all three ref arguments
                    // may change.
                    x = v.x;
                    y = v.y;
                    z = v.z;
                    _lastTriangle = v.he.triangle;
                } else {
                    return null;
                }

                // Returns the located object itself so the caller knows which kind of element was
                // hit.
                result = o;
            } catch (Exception ex) {
                tCommon.ET_WriteLogEntry("Unexpected error in locateOnSurface: " + ex.Message + tCommon.ET_GetVerString(), "locateOnSurface", false);
                result = null;
            }

            return result;
        }

        // This is the guts of the more public methods computing paths up or down a surface
        // starting at a vertex and another starting on a triangle or edge

        private List<clsPoint> getSurfaceFlowPath(ref clsPoint seedPoints, ref clsPoint surfPoint, ref object v, ref object baseV) {
            // v is the start element (triangle, half-edge or vertex) and baseV is the element at
            // which the path should end. The list gathers the points returned by
            // getIntersectingEdge as the line through seedPoints and surfPoint is followed from
            // triangle to triangle. An empty list means the start already touches baseV. null
            // means no first crossing was found, or an exception occurred. A non-null v0 from
            // getIntersectingEdge means the path met a vertex, and the walk continues round that
            // vertex instead of across an edge.
            bool bStop;
            clsHEdge theEdge;
            List<clsPoint> cL = new List<clsPoint>();

            clsPoint newPoint = null;
            clsVertex v0;
            clsHEdge h0 = null;
            clsTriangle th;
            clsVertex currentV = null;
            theEdge = null;
            v0 = null;

            clsVertex v1 = null;
            clsVertex v2 = null;
            clsVertex v3 = null;
            bStop = false;

            try {
                if (v is clsTriangle) {
                    th = (clsTriangle)v;
                    theEdge = th.he;
                    // baseV is an object, so these == tests compare references only.
                    if (baseV == theEdge | baseV == theEdge.nextHE | baseV == theEdge.nextHE.nextHE) {
                        return cL;
                    }

                    // On the boundary?
                    if (baseV == theEdge.twinHE | baseV == theEdge.nextHE.twinHE | baseV == theEdge.nextHE.nextHE.twinHE) {
                        // a point on the boundary
                        return cL;
                    }

                    // Vertex numbers are 1-based, hence the - 1.
                    v1 = _vList[theEdge.v2 - 1];
                    v2 = _vList[theEdge.nextHE.v2 - 1];
                    v3 = _vList[theEdge.nextHE.nextHE.v2 - 1];
                    if (baseV == v1 | baseV == v2 | baseV == v3) {
                        return cL;
                    }

                    // we know that v is a triangle
                    // start out with an intersection point on one of the 3 edges
                    v0 = null;
                    // Tries each of the triangle's three edges in turn until one is crossed,
                    // leaving theEdge on the edge that was crossed.
                    newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);
                    if (newPoint == null) {
                        theEdge = theEdge.nextHE;
                        newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);

                        if (newPoint == null) {
                            theEdge = theEdge.nextHE;
                            newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);
                        }
                    }
                } else if (v is clsHEdge) {
                    h0 = (clsHEdge)v;

                    // For an edge start, the stop test covers both adjacent triangles, their edges
                    // and twins, and the four vertices around the edge.
                    if (baseV == h0.triangle | baseV == h0.twinHE.triangle) {
                        // a point in a triangle adjacent to the start point returns nothing
                        return cL;
                    }

                    // is this the edge we are looking for?
                    if (baseV == h0.twinHE) {
                        return cL;
                    }

                    // is the first vertex on any of the surrounding triangles?
                    if (baseV == h0.nextHE | baseV == h0.nextHE.twinHE) {
                        return cL;
                    }
                    if (baseV == h0.nextHE.nextHE | baseV == h0.nextHE.nextHE.twinHE) {
                        return cL;
                    }
                    if (baseV == h0.twinHE.nextHE | baseV == h0.twinHE.nextHE.twinHE) {
                        return cL;
                    }
                    if (baseV == h0.twinHE.nextHE.nextHE | baseV == h0.twinHE.nextHE.nextHE.twinHE) {
                        return cL;
                    }

                    // or the second vertex, either triangle
                    v1 = _vList[h0.v2 - 1];
                    v2 = _vList[h0.nextHE.v2 - 1];
                    v3 = _vList[h0.nextHE.nextHE.v2 - 1];
                    if (baseV == v1 | baseV == v2 | baseV == v3) {
                        return cL;
                    }

                    // v3 is reused for the vertex of the twin triangle that is not on h0.
                    v3 = _vList[h0.twinHE.nextHE.v2 - 1];
                    if (baseV == v3) {
                        return cL;
                    }

                    // we know that v is an Edge
                    // start out with an intersection point on one of the edges
                    v0 = null;
                    // Tries the other two edges of h0's triangle first, then those of the twin
                    // triangle.
                    theEdge = h0.nextHE;
                    newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);
                    if (newPoint == null) {
                        theEdge = theEdge.nextHE;
                        newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);

                        if (newPoint == null) {
                            // now try the triangle opposite
                            theEdge = h0.twinHE.nextHE;
                            newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);

                            if (newPoint == null) {
                                theEdge = theEdge.nextHE;
                                newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);
                            }
                        }
                    }
                } else if (v is clsVertex) {
                    // we start from a vertex and move down the surface
                    // the first point is a vertex on the TIN
                    currentV = (clsVertex)v;

                    // enumerate all of the triangles adjacent to the vertex
                    h0 = currentV.he.twinHE.nextHE;
                    // theEdge moves round the vertex one triangle at a time; reaching h0 again
                    // means every triangle around it was tried.
                    theEdge = h0;

                    // Test to see if we are on any of the surrounding triangles
                    clsPoint startPoint = new clsPoint(currentV.x, currentV.y, currentV.z);
                    // The crossing for a vertex start is searched from the vertex position itself
                    // rather than from seedPoints.
                    bool found = false;
                    while (!found) {
                        if (baseV == theEdge.triangle) {
                            return cL;
                        }
                        if (baseV == theEdge | baseV == theEdge.twinHE) {
                            return cL;
                        }
                        if (baseV == theEdge.nextHE | baseV == theEdge.nextHE.twinHE) {
                            return cL;
                        }
                        if (baseV == theEdge.nextHE.nextHE | baseV == theEdge.nextHE.nextHE.twinHE) {
                            return cL;
                        }
                        // Only two vertices are compared because the third corner of each triangle
                        // is currentV itself.
                        v1 = _vList[theEdge.v2 - 1];
                        v2 = _vList[theEdge.nextHE.nextHE.v2 - 1];
                        if (baseV == v1 | baseV == v2) {
                            return cL;
                        }

                        // Once a crossing is found, theEdge stays on that edge and the loop ends.
                        newPoint = getIntersectingEdge(startPoint, surfPoint, ref theEdge, ref v0);
                        if (newPoint == null) {
                            // Don't check the same edge twice!
                            theEdge = theEdge.nextHE.twinHE.nextHE;
                        } else {
                            found = true;
                        }

                        // No triangle around the start vertex leads anywhere, so there is no path.
                        if (!found & theEdge == h0) {
                            return null;
                        }
                    }
                }

                // Also covers a triangle or edge start where none of the tried edges was crossed.
                if (newPoint == null) {
                    return null;
                }

                // The first crossing is always kept before any stop test in the main loop.
                cL.Add(newPoint);

                // Each pass adds at most one point. A stop found by the adjacency checks leaves
                // the newest point out.
                while (!(bStop == true)) {
                    // When v0 is null the last crossing was a plain edge crossing.
                    if (v0 == null) {
                        // the path crosses an edge; look into the triangle opposite
                        if (baseV == theEdge.twinHE.triangle) {
                            bStop = true;
                        } else if (baseV == _vList[theEdge.twinHE.nextHE.v2 - 1]) {
                            // The vertex beyond theEdge, in the triangle on its twin side.
                            bStop = true;
                        } else if (baseV == theEdge.nextHE | baseV == theEdge.nextHE.twinHE) {
                            bStop = true;
                        } else if (baseV == theEdge.nextHE.nextHE | baseV == theEdge.nextHE.nextHE.twinHE) {
                            bStop = true;
                        } else {
                            // Moves into the twin triangle and tries its two edges other than the
                            // one just crossed.
                            theEdge = theEdge.twinHE.nextHE;
                            // This call may set v0 if the crossing hits a vertex, which switches
                            // the next pass to the vertex branch.
                            newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);
                            if (newPoint == null) {
                                theEdge = theEdge.nextHE;
                                newPoint = getIntersectingEdge(seedPoints, surfPoint, ref theEdge, ref v0);
                            }
                            // leaving by neither edge, the path ends in this triangle
                            bStop = newPoint == null;
                        }
                    } else {
                        // the path passes through a vertex; visit all of its triangles
                        currentV = v0;
                        // Walks round the vertex the path reached, with the same stop tests as the
                        // vertex start above.
                        h0 = currentV.he.twinHE.nextHE;
                        theEdge = h0;

                        // Test to see if we are on any of the surrounding triangles
                        clsPoint vertexPoint = new clsPoint(currentV.x, currentV.y, currentV.z);
                        bool found2 = false;
                        do {
                            if (baseV == theEdge.triangle) {
                                bStop = true;
                                break;
                            }
                            if (baseV == theEdge | baseV == theEdge.twinHE) {
                                bStop = true;
                                break;
                            }
                            if (baseV == theEdge.nextHE | baseV == theEdge.nextHE.twinHE) {
                                bStop = true;
                                break;
                            }
                            if (baseV == theEdge.nextHE.nextHE | baseV == theEdge.nextHE.nextHE.twinHE) {
                                bStop = true;
                                break;
                            }
                            v1 = _vList[theEdge.v2 - 1];
                            v2 = _vList[theEdge.nextHE.nextHE.v2 - 1];
                            if (baseV == v1 | baseV == v2) {
                                bStop = true;
                                break;
                            }

                            // The next crossing is searched from the vertex position; v0 is
                            // updated by reference.
                            newPoint = getIntersectingEdge(vertexPoint, surfPoint, ref theEdge, ref v0);
                            if (newPoint == null) {
                                // Don't check the same edge twice!
                                theEdge = theEdge.nextHE.twinHE.nextHE;
                            } else {
                                found2 = true;
                            }

                            // A full turn with nothing found stops the path. A crossing found on
                            // the first triangle also lands here, with bStop kept false.
                            if (theEdge == h0) {
                                // no triangle around the vertex leads on: the path ends at it
                                bStop = !found2;
                                break;
                            }
                        } while (!(found2 == true));
                    }

                    // newPoint may still hold a value from an earlier pass, so the stop flag is
                    // checked as well.
                    if (!bStop & newPoint != null) {
                        cL.Add(newPoint);
                    }
                }
            } catch (Exception) {
                return null;
            }

            return cL;
        }


        /// <summary>
        /// Inserts v inside t, turning t into three triangles: t is reused and two new triangles
        /// are appended to _tList. Three pairs of half-edges join the new vertex to the corners.
        /// With original edges h1 a→b, h2 b→c and h3 c→a, the triangles become (h1, h6, h4), (h2,
        /// h5, h6t) and (h3, h4t, h5t). Returns the last of these, or null after logging an error.
        /// </summary>
        private clsTriangle splitTriangle(ref clsTriangle t, ref clsVertex v) {
            try {
                clsHEdge h1; // the edge with t on the left
                clsHEdge h2, h3;
                clsHEdge h4, h4t, h5, h5t, h6, h6t; // the newly created edges
                int triangleDepth; // for neighbours

                // Set up the references with h1 at the centre
                h1 = t.he;
                h2 = h1.nextHE;
                h3 = h2.nextHE;
                // The two new triangles copy t's depth.
                triangleDepth = t.inDA;

                // Add the new vertex
                _vList.Add(v);
                // vN is the new vertex's 1-based number. After 20 vertices, v becomes vertex 21.
                int vN = _vList.Count;

                // Add new triangles
                _tList.Add(new clsTriangle());
                // Count - 2 is the triangle holding h2 and Count - 1 the one holding h3; later
                // steps rely on this order.
                _tList.Add(new clsTriangle());

                // create the new edges
                h4 = new clsHEdge(vN, h1.nextHE.nextHE.v2);
                // The second constructor argument is the end vertex, so h4 runs from vN to the
                // start of h1, the corner a.
                h4t = new clsHEdge(h1.nextHE.nextHE.v2, vN);
                h4.nextHE = h1;
                h4.twinHE = h4t;
                h4.triangle = t;

                // h6 runs from b, the end of h1, to the new vertex.
                h6t = new clsHEdge(vN, h1.v2);
                h6 = new clsHEdge(h1.v2, vN);
                h6.nextHE = h4;
                h6.twinHE = h6t;
                h6.triangle = t;

                // h5 runs from c, the end of h2, to the new vertex.
                h5t = new clsHEdge(vN, h2.v2);
                h5 = new clsHEdge(h2.v2, vN);

                // create the new triangles
                h4t.nextHE = h5t;
                // h4t, h5t and h3 form the second new triangle: a→vN, vN→c, c→a.
                h4t.twinHE = h4;
                h4t.triangle = _tList[_tList.Count - 1];

                h6t.nextHE = h2;
                h6t.twinHE = h6;
                h6t.triangle = _tList[_tList.Count - 2];

                h5t.nextHE = h3;
                h5t.twinHE = h5;
                h5t.triangle = _tList[_tList.Count - 1];

                h5.nextHE = h6t;
                h5.twinHE = h5t;
                h5.triangle = _tList[_tList.Count - 2];

                // rearrange the original triangle...
                h1.nextHE = h6;
                // Relinking the original edges last keeps h1.nextHE.nextHE usable while the new
                // edges are built.
                h2.nextHE = h5;
                h3.nextHE = h4t;

                // Fix up the triangles
                t.he = h1;

                {
                    // Each new triangle's he points at the original edge it keeps.
                    var tNew = _tList[_tList.Count - 2];
                    tNew.he = h2;
                    tNew.inDA = triangleDepth;
                }

                {
                    var tNew = _tList[_tList.Count - 1];
                    tNew.he = h3;
                    tNew.inDA = triangleDepth;
                }

                h2.triangle = _tList[_tList.Count - 2];
                h3.triangle = _tList[_tList.Count - 1];

                // The new vertex stores a half-edge that ends at it, the same rule that
                // splitATriangle keeps when it flips edges.
                _vList[vN - 1].he = h4t;

                // The triangle made of h3, h4t and h5t.
                return _tList[_tList.Count - 1];
            } catch (Exception ex) {
                tCommon.ET_WriteLogEntry("Unexpected error in splitTriangle: " + ex.Message + tCommon.ET_GetVerString(), "splitTriangle", false);
                return null;
            }
        }

        /// <summary>
        /// Splits t0 at p through splitTriangle, then turns round the new vertex and checks each
        /// edge opposite it. Where convexity_criterion gives a negative value for the quad formed
        /// with the neighbouring triangle, that edge is flipped. Returns false if the split fails
        /// or an exception is logged.
        /// </summary>
        private bool splitATriangle(clsPoint p, ref clsTriangle t0) {
            bool finished;

            try {
                clsVertex vNew = new clsVertex(p.x, p.y, p.z);

                clsTriangle t1 = splitTriangle(ref t0, ref vNew);
                if ((t1 == null)) {
                    return false;
                } else {
                    // The triangle returned by splitTriangle becomes the cached search start.
                    _lastTriangle = t1;
                }

                finished = false;

                // check the new vertices for convexity
                clsHEdge h0 = _vList[_vList.Count - 1].he.twinHE;
                // h starts on the twin of the new vertex's half-edge, which leaves the new vertex.
                // h1 is then the edge opposite it.
                clsHEdge h = h0;

                do {
                    clsHEdge h1;
                    h1 = h.nextHE;

                    // Is this an external edge?
                    if ((h1.twinHE) == null) {
                        // look for the next edge
                        h = h1.nextHE.twinHE;
                        // An outside edge has no neighbour to flip with, so the walk turns to the
                        // next triangle round the vertex.
                        if (h == h0) {
                            finished = true;
                        }

                        // continue jumps to the loop condition, so finished is still checked.
                        continue;
                    }

                    // is the edge a non-boundary outside edge?
                    if (h1.edgeType == 0 & h1.twinHE.edgeType == 0 & h1.index == 0 & h1.twinHE.index == 0) {
                        // check if the quad is convex - if not, then name switching is imminent...
                        clsTriangle tav;
                        // Around h1, m is its start, a its end, n the new vertex and b the vertex
                        // across h1 in the neighbouring triangle.
                        tav = h.triangle;
                        int m = h1.nextHE.nextHE.v2;
                        int a = h1.v2;
                        int n = h1.nextHE.v2;
                        clsHEdge h2 = h1.twinHE;
                        clsTriangle tbv = h2.triangle;
                        int b = h1.twinHE.nextHE.v2;

                        // get the vertices
                        clsVertex am = _vList[m - 1];
                        clsVertex aa = _vList[a - 1];
                        clsVertex an = _vList[n - 1];
                        clsVertex ab = _vList[b - 1];

                        double d;
                        // The vertices go in by reference, so the call can replace them.
                        d = convexity_criterion(ref am, ref aa, ref an, ref ab);

                        // Writes the four vertices back, keeping any replacement made by the call.
                        _vList[m - 1] = am;
                        _vList[a - 1] = aa;
                        _vList[n - 1] = an;
                        _vList[b - 1] = ab;

                        // A negative result swaps diagonal m–a for n–b. h stays on the edge from
                        // the new vertex to m, so the new edge opposite the vertex is checked on
                        // the next pass.
                        if (d < 0) {
                            clsHEdge c41 = h1.nextHE;
                            clsHEdge c42 = c41.nextHE;
                            clsHEdge c13 = h2.nextHE;
                            clsHEdge c23 = c13.nextHE;

                            // After the flip h1 no longer ends at a, so a vertex that stored h1
                            // must take another half-edge that ends at it.
                            if ((_vList[h1.v2 - 1].he) == h1) {
                                _vList[h1.v2 - 1].he = h1.nextHE.twinHE;
                            }

                            if ((_vList[h2.v2 - 1].he) == h2) {
                                _vList[h2.v2 - 1].he = h2.nextHE.twinHE;
                            }

                            // h1 becomes b→n inside tav, with c42 (n→m) and c13 (m→b).
                            h1.v2 = n;
                            h1.nextHE = c42;
                            c42.nextHE = c13;
                            c13.nextHE = h1;

                            c13.triangle = tav;
                            tav.he = h1;

                            // h2 becomes n→b inside tbv, with c23 (b→a) and c41 (a→n).
                            h2.v2 = b;
                            h2.nextHE = c23;
                            c23.nextHE = c41;
                            c41.nextHE = h2;
                            c41.triangle = tbv;
                            tbv.he = c41;
                        } else {
                            // No flip is needed, so the walk moves on to the next triangle round
                            // the new vertex and stops once it is back at h0.
                            h = h1.nextHE.twinHE;
                            if (h == h0) {
                                finished = true;
                            }
                        }
                    } else {
                        h = h1.nextHE.twinHE;
                        if (h == h0) {
                            finished = true;
                        }
                    }
                } while (!(finished == true));

                // Reached once the walk has gone all the way round the new vertex.
                return true;
            } catch (Exception ex) {
                tCommon.ET_WriteLogEntry("Unexpected error in splitAtriangle: " + ex.Message + tCommon.ET_GetVerString(), "splitAtriangle", false);
                return false;
            }
        }
    }
}
