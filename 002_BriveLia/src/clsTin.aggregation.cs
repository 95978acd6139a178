using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
namespace SelleNex
{
	public partial class clsTin
	{
		/// <summary>
		/// Aggregates triangles into polygons and writes each polygon's rings to outFileName.
		/// Returns the negated polygon count on success (e.g. 7 polygons gives -7), 1000001 on
		/// cancel and 1000099 on any exception. frmProg may be null, in which case no progress is
		/// shown and cancellation is never checked.
		/// </summary>
		public int wAggregatePolygons(string outFileName, double aggTol, ref frmRun frmProg)
		{
			// FileMode.Create truncates an existing file.
			BinaryWriter binWriter = new BinaryWriter(File.Open(outFileName, FileMode.Create));
			bool runFromApp = false;

			clsTriangle t, nextT;
			bool keepGoing, found;
			int connectS;
			List<clsTriangle> tList = new List<clsTriangle>();

			keepGoing = false;
			t = null;
			nextT = null;
			runFromApp = false;
			connectS = 0;
			int lastErrorReturn = 0;
			try
			{
				if (frmProg != null)
				{
					runFromApp = true;
				}

				if (runFromApp)
				{
					frmProg.initStep("Initializing 'Aggregate Polygons' process...", "ETt's analysis step 'Aggregate Polygons'.", 1, 5, 1);
					frmProg.Show();
					System.Windows.Forms.Application.DoEvents();
				}

				//Step 1 - Clear any prior work, if applicable
				for (int i = 0; i <= (_tList.Count - 1); i++)
				{
					// inDA is the per-triangle state used by every step: 0 is unvisited, -1 is
					// hull-reachable, 1 is flood-filled, 2 is dissolved, -2 is already in a ring.
					_tList[i].inDA = 0;
				}

				//find con.imp border - use it in next step
				List<clsTriangle> hullL = new List<clsTriangle>();
				// Breadth-first walk over the triangle that owns vertex 1's half-edge. Triangles
				// reachable across edges of type 0 are marked -1 so the hole search below skips
				// them. Triangles with a type-2 edge are not marked and not walked through.
				t = _vList[1].he.triangle;
				hullL.Add(t);
				t.inDA = -1;
				do
				{
					if (t.he.twinHE != null)
					{
						if ((t.he.twinHE.edgeType == 0) & (t.he.twinHE.triangle.inDA == 0))
						{
							nextT = t.he.twinHE.triangle;
							//make sure it isn't border
							if (!((nextT.he.edgeType == 2) | (nextT.he.nextHE.edgeType == 2) | (nextT.he.nextHE.nextHE.edgeType == 2)))
							{
								t.he.twinHE.triangle.inDA = -1;
								hullL.Add(t.he.twinHE.triangle);
							}
						}
					}
					if (t.he.nextHE.twinHE != null)
					{
						if ((t.he.nextHE.twinHE.edgeType == 0) & (t.he.nextHE.twinHE.triangle.inDA == 0))
						{
							nextT = t.he.nextHE.twinHE.triangle;
							//make sure it isn't border
							if (!((nextT.he.edgeType == 2) | (nextT.he.nextHE.edgeType == 2) | (nextT.he.nextHE.nextHE.edgeType == 2)))
							{
								t.he.nextHE.twinHE.triangle.inDA = -1;
								hullL.Add(t.he.nextHE.twinHE.triangle);
							}
						}
					}
					if (t.he.nextHE.nextHE.twinHE != null)
					{
						if ((t.he.nextHE.nextHE.twinHE.edgeType == 0) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 0))
						{
							nextT = t.he.nextHE.nextHE.twinHE.triangle;
							//make sure it isn't border
							if (!((nextT.he.edgeType == 2) | (nextT.he.nextHE.edgeType == 2) | (nextT.he.nextHE.nextHE.edgeType == 2)))
							{
								t.he.nextHE.nextHE.twinHE.triangle.inDA = -1;
								hullL.Add(t.he.nextHE.nextHE.twinHE.triangle);
							}
						}
					}
					// hullL is used as a FIFO queue. The current triangle is always at index 0, so
					// removing it here advances to the next one.
					hullL.RemoveAt(0);
					if (hullL.Count > 0)
					{
						t = hullL[0];
					}
				} while (hullL.Count > 0);

				//flood-fill the regions that start at triangles touching con.imp edges
				for (int j = 0; j <= (_tList.Count - 1); j++)
				{
					// Triangles with any vertex id at or below _initNum are excluded here and in
					// later steps.
					if ((_tList[j].he.v2 > _initNum) & (_tList[j].he.nextHE.v2 > _initNum) & (_tList[j].he.nextHE.nextHE.v2 > _initNum))
					{
						// A flood only starts from a triangle that touches at least one edge of
						// type greater than 0.
						if ((_tList[j].he.edgeType > 0) | (_tList[j].he.nextHE.edgeType > 0) | (_tList[j].he.nextHE.nextHE.edgeType > 0))
						{
							t = _tList[j];
							if (t.inDA == 0)  //find an unprocessed hole candidate
							{
								tList.Add(t);
								nextT = t;
								t.inDA = 1;
								keepGoing = true;
								while (keepGoing)
								{
									// twinHE is dereferenced without a null check, unlike the hull
									// walk, so every type-0 edge reached here must have a twin.
									if ((t.he.edgeType == 0) & (t.he.twinHE.triangle.inDA == 0))
									{
										t.he.twinHE.triangle.inDA = 1;
										tList.Add(t.he.twinHE.triangle);
									}
									if ((t.he.nextHE.edgeType == 0) & (t.he.nextHE.twinHE.triangle.inDA == 0))
									{
										t.he.nextHE.twinHE.triangle.inDA = 1;
										tList.Add(t.he.nextHE.twinHE.triangle);
									}
									if ((t.he.nextHE.nextHE.edgeType == 0) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 0))
									{
										t.he.nextHE.nextHE.twinHE.triangle.inDA = 1;
										tList.Add(t.he.nextHE.nextHE.twinHE.triangle);
									}
									// Same FIFO pattern as the hull walk. The loop ends when the
									// queue empties, and every triangle reached keeps inDA 1.
									tList.RemoveAt(0);
									if (tList.Count > 0)
									{
										t = tList[0];
									}
									else
									{
										keepGoing = false;
									}
								}
							}
						}
					}
				}
				// Hull marks are cleared so that only flood-filled triangles (inDA 1) stay
				// distinguished from unvisited ones (0) in steps 2 and 3.
				for (int j = 0; j <= (_tList.Count - 1); j++)
				{
					if (_tList[j].inDA == -1)
					{
						_tList[j].inDA = 0;
					}
				}

