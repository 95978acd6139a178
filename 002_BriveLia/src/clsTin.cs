/*
 * Exports parts of a triangulated network, stored as half-edges, to binary files: selected nodes,
 * selected edges, and a concave outline of the triangles in use. All three methods read the shared
 * vertex list _vList and each triangle's inDA flag, which marks triangles that are in use. Vertex
 * numbers in half-edges are 1-based, which is why every lookup subtracts one. wEdges marks each
 * half-edge it writes through index, and wConcaveHull clears inDA on the triangles it prunes, so
 * both leave the network changed for later calls. Each method can drive a frmRun progress form and
 * logs caught errors. Success returns zero or a negative number, a user cancel returns 1000001,
 * and a caught exception returns 1000099.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using static BriveLia.tCommon;

namespace SelleNex
{
    public partial class clsTin
    {
        /// <summary>
        /// Writes one record per qualifying vertex. When bType is false, a vertex qualifies if any
        /// triangle around it is in use. When bType is true, it qualifies only if no neighbour
        /// across an in-use edge is higher (peak, type 1) or none is lower (pit, type 2). bNoFlat
        /// decides whether a neighbour at the same height disqualifies the vertex. The return value
        /// is minus the number of records written.
        /// </summary>
        public int wNodes(string outFileName, bool bType, bool bNoFlat, ref frmRun frmProg)
        {
            int dnodes = 0;
            int divVL = 0;
            bool bUseProgress;
            BinaryWriter bOut;
            bool bDone, bWrite, bNoneHigher, bNoneLower;
            clsVertex vTarget;
            clsVertex vNeighbour = null;
            // The file is opened before the try, so a failure to create it is not caught here and
            // reaches the caller.
            bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create));
            int eType = 0;
            int nodes = 0;
            eType = 0;
            bWrite = false;
            bUseProgress = false;
            int nIndex;
            clsHEdge heEnd, heRun;
            int ret;

            try
            {
                if (frmProg != null)
                {
                    bUseProgress = true;
                }

                if (bUseProgress)
                {
                    // dnodes and divVL are passed by reference to tCommon.ComputeDecimalScale and
                    // then used as the progress range and the polling interval.
                    tCommon.ComputeDecimalScale(ref _dnodes, ref dnodes, ref divVL);
                    frmProg.initStep("Checking for nodes", "", 0, dnodes, divVL);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // -- traverse the points
                for (nIndex = 0; nIndex <= checked(_vList.Count - 1); nIndex++)
                {
                    if (bUseProgress)
                    {
                        // Progress is polled every divVL vertices visited.
                        if (nIndex % divVL == 0)
                        {
                            // -- did the user request that we stop working?
                            if (frmProg.cancelPressed)
                            {
                                ET_WriteLogEntry("wNodes - user stopped processing", "infoMsg", false);
                                // Returning from inside the try still runs the finally block, so
                                // the partly written file is closed.
                                ret = 1000001;
                                return ret;
                            }

                            frmProg.updateProgress("", "", nIndex);
                        }
                    }

                    // -- the first four vertices are skipped
                    if (nIndex <= 3)
                    {
                        continue;
                    }

                    vTarget = _vList[nIndex];
                    bDone = false;
                    bWrite = false;
                    // Rotation uses heRun.nextHE.twinHE, which keeps the target as the half-edge's
                    // end vertex, so the loop visits every half-edge ending at the target until it
                    // returns to heEnd.
                    heEnd = vTarget.he;
                    heRun = heEnd;
                    bNoneHigher = true;
                    bNoneLower = true;
                    // Vertices whose z equals the _zNAN marker are neither tested nor written.
                    if (vTarget.z == _zNAN)
                    {
                        continue;
                    }

                    // -- go around the node until it is ruled out or the circuit is closed
                    while (!bDone)
                    {
                        if (bType)
                        {
                            // An edge counts only when the triangle on at least one of its sides
                            // is in use. Edges lying wholly outside the used area are stepped
                            // over.
                            if (heRun.triangle.inDA != 0 | heRun.twinHE.triangle.inDA != 0)
                            {
                                // heRun ends at the target, so the end vertex of its twin is the
                                // neighbour at the other end of the edge.
                                vNeighbour = _vList[checked(heRun.twinHE.v2 - 1)];

                                if (bNoFlat)  // -- a level neighbour rules the node out
                                {
                                    if (vNeighbour.z != _zNAN)
                                    {
                                        // Example: a target at z 10 with neighbours at 8 and 12
                                        // clears both flags, and the walk stops without writing.
                                        // With bNoFlat, a neighbour at 10 also clears both flags.
                                        if (vTarget.z > vNeighbour.z)
                                        {
                                            bNoneLower = false;
                                        }
                                        else if (vTarget.z < vNeighbour.z)
                                        {
                                            bNoneHigher = false;
                                        }
                                        else if (vTarget.z == vNeighbour.z)
                                        {
                                            bNoneLower = false;
                                            bNoneHigher = false;
                                        }
                                    }

                                    if (!bNoneHigher & !bNoneLower)
                                    {
                                        bWrite = false;
                                        bDone = true;
                                    }
                                }
                                else // -- level neighbours are ignored
                                {
                                    // Example without bNoFlat: a target at z 10 with neighbours at
                                    // 10 and 8 clears only bNoneLower. The level neighbour is
                                    // ignored, and the vertex is written as type 1.
                                    if (vNeighbour.z != _zNAN)
                                    {
                                        if (vTarget.z > vNeighbour.z)
                                        {
                                            bNoneLower = false;
                                        }
                                        else if (vTarget.z < vNeighbour.z)
                                        {
                                            bNoneHigher = false;
                                        }
                                    }

                                    if (!bNoneHigher & !bNoneLower)
                                    {
                                        bWrite = false;
                                        bDone = true;
                                    }
                                }
                            }

                            heRun = heRun.nextHE.twinHE;
                            if (heRun == heEnd) // back to where we started
                            {
                                // If no qualifying edge had a neighbour with data, both flags are
                                // still true, so the vertex is written.
                                if (bNoneHigher | bNoneLower)
                                {
                                    bWrite = true;
                                }
                                else
                                {
                                    bWrite = false;
                                }
                                bDone = true;
                            }
                        }
                        else // -- a node that touches a triangle in use is written
                        {
                            // In this mode the first in-use triangle found ends the walk. eType is
                            // not set on this path, so it stays 0 for every record.
                            if (heRun.triangle.inDA != 0)
                            {
                                bWrite = true;
                                bDone = true;
                            }
                            else
                            {
                                heRun = heRun.nextHE.twinHE;
                            }

                            if (heRun == heEnd)
                            {
                                bDone = true;
                            }
                        }
                    } // End of traverse loop

                    if (bWrite)
                    {
                        if (bType)
                        {
                            // bNoneHigher is tested first, so a vertex with both flags true is
                            // written as type 1.
                            if (bNoneHigher)
                            {
                                eType = 1;
                            }
                            else if (bNoneLower)
                            {
                                eType = 2;
                            }
                        }

                        // Record layout: the int type code followed by the vertex's x, y and z
                        // values.
                        bOut.Write(eType);
                        bOut.Write(vTarget.x);
                        bOut.Write(vTarget.y);
                        bOut.Write(vTarget.z);

                        nodes = checked(nodes + 1);
                    }
                } // End of for nIndex loop

                if (bUseProgress) { frmProg.Hide(); }
                bOut.Close();

                // When no vertex qualifies, the result is 0, which is still not a cancel or error
                // code.
                ret = checked(0 - nodes); // -- return the negative node count to signal success
            }
            catch (Exception errTrap)
            {
                ET_WriteLogEntry("Error in wNodes: " + errTrap.Message + ET_GetVerString(), "infoMsg", false);
                ret = 1000099;
            }
            finally
            {
                // Runs on every path out of the try, including the cancel return and the error
                // path.
                bOut.Close();
            }

            return ret;
        }

        /// <summary>
        /// Writes each edge of each in-use triangle once, filtered by the edge type named in
        /// sOption. The return value is minus the number of edges written. There is no cancel
        /// check, and the progress form only shows and hides.
        /// </summary>
        public int wEdges(string outFileName, string sOption, ref frmRun frmProg)
        {
            BinaryWriter bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create));
            bool bUseProgress;
            clsHEdge heRun;
            clsTriangle tRun;
            int edgeTotal = 0;
            bool bUseVTarget, bUseAll;
            int edgeType = 0;
            // -- sOption is the user selection for edge types to write to file
            int i;
            int ret;

            bUseProgress = false;
            bUseVTarget = false;
            bUseAll = false;
            edgeTotal = 0;
            try
            {
                if (frmProg != null)
                {
                    bUseProgress = true;
                }
                if (bUseProgress)
                {
                    frmProg.initStep("Checking for edges", "", 1, 2, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // -- get the edge characteristics
                if (Operators.CompareString(sOption, "Break (1)", false) == 0)
                {
                    edgeType = 0;
                }
                else if (Operators.CompareString(sOption, "Wall (1)", false) == 0)
                {
                    edgeType = 1;
                }
                else if (Operators.CompareString(sOption, "Flush (2)", false) == 0)
                {
                    edgeType = 2;
                }

                for (i = 0; i <= checked(_tList.Count - 1); i++)
                {
                    tRun = _tList[i];
                    bUseVTarget = false;
                    bUseAll = false;

                    if (tRun.inDA != 0)
                    {
                        heRun = tRun.he;
                        // An edge is written only while its half-edge index is still 0. Writing it
                        // sets index to -1 on both twins, so the neighbouring triangle skips the
                        // shared edge. These marks are not reset here, so a later call on the same
                        // network skips edges that were already written.
                        if ((Operators.CompareString(sOption, "All", false) == 0 | heRun.edgeType == edgeType) & heRun.index == 0)
                        {
                            bOut.Write(edgeType);
                            // Each record is the type code, then the start vertex (the twin's end)
                            // as x, y, z, then the end vertex as x, y, z.
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].x);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].y);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].z);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].x);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].y);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].z);
                            heRun.index = -1;
                            heRun.twinHE.index = -1;

                            edgeTotal = checked(edgeTotal + 1);
                        }// End of edgeType test block

                        // -- there are two more edges to each triangle; written edges are marked so none is written twice

                        // -- add the next edge
                        heRun = heRun.nextHE; // -- stepping around in a triangle
                        // Same test and record as for the first half-edge, applied to the
                        // triangle's second side.
                        if ((Operators.CompareString(sOption, "All", false) == 0 | heRun.edgeType == edgeType) & heRun.index == 0)
                        {
                            bOut.Write(edgeType);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].x);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].y);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].z);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].x);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].y);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].z);
                            heRun.index = -1;
                            heRun.twinHE.index = -1;

                            edgeTotal = checked(edgeTotal + 1);
                        } // End of edgeType test block

                        // -- add the next edge
                        heRun = heRun.nextHE; // -- stepping around in a triangle
                        // Third and last side of the triangle. After it, nextHE would lead back to
                        // tRun.he.
                        if ((Operators.CompareString(sOption, "All", false) == 0 | heRun.edgeType == edgeType) & heRun.index == 0)
                        {
                            bOut.Write(edgeType);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].x);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].y);
                            bOut.Write(_vList[checked(heRun.twinHE.v2 - 1)].z);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].x);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].y);
                            bOut.Write(_vList[checked(heRun.v2 - 1)].z);
                            heRun.index = -1;
                            heRun.twinHE.index = -1;

                            edgeTotal = checked(edgeTotal + 1);
                        } // End of edgeType Test block

                    } // End of inDA Test block

                } // End of for i loop over tList

                if (bUseProgress) { frmProg.Hide(); }
                bOut.Close();

                ret = checked(0 - edgeTotal); // -- return the negative edge count to signal success
            }
            catch (Exception errTrap)
            {
                ET_WriteLogEntry("Error in wEdges: " + errTrap.Message + ET_GetVerString(), "infoMsg", false);
                ret = 1000099;
            }
            finally
            {
                bOut.Close();
            }

            return ret;
        }

        /// <summary>
        /// Builds a concave outline by pruning boundary triangles whose outer edge is longer than
        /// dDist, longest edge first. Pruned triangles have inDA set to 0, so the network is
        /// changed. The outline is then walked again and written as a point count followed by x, y
        /// pairs. A successful run returns -1. Cancel is checked only between passes.
        /// </summary>
        public int wConcaveHull(double dDist, string outFileName, ref frmRun frmProg)
        {
            bool bUseProgress;
            List<clsHEdge> heOutList = new List<clsHEdge>();
            int records;
            List<clsEdge> lOutList = new List<clsEdge>();

            records = 0;
            bUseProgress = false;

            int j;
            bool bCompleteLoop;
            BinaryWriter bOut;
            double dEdgeLength;
            int vConcaveCross;
            int vRun;
            clsHEdge heRef;
            clsHEdge heWalk;
            clsEdge eTEMP;
            bool bInserted;
            bool bBlocked;
            bool bCircuitDone;
            clsHEdge heStartEval;
            clsHEdge heEnd;
            clsEdge eTEMP2;
            bool bInsertedThe3rd;
            clsEdge eTEMP3;
            clsHEdge heExposed;
            int Item;
            int ret;

            try
            {
                if (frmProg != null)
                {
                    bUseProgress = true;
                }
                if (bUseProgress)
                {
                    frmProg.initStep("Building initial boundary", "", 1, 3, 1);
                    frmProg.Show();
                    Application.DoEvents();
                }

                // The walk starts from a half-edge that ends on the outline of the data triangles
                // (the hull's own triangles lie between the two frames).
                heRef = outlineEdge(); // -- step once only to add the first node
                // vConcaveCross is the vertex where the outline walks start and where they are
                // detected as closed.
                vConcaveCross = heRef.v2;
                vRun = vConcaveCross;

                // -- step to the first outside edge
                while (!(heRef.triangle.inDA == 0 & heRef.twinHE.triangle.inDA > 0))
                {
                    // twinHE.nextHE.nextHE rotates around the half-edge's end vertex. The loop
                    // stops at a half-edge whose own triangle is out of use while its twin's
                    // triangle is in use, that is, an edge on the outline.
                    heRef = heRef.twinHE.nextHE.nextHE;
                }

                // -- length test for the first step
                dEdgeLength = heRef.edgeLength(ref _vList);
                // -- add the edge to the list and keep going
                if (dEdgeLength > dDist)
                {
                    // The stored half-edge is the inside twin, whose triangle is the candidate for
                    // pruning.
                    eTEMP = new clsEdge(heRef.twinHE);
                    eTEMP.edgeLength = dEdgeLength;
                    lOutList.Add(eTEMP);
                }

                //// -- loop around the boundary creating the working list
                bCompleteLoop = false;

                // The twin ends at the edge's other vertex, so the walk continues from there along
                // the outline.
                heWalk = heRef.twinHE;

                while (true)
                {
                    // -- test for the next outside edge
                    while (!(heWalk.triangle.inDA == 0 & heWalk.twinHE.triangle.inDA > 0))
                    {
                        heWalk = heWalk.twinHE.nextHE.nextHE;
                    }

                    // -- match end via vertexnumber
                    vRun = heWalk.v2;
                    // Reaching the start vertex again means every outline edge has been considered
                    // once.
                    if (vRun == vConcaveCross)
                    {
                        // -- sweep is complete
                        bCompleteLoop = true;
                        break;
                    }

                    // -- length of the segment for testing
                    dEdgeLength = heWalk.edgeLength(ref _vList);
                    // -- add the edge to the list, longest first, and keep going
                    if (dEdgeLength > dDist)
                    {
                        eTEMP = new clsEdge(heWalk.twinHE);
                        eTEMP.edgeLength = dEdgeLength;
                        bInserted = false;

                        // The list is kept longest first. Example: with lengths 9 and 5 stored, a
                        // new 7 goes in at position 1. A new 5 goes after the existing 5, because
                        // only a strictly longer edge is inserted ahead.
                        for (j = 0; j <= checked(lOutList.Count - 1); j++)
                        {
                            if (eTEMP.edgeLength > lOutList[j].edgeLength)
                            {
                                lOutList.Insert(j, eTEMP);
                                bInserted = true;
                                break;
                            }
                        }

                        if (!bInserted)
                        {
                            lOutList.Add(eTEMP);
                        }
                    }

                    // -- step on for the next hedge
                    heWalk = heWalk.twinHE;
                }// End of 1st pass loop

                if (bUseProgress)
                {
                    if (frmProg.cancelPressed)
                    {
                        ET_WriteLogEntry("wConcaveHull - user stopped processing", "infoMsg", false);
                        ret = 1000001;
                        return ret;
                    }
                    frmProg.updateProgress("Building initial boundary", "", 2);
                }

                //// -- remove triangles behind the longest edges until none is left to test
                while (lOutList.Count > 0)
                {
                    // -- get the largest edge
                    heRef = lOutList[0].hEdge;

                    // heRef runs from a to b inside its triangle, so nextHE ends at the third
                    // vertex c, opposite the long edge. The rotation below goes around c.
                    heStartEval = heRef.nextHE;
                    heEnd = heStartEval;
                    bBlocked = false;
                    bCircuitDone = false;

                    // heStartEval shares heRef's triangle, so an edge whose triangle is already
                    // pruned is discarded here.
                    if (heEnd.triangle.inDA <= 0)
                    {
                        bBlocked = true;
                        bCircuitDone = true;
                    }

                    // -- go around the 3rd vertex, every triangle there has to be in use still
                    while (!bCircuitDone)
                    {
                        // If any triangle around c is out of use, c already touches the outline.
                        // Removing this triangle would then make the outline meet itself at c, so
                        // the edge is dropped instead.
                        heEnd = heEnd.twinHE.nextHE.nextHE;
                        if (heEnd == heStartEval)
                        {
                            bCircuitDone = true;
                        }
                        else if (heEnd.triangle.inDA <= 0)
                        {
                            bBlocked = true;
                            bCircuitDone = true;
                        }
                    }

                    if (bBlocked)
                    {
                        lOutList.RemoveAt(0);
                        continue;
                    }

                    // The edge leaves the list whether or not its triangle is pruned, so each
                    // entry is processed once and the loop ends when the list is empty.
                    lOutList.RemoveAt(0);

                    // -- prune the current triangle
                    heRef.triangle.inDA = 0;

                    // -- check the edge in the up direction
                    heExposed = heRef.nextHE.twinHE;
                    // The twin of the side ending at c is now exposed on the outline and becomes a
                    // candidate if it is long enough.
                    dEdgeLength = heExposed.edgeLength(ref _vList);
                    if (dEdgeLength > dDist)
                    {
                        eTEMP2 = new clsEdge(heExposed);
                        eTEMP2.edgeLength = dEdgeLength;
                        bInserted = false;

                        for (j = 0; j <= checked(lOutList.Count - 1); j++)
                        {
                            if (eTEMP2.edgeLength > lOutList[j].edgeLength)
                            {
                                lOutList.Insert(j, eTEMP2);
                                bInserted = true;
                                break;
                            }
                        }

                        if (!bInserted)
                        {
                            lOutList.Add(eTEMP2);
                        }
                    } // conditional based on dDist

                    // -- check the edge in the down direction
                    heExposed = heRef.nextHE.nextHE.twinHE;
                    // The twin of the side from c back to heRef's start is the second newly
                    // exposed edge. It is inserted in length order like the first.
                    dEdgeLength = heExposed.edgeLength(ref _vList);
                    if (dEdgeLength > dDist)
                    {
                        eTEMP3 = new clsEdge(heExposed);
                        eTEMP3.edgeLength = dEdgeLength;
                        bInsertedThe3rd = false;
                        for (j = 0; j <= checked(lOutList.Count - 1); j++)
                        {
                            if (eTEMP3.edgeLength > lOutList[j].edgeLength)
                            {
                                lOutList.Insert(j, eTEMP3);
                                bInsertedThe3rd = true;
                                break;
                            }
                        }
                        if (!bInsertedThe3rd)
                        {
                            lOutList.Add(eTEMP3);
                        }
                    } // conditional based on dDist
                } // second pass loop

                if (bUseProgress)
                {
                    if (frmProg.cancelPressed)
                    {
                        ET_WriteLogEntry("wConcaveHull - user stopped processing", "infoMsg", false);
                        ret = 1000001;
                        return ret;
                    }
                    frmProg.updateProgress("Eliminating triangles", "", 3);
                }

                // -- collect the outside edges, starting at the first boundary vertex
                heRef = _vList[checked(vConcaveCross - 1)].he;
                // After pruning, the outline is found again from the start vertex's stored
                // half-edge, using the same rotation test as in the first pass.
                while (!(heRef.triangle.inDA == 0 & heRef.twinHE.triangle.inDA > 0))
                {
                    heRef = heRef.twinHE.nextHE.nextHE;
                }
                // Half-edges are collected in walk order. Each one's end vertex becomes one
                // outline point.
                heOutList.Add(heRef);

                heWalk = heRef.twinHE;
                bCompleteLoop = false;
                while (true)
                {
                    // -- step until we find an outside edge
                    while (!(heWalk.triangle.inDA == 0 & heWalk.twinHE.triangle.inDA > 0))
                    {
                        heWalk = heWalk.twinHE.nextHE.nextHE;
                    }

                    // The walk ends when it returns to vConcaveCross, so that vertex's closing
                    // edge is not added twice.
                    vRun = heWalk.v2;
                    if (vRun == vConcaveCross)
                    {
                        bCompleteLoop = true;
                        break;
                    }

                    heOutList.Add(heWalk);
                    heWalk = heWalk.twinHE;
                }

                // This file is created only after both passes, so a cancel leaves no file behind.
                bOut = new BinaryWriter(File.Open(outFileName, FileMode.Create));

                // -- tell the reader how many points follow, the last 2 points are zero
                bOut.Write(checked(heOutList.Count + 2));

                // Only x and y are written for each outline point. z is not part of this file.
                for (Item = 0; Item <= checked(heOutList.Count - 1); Item++)
                {
                    bOut.Write(_vList[checked(heOutList[Item].v2 - 1)].x);
                    bOut.Write(_vList[checked(heOutList[Item].v2 - 1)].y);
                }

                // -- write the zero size edge parts
                bOut.Write(_dZero);
                bOut.Write(_dZero);
                bOut.Write(_dZero);
                bOut.Write(_dZero);
                // records only goes from 0 to 1, so a successful run returns -1 whatever
                // the outline length.
                records = checked(records + 1);

                // -- close the output writer
                bOut.Close();
                if (bUseProgress) { frmProg.Hide(); }

                ret = checked(0 - records);
            }
            catch (Exception errTrap)
            {
                // Errors are logged and reported as 1000099. No finally block closes the writer in
                // this method.
                ET_WriteLogEntry("Error in wConcaveHull: " + errTrap.Message + ET_GetVerString(), "infoMsg", false);
                ret = 1000099;
            }
            return ret;
        }
    }
}