				if (runFromApp)
				{
					if (frmProg.cancelPressed)
					{
						tCommon.ET_WriteLogEntry("'Aggregate Polygons' process cancelled by user.", "aggregatePolygons", false);
						// 1000001 is the cancel code. The same block repeats before each later
						// step.
						lastErrorReturn = 1000001;
						return lastErrorReturn;
					}
					frmProg.updateProgress("Aggregating redundant con.imp edges...", "", 2);
				}
				//Step 2 - Identify and dissolve redundant con.imp edges
				//need to get rid of redundant con.imps - these were previously barriers
				t = null;
				for (int j = 0; j <= (_tList.Count - 1); j++)
				{
					if ((_tList[j].he.v2 > _initNum) & (_tList[j].he.nextHE.v2 > _initNum) & (_tList[j].he.nextHE.nextHE.v2 > _initNum))
					{
						if (_tList[j].inDA == 0)  //find an unprocessed hole candidate
						{
							t = _tList[j];
							connectS = 0;
							// connectS is reused as the count of this triangle's twin edges with
							// type greater than 0, so it ranges from 0 to 3.
							if ((t.he.twinHE.edgeType > 0) | (t.he.nextHE.twinHE.edgeType > 0) | (t.he.nextHE.nextHE.twinHE.edgeType > 0))
							{
								if (t.he.twinHE.edgeType > 0)
								{
									connectS = connectS + 1;
								}
								if (t.he.nextHE.twinHE.edgeType > 0)
								{
									connectS = connectS + 1;
								}
								if (t.he.nextHE.nextHE.twinHE.edgeType > 0)
								{
									connectS = connectS + 1;
								}
								// When all three neighbours lie across con.imp edges, the triangle
								// is an isolated sliver. All six half-edges are cleared so it
								// dissolves into its surroundings.
								if (connectS == 3)
								{
									t.inDA = 2;
									t.he.edgeType = 0;
									t.he.nextHE.edgeType = 0;
									t.he.nextHE.nextHE.edgeType = 0;
									t.he.twinHE.edgeType = 0;
									t.he.nextHE.twinHE.edgeType = 0;
									t.he.nextHE.nextHE.twinHE.edgeType = 0;
								}
								else if (connectS == 2)
								{
									// With two con.imp sides, only the one free side is measured.
									// That side becomes a barrier (2) when it is shorter than
									// aggTol, and the con.imp sides are dissolved.
									if (t.he.twinHE.edgeType == 0)
									{
										if (t.he.edgeLength(ref _vList) < aggTol)
										{
											t.inDA = 2;
											t.he.edgeType = 2;
											t.he.nextHE.edgeType = 0;
											t.he.nextHE.nextHE.edgeType = 0;
											t.he.nextHE.twinHE.edgeType = 0;
											t.he.nextHE.nextHE.twinHE.edgeType = 0;
										}
									}
									else if (t.he.nextHE.twinHE.edgeType == 0)
									{
										if (t.he.nextHE.edgeLength(ref _vList) < aggTol)
										{
											t.inDA = 2;
											t.he.nextHE.edgeType = 2;
											t.he.edgeType = 0;
											t.he.nextHE.nextHE.edgeType = 0;
											t.he.twinHE.edgeType = 0;
											t.he.nextHE.nextHE.twinHE.edgeType = 0;
										}
									}
									else if (t.he.nextHE.nextHE.twinHE.edgeType == 0)
									{
										if (t.he.nextHE.nextHE.edgeLength(ref _vList) < aggTol)
										{
											t.inDA = 2;
											t.he.nextHE.nextHE.edgeType = 2;
											t.he.edgeType = 0;
											t.he.nextHE.edgeType = 0;
											t.he.twinHE.edgeType = 0;
											t.he.nextHE.twinHE.edgeType = 0;
										}
									}
								}
								else if (connectS == 1)
								{
									// With one con.imp side, both other sides must be shorter than
									// aggTol. Taking the Max means, for example, that sides of 3.0
									// and 4.5 with aggTol 4.0 fail the test.
									if ((t.he.twinHE.edgeType > 0) & (t.he.nextHE.twinHE.edgeType == 0) & (t.he.nextHE.nextHE.twinHE.edgeType == 0))
									{
										double a = t.he.nextHE.edgeLength(ref _vList);
										double b = t.he.nextHE.nextHE.edgeLength(ref _vList);
										double c = Math.Max(a, b);
										if (c < aggTol)
										{
											t.he.nextHE.edgeType = 2;
											t.he.nextHE.nextHE.edgeType = 2;
											t.he.twinHE.edgeType = 0;
											t.inDA = 2;
										}
									}
									else if ((t.he.twinHE.edgeType == 0) & (t.he.nextHE.twinHE.edgeType > 0) & (t.he.nextHE.nextHE.twinHE.edgeType == 0))
									{
										double a = t.he.edgeLength(ref _vList);
										double b = t.he.nextHE.nextHE.edgeLength(ref _vList);
										double c = Math.Max(a, b);
										if (c < aggTol)
										{
											t.he.edgeType = 2;
											t.he.nextHE.nextHE.edgeType = 2;
											t.he.nextHE.twinHE.edgeType = 0;
											t.inDA = 2;
										}
									}
									else if ((t.he.twinHE.edgeType == 0) & (t.he.nextHE.twinHE.edgeType == 0) & (t.he.nextHE.nextHE.twinHE.edgeType > 0))
									{
										double a = t.he.edgeLength(ref _vList);
										double b = t.he.nextHE.edgeLength(ref _vList);
										double c = Math.Max(a, b);
										if (c < aggTol)
										{
											t.he.edgeType = 2;
											t.he.nextHE.edgeType = 2;
											t.he.nextHE.nextHE.twinHE.edgeType = 0;
											t.inDA = 2;
										}
									}
								}
							}
						}
					}
				}


				//Step 3 - Reconnect
				if (runFromApp)
				{
					if (frmProg.cancelPressed)
					{
						tCommon.ET_WriteLogEntry("'Aggregate Polygons' process cancelled by user.", "aggregatePolygons", false);
						lastErrorReturn = 1000001;
						return lastErrorReturn;
					}
					frmProg.updateProgress("Reconnecting barriers that were previously redundant...", "", 3);
				}
				for (int j = 0; j <= (_tList.Count - 1); j++)
				{
					if ((_tList[j].he.v2 > _initNum) & (_tList[j].he.nextHE.v2 > _initNum) & (_tList[j].he.nextHE.nextHE.v2 > _initNum))
					{
						if (_tList[j].inDA == 0) //process only unprocessed triangles
						{
							t = _tList[j];
							// A triangle whose three twins are all con.imp is set to 2 but kept
							// out of the checks below during this pass, because the else-if tests
							// inDA as it was on entry.
							if ((t.he.twinHE.edgeType > 0) & (t.he.nextHE.twinHE.edgeType > 0) & (t.he.nextHE.nextHE.twinHE.edgeType > 0))  //look for all-con.imp (middle of hole)
							{
								t.inDA = 2;   //put out of the way for later.
								t.he.twinHE.edgeType = 0;
								t.he.nextHE.twinHE.edgeType = 0;
								t.he.nextHE.nextHE.twinHE.edgeType = 0;
							}
						}
						else if (_tList[j].inDA == 2)  //process triangles in the path of the hole (fill-in spaces)
						{
							t = _tList[j];
							// A dissolved triangle touching exactly one flood-filled neighbour is
							// a dead end. The edge toward that neighbour becomes a barrier and the
							// triangle returns to 0.
							if ((t.he.twinHE.triangle.inDA == 1) & (t.he.nextHE.twinHE.triangle.inDA == 0) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 0))  //only 1 path out = funnel hole
							{
								t.inDA = 0;
								t.he.twinHE.edgeType = 2;
								t.he.nextHE.edgeType = 0;
								t.he.nextHE.nextHE.edgeType = 0;
							}
							else if ((t.he.twinHE.triangle.inDA == 0) & (t.he.nextHE.twinHE.triangle.inDA == 1) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 0))  //only 1 path out = funnel hole
							{
								t.inDA = 0;
								t.he.nextHE.twinHE.edgeType = 2;
								t.he.edgeType = 0;
								t.he.nextHE.nextHE.edgeType = 0;
							}
							else if ((t.he.twinHE.triangle.inDA == 0) & (t.he.nextHE.twinHE.triangle.inDA == 0) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 1))  //only 1 path out = funnel hole
							{
								t.inDA = 0;
								t.he.nextHE.nextHE.twinHE.edgeType = 2;
								t.he.edgeType = 0;
								t.he.nextHE.edgeType = 0;
							}
							else if ((t.he.twinHE.triangle.inDA == 1) & (t.he.nextHE.twinHE.triangle.inDA == 1) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 0))  //2 paths out = simple corner
							{
								t.inDA = 0;
								t.he.twinHE.edgeType = 2;
								t.he.nextHE.twinHE.edgeType = 2;
								t.he.nextHE.nextHE.edgeType = 0;
							}
							else if ((t.he.twinHE.triangle.inDA == 0) & (t.he.nextHE.twinHE.triangle.inDA == 1) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 1))  //2 paths out = simple corner
							{
								t.inDA = 0;
								t.he.edgeType = 0;
								t.he.nextHE.twinHE.edgeType = 2;
								t.he.nextHE.nextHE.twinHE.edgeType = 2;
							}
							else if ((t.he.twinHE.triangle.inDA == 1) & (t.he.nextHE.twinHE.triangle.inDA == 0) & (t.he.nextHE.nextHE.twinHE.triangle.inDA == 1))  //2 paths out = simple corner
							{
								t.inDA = 0;
								t.he.nextHE.edgeType = 0;
								t.he.twinHE.edgeType = 2;
								t.he.nextHE.nextHE.twinHE.edgeType = 2;
							}
						}
					}
				}

				List<clsHEdge> cEs = new List<clsHEdge>(); //contiguous run of edges (in a set)
				clsHEdge e = null;                         //a specific edge e.g. this edge - used in code
				clsHEdge eN = null;                        //next edge in the chain - used in code
				clsHEdge eP = null;                        //first edge in the chain - used in code
				clsHEdge tE = null;                        //edge on the far side of the current edge
				List<clsHEdge> bEs = null;                 //contiguous border edges (ids bound ring parts)
				keepGoing = false;
				int oID = 0;
				int eC = 0;	//eC is number of points written for the polygon
				int gen = 0;   //count of edges passed without growing the ring
				if (runFromApp)
				{
					if (frmProg.cancelPressed)
					{
						tCommon.ET_WriteLogEntry("'Aggregate Polygons' process cancelled by user.", "aggregatePolygons", false);
						lastErrorReturn = 1000001;
						return lastErrorReturn;
					}
					frmProg.updateProgress("Re-introducing con.imp edges to aggregation polygons...", "", 4);
				}
				//Step 4 - Assign con.imp edges within each polygon. Ignore border and non-agg'd triangles
				for (int i = 0; i <= (_tList.Count - 1); i++)
				{
					// keepGoing is not reset per triangle, so the previous triangle's value
					// carries over. This is harmless only because the inner while always ends with
					// it false.
					if ((_tList[i].he.v2 > _initNum) & (_tList[i].he.nextHE.v2 > _initNum) & (_tList[i].he.nextHE.nextHE.v2 > _initNum))
					{
						if (_tList[i].inDA > 0)
						{
							t = _tList[i];
							cEs = new List<clsHEdge>();
							cEs.Add(t.he);
							cEs.Add(t.he.nextHE);
							cEs.Add(t.he.nextHE.nextHE);
							connectS = 2;
							// A triangle is seeded once (inDA > 0, then set to -2) and its three
							// half-edges start the ring. connectS starts at 2, the last of them.
							t.inDA = -2;  //used to prevent processing the same triangle twice
							keepGoing = true;
						}
						if (!keepGoing)
						{
							continue;
						}
						gen = 0;
						while (keepGoing)
						{
							e = cEs[connectS];
							//look for triangles attached by way of existing edges, likely agg'd polygon edges
							if (e.twinHE.triangle.inDA > 0)
							{
								tE = cEs[connectS].twinHE;
								t = tE.triangle;	//triangle on far side of this edge
								if (t.inDA > 0)
								{
									// If the far triangle's next edge is the twin of the previous
									// chain edge, the two share a vertex. The chain folds back by
									// one instead of growing, which keeps cEs a simple closed
									// loop.
									int prevIdx = (connectS > 0) ? connectS - 1 : cEs.Count - 1;
									if (cEs[prevIdx].twinHE == tE.nextHE)
									{
										//move back an earlier edge in the chain of edges
										cEs[connectS] = tE.nextHE.nextHE;
										cEs.RemoveAt(prevIdx);
										if (connectS > 0)
										{
											connectS = connectS - 1;
										}
									}
									else
									{
										//append to the chain of edges
										cEs[connectS] = tE.nextHE;
										if (connectS == (cEs.Count - 1))
										{
											eP = cEs[0];
											// Appending at the end of the list must also check the
											// wrap to cEs[0], because the ring is cyclic.
											if (tE.nextHE.nextHE.twinHE == eP)
											{
												//close a loop in the ring
												cEs.Remove(eP);
												connectS = connectS - 1;
											}
											else
											{
												connectS = connectS + 1;
												cEs.Insert(connectS, tE.nextHE.nextHE);
											}
										}
										else
										{
											eN = cEs[connectS + 1];
											if (tE.nextHE.nextHE.twinHE == eN)
											{
												cEs.Remove(eN);
											}
											else
											{
												connectS = connectS + 1;
												cEs.Insert(connectS, tE.nextHE.nextHE);
											}
										}
									}
									//reset counter and set this triangle as processed
									gen = 0;
									t.inDA = -2;
								}
								else
								{
									if (connectS == (cEs.Count - 1))
									{
										connectS = 0;
									}
									else
									{
										connectS = connectS + 1;
									}
								}
							}
							else
							{
								if (connectS == (cEs.Count - 1))
								{
									connectS = 0;
								}
								else
								{
									connectS = connectS + 1;
								}
								// gen counts consecutive edges with nothing to absorb. Once it
								// exceeds the ring length, a full lap has passed with no growth
								// and the ring is final.
								gen = gen + 1;
							}
							if (gen > cEs.Count)
							{
								keepGoing = false;
							}
						}
						//Step 4A - Add edges to the ring for this polygon (con.imp means not aggregated by ET)
						for (int j = 0; j <= cEs.Count - 1; j++)
						{
							e = cEs[j];
							e.edgeType = 2;
						}

						//Step 5 - Assign border edges
						bEs = new List<clsHEdge>();
						Dictionary<int, List<clsHEdge>> bELXd = new Dictionary<int, List<clsHEdge>>();  //contiguous border edges keyed by their end vertex
						found = false;
						while (cEs.Count > 0)
						{
							e = cEs[0];
							// Edges whose twin is already 2 are treated as internal barriers. Only
							// the other edges form boundary runs, each keyed by the v2 of its last
							// edge, so a later run starting at that vertex can be chained onto it.
							if (e.twinHE.edgeType != 2)	//use only border (non-con.imp) edges
							{
								if (found)
								{
									bEs.Add(e);
								}
								else
								{
									//continue a run of border edges that ends at this edge's start vertex
									if (bELXd.ContainsKey(e.twinHE.v2))
									{
										bEs = bELXd[e.twinHE.v2];
										bELXd.Remove(e.twinHE.v2);
										bEs.Add(e);
										found = true;
									}
									else
									{
										//start a new list of border edges (contiguous)
										bEs = new List<clsHEdge>();
										bEs.Add(e);
										found = true;
									}
								}
							}
							else   //process found contiguous border edges
							{
								if (found)
								{
									bELXd.Add(bEs[bEs.Count - 1].v2, bEs);   //add the completed contiguous border edge list to the dictionary object
									bEs = new List<clsHEdge>();              //reset the contiguous border edge container
									found = false;
								}
							}
							cEs.RemoveAt(0);
						}
						if (bEs.Count > 0)
						{
							// The trailing run is kept only when its end vertex is not already a
							// key. If it is, this run is dropped and not written.
							if (!bELXd.ContainsKey(bEs[bEs.Count - 1].v2))	//Last segment
							{
								bELXd.Add(bEs[bEs.Count - 1].v2, bEs);
							}
						}

						//Step 5A - Find the run of border edges that starts the ring
						int startEdgeId = 0;
						int lastKey = 0;
						clsVertex v = null;
						eC = 0;
						// With several runs, the first run found to contain no other run's end
						// vertex (as judged by insideRing) is chosen, and it is written first. If none
						// qualifies, the last key visited is used.
						if (bELXd.Count > 1)
						{
							foreach (var ring in bELXd)
							{
								lastKey = ring.Key;
								// Keys are 1-based vertex ids, hence the -1 when indexing _vList.
								v = _vList[lastKey - 1];
								found = false;
								foreach (var other in bELXd)
								{
									if (other.Key != lastKey)
									{
										bEs = other.Value;
										if (insideRing(ref v, ref bEs))
										{
											startEdgeId = other.Key;
											found = true;
											break;
										}
									}
								}
								if (!found)
								{
									startEdgeId = lastKey;
									break;
								}
							}
							if (startEdgeId == 0)
							{
								startEdgeId = lastKey;
							}
						}

						//total points for polygon (each run plus its separator, plus the closing separator)
						foreach (var w in bELXd)
						{
							bEs = w.Value;
							// Each run writes its point count plus one (0,0) separator, and one
							// more separator closes the polygon. For example, runs of 4 and 3
							// points give 4+1 + 3+1 + 1 = 10.
							eC = eC + bEs.Count + 1;
						}
						eC = eC + 1;
						// The record layout is an int count, then that many (x, y) double pairs,
						// with (_dZero, _dZero) marking run and polygon ends.
						binWriter.Write(eC);
						if (bELXd.Count > 1)
						{
							bEs = bELXd[startEdgeId];  //start at specific run of edges in the ring
							for (int k = 0; k <= (bEs.Count - 1); k++)
							{
								binWriter.Write(_vList[bEs[k].v2 - 1].x);	//write X
								binWriter.Write(_vList[bEs[k].v2 - 1].y);	//write Y
							}
							binWriter.Write(_dZero);
							binWriter.Write(_dZero);
						}
						foreach (var w in bELXd)
						{
							if (w.Key != startEdgeId)
							{
								bEs = w.Value;
								for (int k = 0; k <= (bEs.Count - 1); k++)
								{
									binWriter.Write(_vList[bEs[k].v2 - 1].x);
									binWriter.Write(_vList[bEs[k].v2 - 1].y);
								}
								binWriter.Write(_dZero);
								binWriter.Write(_dZero);
							}
						}
						binWriter.Write(_dZero);
						binWriter.Write(_dZero);
						oID = oID + 1;
					}
				}
				if (runFromApp)
				{
					if (frmProg.cancelPressed)
					{
						tCommon.ET_WriteLogEntry("'Aggregate Polygons' process cancelled by user.", "aggregatePolygons", false);
						lastErrorReturn = 1000001;
						return lastErrorReturn;
					}
					frmProg.updateProgress("Finalizing 'Aggregate Polygons' process...", "", 5);
				}
				//Step 6 - Reset datasets
				for (int j = 0; j <= (_tList.Count - 1); j++)
				{
					if ((_tList[j].he.v2 > _initNum) & (_tList[j].he.nextHE.v2 > _initNum) & (_tList[j].he.nextHE.nextHE.v2 > _initNum))
					{
						// Every non-zero working state (-2, -1, 2) collapses to 1. Any remaining
						// edge type greater than 0 is made a symmetric barrier (2) on both
						// half-edges.
						if ((_tList[j].inDA < 0) | (_tList[j].inDA > 1))
						{
							_tList[j].inDA = 1;
						}
						if (_tList[j].inDA > 0)
						{
							t = _tList[j];
							e = t.he;
							if (e.edgeType > 0)
							{
								e.edgeType = 2;
								e.twinHE.edgeType = 2;
							}
							if (e.nextHE.edgeType > 0)
							{
								e.nextHE.edgeType = 2;
								e.nextHE.twinHE.edgeType = 2;
							}
							if (e.nextHE.nextHE.edgeType > 0)
							{
								e.nextHE.nextHE.edgeType = 2;
								e.nextHE.nextHE.twinHE.edgeType = 2;
							}
						}
					}
				}

				if (runFromApp)
				{
					frmProg.Hide();
				}
				binWriter.Close();
				lastErrorReturn = 0 - oID;
			}
			catch (Exception objException)
			{
				tCommon.ET_WriteLogEntry("aggregatePolygons failed with message: " + objException.Message + tCommon.ET_GetVerString(), "aggregatePolygons", false);
				lastErrorReturn = 1000099;
			}
			finally
			{
				binWriter.Close();
			}
			return lastErrorReturn;
		}
	}
}
