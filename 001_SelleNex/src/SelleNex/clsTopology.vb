' Turns a binary file of line segments into polygons with holes by treating the segments as a
' planar graph of paired half-edges. createTopology fills _segDict with each segment's points and
' _nDict with the two twin edges of each segment, filed under the text keys of its end nodes;
' removeDangles then strips chains of edges that end at one-edge nodes. constructPolygons orders
' the edges around each node by angle, links them into face cycles, turns each cycle into a ring
' in _pList, measures its extent and orientation, and attaches each orientation 1 ring to an
' enclosing -1 ring. createPolygons writes every -1 ring with its attached rings to a binary file.
' The four public methods share this state and must run in that order; each returns 1000001 when
' cancelled through the optional progress form and 1000099 when an exception is caught.
Option Strict On

Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports App.GraphicElements

Namespace SelleNex
Public Class clsTopology
    '
    Protected _nDict As Dictionary(Of String, List(Of clsTopEdge))
    ''' <summary>
    ''' _nDict maps a node key to the edges filed under it, and _segDict maps a segment id to its
    ''' kept points; createTopology fills both, removeDangles removes dangling entries, and every
    ''' later pass looks up segment points by an edge's segmentID.
    ''' </summary>
    Protected _segDict As Dictionary(Of Integer, List(Of clsTopPnt))
    ''' <summary>
    ''' Rings are added by constructPolygons with ids counting up from 1 in the order they are
    ''' found; createPolygons writes them in this same list order.
    ''' </summary>
    Protected _pList As List(Of clsTopRing)
    Protected NaNValue As Single
    '
    Protected Pi As Double = 4 * Math.Atan(1.0)
    ''' <summary>
    ''' dZero and iMinusOne make the (0, 0, -1) record that createPolygons writes after each ring
    ''' and after each polygon; createTopology drops any point whose x or y is zero or whose type is
    ''' -1, which covers that record.
    ''' </summary>
    Protected dZero As Double = 0.0
    Protected iMinusOne As Short = -1
    '
    Sub New()
        '
        _nDict = New Dictionary(Of String, List(Of clsTopEdge))
        _segDict = New Dictionary(Of Integer, List(Of clsTopPnt))
        _pList = New List(Of clsTopRing)
        '
    End Sub
    '
    Public Function createTopology(ByVal binFileName As String, ByRef frmProg As frmRun) As Integer
        ' Reads the segment file and builds the node and segment dictionaries. Each segment record
        ' is an Int32 id, an Int32 point count, then that many points, each two Doubles and an
        ' Int16 type. On success it returns the negative number of distinct node keys, which never
        ' collides with the positive status codes; a missing file gives 1000098, cancel gives
        ' 1000001 and any read or parse exception gives 1000099.
        Dim iStep, iProgDelta, pp As Integer
        Dim formLoaded As Boolean = False
        Dim iErrCode As Integer
        Dim eStartDatum, eEndDatum As clsTopEdge
        Dim LV2 As List(Of clsTopEdge)
        Dim segFS As FileStream = Nothing
        Dim line, pPnts, idx As Integer
        Dim x, y As Double
        Dim pType As Short
        Dim binRead As IO.BinaryReader = Nothing
        Dim segPnts As List(Of clsTopPnt)
        Dim sFrom, sTo As String
        Dim pctDone As Integer
        Dim sfi As IO.FileInfo
        Dim szSegFile, bytesRead As Long
        Dim bytesPerStep As Integer
        Dim eMsg As String
        Dim tSt As Integer
        Dim sTitle, sPrmpt As String
        Dim bHalt As Boolean
        '
        Try
            iErrCode = 0
            If IO.File.Exists(binFileName) Then
                sfi = My.Computer.FileSystem.GetFileInfo(binFileName)
                szSegFile = sfi.Length
                segFS = New FileStream(binFileName, FileMode.Open, FileAccess.Read)
                binRead = New BinaryReader(segFS)
                bytesRead = 0
                '
                If Not (frmProg Is Nothing) Then
                    formLoaded = True
                End If
                If formLoaded Then
                    ' Progress is counted in percent of the file read, so its step is taken from 100.
                    bytesPerStep = 100
                    runTIN.ComputeDecimalScale(bytesPerStep, iStep, iProgDelta)
                    frmProg.initStep(StringTable.Word(246404), "", 0, iStep, iProgDelta)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' bytesRead is counted from the record sizes rather than taken from the stream,
                ' and the loop runs until it reaches the file length; a truncated last record
                ' makes a Read call throw, and the method returns 1000099.
                While bytesRead < szSegFile
                    If formLoaded Then
                        ' Whole percent of the file consumed: 5,000 of 20,000 bytes gives 25.
                        pctDone = CInt(bytesRead * 100 \ szSegFile)
                        ' The cancel check and the bar are only touched once the percentage has
                        ' moved at least iProgDelta past the last shown value pp.
                        If pctDone - pp >= iProgDelta Then
                            If frmProg.cancelPressed Then
                                sTitle = StringTable.Word(65812)
                                sPrmpt = StringTable.Word(246443)
                                bHalt = False
                                DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                                ' Returning here still runs the Finally block, which closes the
                                ' reader and the stream and hides the form.
                                Return 1000001
                            Else
                                ' pp is rounded down to a multiple of iProgDelta, so with
                                ' iProgDelta 5 a value of 27 shows as 25, and the next update
                                ' waits for 30.
                                pp = (pctDone \ iProgDelta) * iProgDelta
                                frmProg.progressMessage = pp.ToString & StringTable.Word(240267)
                                frmProg.updateProgress("", "", pp)
                            End If
                        End If
                    End If
                    '
                    line = binRead.ReadInt32  ' Segment Id
                    pPnts = binRead.ReadInt32 ' Number of pnts in Segment
                    ' Two Int32 values take 8 bytes.
                    bytesRead += 8
                    '
                    segPnts = New List(Of clsTopPnt)
                    For idx = 0 To pPnts - 1
                        x = binRead.ReadDouble
                        y = binRead.ReadDouble
                        pType = binRead.ReadInt16
                        ' Each point is two 8-byte Doubles plus a 2-byte Int16, so 18 bytes; a
                        ' segment of 3 points advances bytesRead by 8 + 54 = 62.
                        bytesRead += 18
                        ' A point is kept only when x and y are both non-zero and its type is not
                        ' -1, so a segment can end up with fewer points than pPnts; if none are
                        ' kept, segPnts(0) below throws and the whole read ends with 1000099.
                        If (x <> 0.0) And (y <> 0.0) And (pType <> -1) Then
                            segPnts.Add(New clsTopPnt(x, y, pType))
                        End If
                    Next
                    ' Node keys are the x and y of the first and last kept points, turned to text
                    ' around a fixed separator word, so two segment ends meet at one node only
                    ' when both values print identically in the current culture.
                    sFrom = segPnts(0).x.ToString & StringTable.Word(63047) & segPnts(0).y.ToString
                    sTo = segPnts(segPnts.Count - 1).x.ToString & StringTable.Word(63047) & segPnts(segPnts.Count - 1).y.ToString
                    ' A segment id seen twice makes Add throw, ending the read with 1000099.
                    _segDict.Add(line, segPnts)
                    ' Each segment yields two twin half-edges, one built from sFrom to sTo with
                    ' edgeDirection True and one back with False; later passes read a segment's
                    ' points forward or backward according to this flag.
                    eStartDatum = New clsTopEdge(sFrom, sTo, line)
                    eEndDatum = New clsTopEdge(sTo, sFrom, line)
                    eStartDatum.twinE = eEndDatum
                    eEndDatum.twinE = eStartDatum
                    eStartDatum.edgeDirection = True
                    eEndDatum.edgeDirection = False
                    '
                    If _nDict.ContainsKey(sFrom) Then
                        LV2 = _nDict.Item(sFrom)
                        LV2.Add(eStartDatum)
                    Else
                        LV2 = New List(Of clsTopEdge)
                        LV2.Add(eStartDatum)
                        _nDict.Add(sFrom, LV2)
                    End If
                    If _nDict.ContainsKey(sTo) Then
                        LV2 = _nDict.Item(sTo)
                        LV2.Add(eEndDatum)
                    Else
                        LV2 = New List(Of clsTopEdge)
                        LV2.Add(eEndDatum)
                        _nDict.Add(sTo, LV2)
                    End If
                End While
                ' Success value: a file producing 40 distinct node keys returns -40, and an empty
                ' file returns 0.
                iErrCode = -_nDict.Count
            Else
                iErrCode = 1000098  ' bin file not found
            End If
            Return iErrCode
            '
        Catch ex As Exception
            eMsg = ex.Message
            tSt = 246478
            sPrmpt = StringTable.Word(tSt)
            bHalt = False
            DialogHelper.ShowMessage(eMsg, sPrmpt, bHalt)
            Return 1000099
        Finally
            If binRead IsNot Nothing Then
                binRead.Close()
            End If
            If segFS IsNot Nothing Then
                segFS.Close()
            End If
            If formLoaded Then
                frmProg.Hide()
            End If
        End Try
        '
    End Function
    '
    Public Function removeDangles(ByRef frmProg As frmRun) As Integer
        ' Removes every dangling chain. A node with exactly one edge is trimmed through
        ' removeDangleChain, which keeps going while the far node is left with one edge. Returns
        ' -1 on success.
        Dim iStep, iProgDelta, iStatus As Integer
        Dim fLoaded As Boolean = False
        Dim opSuccess As Boolean
        Dim nodeIDParent As String
        Dim loopCount, pp, idxEnd, idx As Integer
        Dim cNode As KeyValuePair(Of String, List(Of clsTopEdge))
        Dim keyDList As New List(Of String)
        Dim eMsg As String
        Dim tSt As Integer
        Dim sTitle, sPrmpt As String
        Dim bHalt As Boolean
        '
        Try
            If Not (frmProg Is Nothing) Then
                fLoaded = True
            End If
            If fLoaded Then
                runTIN.ComputeDecimalScale(_nDict.Count, iStep, iProgDelta)
                frmProg.initStep(StringTable.Word(246507), "", 0, iStep, iProgDelta)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            loopCount = 0
            For Each cNode In _nDict
                If fLoaded Then
                    pp = loopCount Mod iProgDelta
                    If pp = 0 Then
                        If frmProg.cancelPressed Then
                            sTitle = StringTable.Word(65812)
                            sPrmpt = StringTable.Word(246443)
                            bHalt = False
                            DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", loopCount)
                        End If
                    End If
                End If
                If cNode.Value.Count = 1 Then   ' the node is a dangle so remove it
                    nodeIDParent = cNode.Key
                    ' removeDangleChain edits the edge lists held as dictionary values, so nodes
                    ' visited later see the reduced counts; a node emptied to zero edges is not a
                    ' dangle and stays in _nDict with an empty list.
                    opSuccess = removeDangleChain(nodeIDParent, keyDList)
                End If
                loopCount += 1
            Next
            ' ---- remove the parent nodes and edges that were previously dangles...
            idxEnd = keyDList.Count - 1
            ' Keys are removed only after the enumeration, because removing entries from _nDict
            ' inside its own For Each would make the enumerator throw; a key listed twice only
            ' makes the second Remove return False.
            For idx = 0 To idxEnd
                _nDict.Remove(keyDList(idx))
            Next
            If fLoaded Then
                frmProg.Hide()
            End If
            ' -1 signals success.
            iStatus = -1
            '
        Catch ex As Exception
            eMsg = ex.Message
            tSt = 246540
            sPrmpt = StringTable.Word(tSt)
            bHalt = False
            DialogHelper.ShowMessage(eMsg, sPrmpt, bHalt)
            iStatus = 1000099
        End Try
        '
        Return iStatus
    End Function
    '
    Public Function constructPolygons(ByRef frmProg As frmRun) As Integer
        ' Builds rings in four passes over the graph left by removeDangles. It sorts each node's
        ' edges by departure angle and links them, walks the links into face cycles and splits
        ' those into rings, computes each ring's extent and orientation, and then attaches each
        ' orientation 1 ring to an enclosing -1 ring. Each pass needs every ring from the pass
        ' before it, which is why they are separate loops. Returns -1 on success.
        Dim kvpSet As KeyValuePair(Of String, List(Of clsTopEdge))
        Dim iStep As Integer
        Dim iProgInc As Integer
        Dim steppedFun As Boolean = False
        Dim iStatus As Integer
        Dim lvl1Cnt As Integer
        Dim lv2 As List(Of clsTopEdge)
        Dim cEdge, tEdge, startEdge As clsTopEdge
        Dim perimEList As List(Of clsTopEdge)
        Dim ringCount As Integer
        Dim eSucc As Boolean
        Dim alpha As Double
        Dim forwardList As List(Of clsTopPnt)
        Dim ringPList As List(Of clsTopPnt)
        Dim cPnt As clsTopPnt
        Dim iV, idx As Integer
        Dim xMin, xMax, yMin, yMax As Double
        Dim iTop, iPrev, iNext, ringDir As Integer
        Dim iExtCnt, iIntCnt, iFlatCnt As Integer
        Dim iRingCnt, iNestCnt As Integer
        Dim cRing, oRing, enclosingRing As clsTopRing
        Dim eMsg As String
        Dim sPrmpt, sTitle As String
        Dim bHalt As Boolean
        '
        Try
            If Not (frmProg Is Nothing) Then
                steppedFun = True
            End If
            If steppedFun Then
                runTIN.ComputeDecimalScale(_nDict.Count, iStep, iProgInc)
                frmProg.initStep(StringTable.Word(246567), "", 0, iStep, iProgInc)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            lvl1Cnt = 0
            For Each kvpSet In _nDict
                If steppedFun Then
                    If lvl1Cnt Mod iProgInc = 0 Then
                        If frmProg.cancelPressed Then
                            sTitle = StringTable.Word(65812)
                            sPrmpt = StringTable.Word(246443)
                            bHalt = False
                            DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", lvl1Cnt)
                        End If
                    End If
                End If
                If kvpSet.Value.Count > 1 Then  ' nonDangle
                    ' One-edge nodes are skipped, so while dangles are still present the twin
                    ' arriving at such a node gets no nextE here, and the face walk below fails.
                    lv2 = kvpSet.Value
                    For Each cEdge In lv2
                        ' segAngle is the direction, in degrees from -180 to 180, in which the
                        ' edge leaves its node; a forward edge leaves from point 0 of its segment,
                        ' so its points 0 and 1 decide the angle.
                        If cEdge.edgeDirection Then ' forward
                            ' When point 1 has type 0, the edge heads straight from point 0 toward
                            ' point 1.
                            If _segDict.Item(cEdge.segmentID)(1).pType = 0 Then
                                alpha = Math.Atan2(_segDict.Item(cEdge.segmentID)(1).y - _segDict.Item(cEdge.segmentID)(0).y, _segDict.Item(cEdge.segmentID)(1).x - _segDict.Item(cEdge.segmentID)(0).x)
                                cEdge.segAngle = 180.0 * alpha / Pi
                            ElseIf _segDict.Item(cEdge.segmentID)(1).pType = 1 Then
                                alpha = Math.Atan2(_segDict.Item(cEdge.segmentID)(0).y - _segDict.Item(cEdge.segmentID)(1).y, _segDict.Item(cEdge.segmentID)(0).x - _segDict.Item(cEdge.segmentID)(1).x)
                                If alpha + 0.5 * Pi > Pi Then
                                    alpha = alpha - 1.5 * Pi
                                Else
                                    alpha = alpha + 0.5 * Pi
                                End If
                                cEdge.segAngle = 180.0 * alpha / Pi
                            ElseIf _segDict.Item(cEdge.segmentID)(1).pType = 2 Then
                                alpha = Math.Atan2(_segDict.Item(cEdge.segmentID)(0).y - _segDict.Item(cEdge.segmentID)(1).y, _segDict.Item(cEdge.segmentID)(0).x - _segDict.Item(cEdge.segmentID)(1).x)
                                If alpha - 0.5 * Pi < -Pi Then
                                    alpha = alpha + 1.5 * Pi
                                Else
                                    alpha = alpha - 0.5 * Pi
                                End If
                                cEdge.segAngle = 180.0 * alpha / Pi
                            End If
                        Else ' reverse
                            ' A reverse edge leaves from the segment's last point, so its last two
                            ' points decide the angle; for the same type, the turn is opposite to
                            ' the forward branch because the path runs the other way. A type other
                            ' than 0, 1 or 2 leaves segAngle as it was.
                            If _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).pType = 0 Then
                                alpha = Math.Atan2(_segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).y - _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 1).y, _
                                                   _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).x - _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 1).x)
                                cEdge.segAngle = 180.0 * alpha / Pi
                            ElseIf _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).pType = 1 Then
                                alpha = Math.Atan2(_segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 1).y - _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).y, _
                                                   _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 1).x - _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).x)
                                If alpha - 0.5 * Pi < -Pi Then
                                    alpha = alpha + 1.5 * Pi
                                Else
                                    alpha = alpha - 0.5 * Pi
                                End If
                                cEdge.segAngle = 180.0 * alpha / Pi
                            ElseIf _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).pType = 2 Then
                                alpha = Math.Atan2(_segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 1).y - _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).y, _
                                                   _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 1).x - _segDict.Item(cEdge.segmentID)(_segDict.Item(cEdge.segmentID).Count - 2).x)
                                If alpha + 0.5 * Pi > Pi Then
                                    alpha = alpha - 1.5 * Pi
                                Else
                                    alpha = alpha + 0.5 * Pi
                                End If
                                cEdge.segAngle = 180.0 * alpha / Pi
                            End If
                        End If
                    Next

                    Dim oEdgeComparer As New AngleComparer
                    ' Sorting puts the edges in ascending angle order; List.Sort is not stable, so
                    ' edges with exactly equal angles may come in either order.
                    lv2.Sort(oEdgeComparer)
                    ' Each edge's twin, which arrives at this node, is linked to the outgoing edge
                    ' next in angle order, wrapping at the end. With angles 10°, 100° and 250°,
                    ' arriving on the 10° edge's twin continues on 100°, 100° continues on 250°,
                    ' and 250° goes back to 10°. Following nextE therefore circles one face.
                    For idx = 0 To lv2.Count - 1
                        cEdge = lv2.Item(idx)
                        If idx < lv2.Count - 1 Then
                            cEdge.twinE.nextE = lv2.Item(idx + 1)
                        Else
                            cEdge.twinE.nextE = lv2.Item(0)
                        End If
                    Next
                End If
                lvl1Cnt += 1
            Next
            If steppedFun Then
                frmProg.Hide()
            End If
            '
            eSucc = False : ringCount = 0
            If steppedFun Then
                runTIN.ComputeDecimalScale(_nDict.Count, iStep, iProgInc)
                frmProg.initStep(StringTable.Word(246628), "", 0, iStep, iProgInc)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            lvl1Cnt = 0
            For Each kvpSet In _nDict
                If steppedFun Then
                    If lvl1Cnt Mod iProgInc = 0 Then
                        If frmProg.cancelPressed Then
                            sTitle = StringTable.Word(65812)
                            sPrmpt = StringTable.Word(246443)
                            bHalt = False
                            DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", lvl1Cnt)
                        End If
                    End If
                End If
                lv2 = kvpSet.Value
                For Each cEdge In lv2
                    If cEdge.polyID = 0 Then    '   edge has yet to be considered
                        tEdge = cEdge               '   work through each unconsidered edge into complete polygon and stop when the first node returns
                        eSucc = True
                        perimEList = New List(Of clsTopEdge)
                        ' Walks nextE from cEdge until it comes back, marking each edge -1 so that
                        ' later starts skip it; the loop ends only when the cycle returns to cEdge
                        ' itself.
                        Do While eSucc
                            tEdge.polyID = -1
                            perimEList.Add(tEdge)
                            tEdge = tEdge.nextE
                            If tEdge Is cEdge Then eSucc = False
                        Loop
                        Dim perimL1List As New List(Of clsTopEdge)
                        Dim perimDict As New Dictionary(Of String, List(Of clsTopEdge))
                        Dim joiningDanglePolyID As Boolean = False

                        ' The cycle is split into runs of consecutive edges whose twins are not on
                        ' this walk; an edge whose twin already carries -1 is walked on both of
                        ' its sides here, so it is dropped and breaks the current run.
                        If perimEList.Count > 0 Then
                            Do
                                tEdge = perimEList(0)
                                If Not tEdge.twinE.polyID = -1 Then
                                    If joiningDanglePolyID Then
                                        perimL1List.Add(tEdge)
                                    Else
                                        ' When a run starts and perimDict holds a run stored under
                                        ' this edge's twinE.n2 key, that run is taken out and
                                        ' continued, so pieces separated by a dropped stretch can
                                        ' join into one ring.
                                        If perimDict.ContainsKey(tEdge.twinE.n2) Then
                                            perimL1List = perimDict.Item(tEdge.twinE.n2)
                                            perimDict.Remove(tEdge.twinE.n2)
                                            perimL1List.Add(tEdge)
                                            joiningDanglePolyID = True
                                        Else
                                            perimL1List = New List(Of clsTopEdge)
                                            perimL1List.Add(tEdge)
                                            joiningDanglePolyID = True
                                        End If
                                    End If
                                    perimEList.RemoveAt(0)

                                Else
                                    If joiningDanglePolyID Then
                                        ' A finished run is stored under the n2 key of its last
                                        ' edge, which is the key that a later run's first edge may
                                        ' match through its twin.
                                        perimDict.Add(perimL1List.Item(perimL1List.Count - 1).n2, perimL1List)
                                        perimL1List = New List(Of clsTopEdge)
                                        joiningDanglePolyID = False
                                    End If
                                    perimEList.RemoveAt(0)
                                End If
                            Loop While perimEList.Count > 0

                            ' The run still open when the cycle ends is stored, unless its key is
                            ' already taken.
                            If perimL1List.Count > 0 Then
                                If Not perimDict.ContainsKey(perimL1List.Item(perimL1List.Count - 1).n2) Then
                                    perimDict.Add(perimL1List.Item(perimL1List.Count - 1).n2, perimL1List)
                                End If
                            End If
                        End If

                        ' Each stored run becomes one ring. Its edges get the ring id, and their
                        ' nextE is relinked in run order and closed past the dropped edges, so
                        ' later walks of this ring see only its own edges. Dropped edges keep -1.
                        For Each kvp In perimDict
                            perimL1List = kvp.Value
                            ringCount += 1
                            _pList.Add(New clsTopRing(ringCount, perimL1List(0)))
                            For idx = 0 To perimL1List.Count - 1
                                cEdge = perimL1List.Item(idx)
                                cEdge.polyID = ringCount
                                If idx < perimL1List.Count - 1 Then
                                    cEdge.nextE = perimL1List.Item(idx + 1)
                                Else
                                    cEdge.nextE = perimL1List.Item(0)
                                End If
                            Next
                        Next
                        '
                    End If
                Next
                lvl1Cnt += 1
            Next
            If steppedFun Then frmProg.Hide()
            '
            If steppedFun Then
                runTIN.ComputeDecimalScale(_pList.Count, iStep, iProgInc)
                frmProg.initStep(StringTable.Word(246689), "", 0, iStep, iProgInc)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' -------------  determine the extent and the orientation of each ring
            ringPList = New List(Of clsTopPnt)
            lvl1Cnt = 0
            iExtCnt = 0
            iIntCnt = 0
            iFlatCnt = 0
            For Each cRing In _pList
                If steppedFun Then
                    If lvl1Cnt Mod iProgInc = 0 Then
                        If frmProg.cancelPressed Then
                            sTitle = StringTable.Word(65812)
                            sPrmpt = StringTable.Word(246443)
                            bHalt = False
                            DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", lvl1Cnt)
                        End If
                    End If
                End If
                ' Collects the ring's points by following nextE from startEdge, reading each
                ' segment forward or backward according to edgeDirection.
                startEdge = cRing.startEdge
                tEdge = startEdge
                ringPList = New List(Of clsTopPnt)
                eSucc = True
                Do While eSucc
                    forwardList = _segDict.Item(tEdge.segmentID)
                    If tEdge.edgeDirection Then
                        For iV = 0 To forwardList.Count - 1
                            ' A point equal to the last one collected is skipped, so the node
                            ' shared by two consecutive edges is stored only once.
                            If ringPList.Count > 0 Then
                                If Not ((forwardList.Item(iV).x = ringPList.Item(ringPList.Count - 1).x) And (forwardList.Item(iV).y = ringPList.Item(ringPList.Count - 1).y)) Then
                                    If forwardList.Item(iV).pType = 0 Then
                                        ringPList.Add(forwardList.Item(iV))
                                    Else
                                        ' Points of non-zero type are not added directly; they go
                                        ' to addArcPoints together with their two neighbours in
                                        ' the segment and the edge direction.
                                        Algorithms.addArcPoints(ringPList, forwardList(iV), forwardList(iV - 1), forwardList(iV + 1), tEdge.edgeDirection)
                                    End If
                                End If
                            Else
                                If forwardList.Item(iV).pType = 0 Then
                                    ringPList.Add(forwardList.Item(iV))
                                Else
                                    Algorithms.addArcPoints(ringPList, forwardList(iV), forwardList(iV - 1), forwardList(iV + 1), tEdge.edgeDirection)
                                End If
                            End If
                        Next
                    Else
                        ' Reverse edges are read from the last point to the first.
                        For iV = forwardList.Count - 1 To 0 Step -1
                            If ringPList.Count > 0 Then
                                If Not ((forwardList.Item(iV).x = ringPList.Item(ringPList.Count - 1).x) And (forwardList.Item(iV).y = ringPList.Item(ringPList.Count - 1).y)) Then
                                    If forwardList.Item(iV).pType = 0 Then
                                        ringPList.Add(forwardList.Item(iV))
                                    Else
                                        Algorithms.addArcPoints(ringPList, forwardList(iV), forwardList(iV - 1), forwardList(iV + 1), tEdge.edgeDirection)
                                    End If
                                End If
                            Else
                                If forwardList.Item(iV).pType = 0 Then
                                    ringPList.Add(forwardList.Item(iV))
                                Else
                                    Algorithms.addArcPoints(ringPList, forwardList(iV), forwardList(iV - 1), forwardList(iV + 1), tEdge.edgeDirection)
                                End If
                            End If
                        Next
                    End If
                    tEdge = tEdge.nextE
                    If tEdge Is startEdge Then
                        eSucc = False
                    End If
                Loop
                ' The walk ends on the start point again; dropping this repeat keeps the
                ' neighbours of the top point distinct.
                If ringPList(0).x = ringPList(ringPList.Count - 1).x And ringPList(0).y = ringPList(ringPList.Count - 1).y Then
                    ringPList.RemoveAt(ringPList.Count - 1)
                End If
                xMin = ringPList(0).x
                xMax = ringPList(0).x
                yMin = ringPList(0).y
                yMax = ringPList(0).y
                iTop = 0
                ' iTop ends on the first point with the largest y, because the test runs before
                ' yMax is raised: for y values 3, 5, 5, 2 it is index 1.
                For idx = 0 To ringPList.Count - 1
                    cPnt = ringPList(idx)
                    If cPnt.y > yMax Then
                        iTop = idx
                    End If
                    xMin = Math.Min(xMin, cPnt.x)
                    xMax = Math.Max(xMax, cPnt.x)
                    yMin = Math.Min(yMin, cPnt.y)
                    yMax = Math.Max(yMax, cPnt.y)
                Next
                ' neighbours of the top point determine the orientation
                iPrev = iTop
                ' iPrev is the point before the top, wrapping to the last index when the top is at
                ' index 0.
                iPrev -= 1
                If iPrev < 0 Then
                    iPrev = ringPList.Count - 1
                End If
                iNext = iTop
                ' If the point before shares the top's y, iNext moves forward past every point at
                ' that height, so the three points passed to orientation span the flat top: for y
                ' values 5, 5, 2, 5 with iTop 0, iPrev is 3 and iNext stops at 2. Otherwise iNext
                ' is the following point, wrapping at the end.
                If ringPList(iPrev).y = ringPList(iTop).y Then
                    Do
                        iNext = (iNext + 1) Mod ringPList.Count
                    Loop While ringPList(iTop).y = ringPList(iNext).y And iNext <> iTop
                Else
                    iNext += 1
                    If iNext > ringPList.Count - 1 Then
                        iNext = 0
                    End If
                End If
                cRing.xMin = xMin
                cRing.xMax = xMax
                cRing.yMin = yMin
                cRing.yMax = yMax
                ' When iPrev and iNext land on the same index, iNext is moved back one place,
                ' wrapping below zero to the last index.
                If iPrev = iNext Then
                    iNext -= 1
                    If iNext < 0 Then
                        iNext = ringPList.Count - 1
                    End If
                End If
                ' Only orientations 1 and -1 are used later. A -1 ring is written as a polygon by
                ' createPolygons, and a 1 ring is attached by findEnclosingRing as a hole of a -1 ring. Any
                ' other value, as with a flat ring, gives the ring neither role.
                ringDir = Algorithms.orientation(ringPList(iPrev), ringPList(iTop), ringPList(iNext))
                ' The stored value is what findEnclosingRing and createPolygons test; the three
                ' counters below just tally the outcomes.
                cRing.ringOrientation = ringDir
                If ringDir = 1 Then
                    iExtCnt += 1
                ElseIf ringDir = -1 Then
                    iIntCnt += 1
                Else
                    iFlatCnt += 1
                End If
                lvl1Cnt += 1
            Next
            If steppedFun Then
                frmProg.Hide()
            End If
            '
            If steppedFun Then
                runTIN.ComputeDecimalScale(_pList.Count, iStep, iProgInc)
                frmProg.initStep(StringTable.Word(246750), "", 0, iStep, iProgInc)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Containment runs as its own pass because findEnclosingRing compares against the
            ' extent and orientation of every ring, which the pass above must finish first.
            lvl1Cnt = 0 : iRingCnt = 0 : iNestCnt = 0
            For Each oRing In _pList
                If steppedFun Then
                    If lvl1Cnt Mod iProgInc = 0 Then
                        If frmProg.cancelPressed Then
                            sTitle = StringTable.Word(65812)
                            sPrmpt = StringTable.Word(246443)
                            bHalt = False
                            DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", lvl1Cnt)
                        End If
                    End If
                End If

                ' Only 1 rings look for an enclosing ring. A 1 ring for which findEnclosingRing returns Nothing,
                ' whether none is found or on error, is attached to nothing and is never written.
                If oRing.ringOrientation = 1 Then ' find the ring that encloses this one
                    enclosingRing = findEnclosingRing(oRing)
                    ' iRingCnt counts the rings searched and iNestCnt those that found an
                    ' enclosing ring; neither changes the result.
                    iRingCnt += 1
                    If enclosingRing IsNot Nothing Then
                        iNestCnt += 1
                    End If
                End If
                lvl1Cnt += 1
            Next
            If steppedFun Then
                frmProg.Hide()
            End If
            ' -1 signals success.
            iStatus = -1

        Catch ex As Exception
            eMsg = ex.Message
            sPrmpt = StringTable.Word(246443)
            bHalt = False
            DialogHelper.ShowMessage(eMsg, sPrmpt, bHalt)
            iStatus = 1000099
        End Try
        '
        Return iStatus
    End Function
    '
    Public Function createPolygons(ByVal outFileName As String, ByRef frmProg As frmRun) As Integer
        ' Writes an Int32 count of -1 rings, then for each such ring an Int32 record count
        ' followed by each record's x, y and type. A polygon's records are its outer ring's points
        ' and a (0, 0, -1) record, then each attached ring's points with its own (0, 0, -1)
        ' record, then one more (0, 0, -1) record. The file is opened, and any existing file
        ' truncated, before the Try, so an exception from opening it reaches the caller instead of
        ' the message dialog. Returns -1 on success.
        Dim bw As New BinaryWriter(File.Open(outFileName, FileMode.Create))
        Dim iStep, iProgDelta, loopCount, polyCount As Integer
        Dim ringUA As Boolean
        Dim progressNotifier As Boolean
        Dim loopBack As Boolean
        Dim activeInnerBoundaries As Integer
        Dim segPnts As List(Of clsTopPnt)
        Dim polyRecords As List(Of clsTopPnt)
        Dim ringPnts As List(Of clsTopPnt) = New List(Of clsTopPnt)
        polyRecords = New List(Of clsTopPnt)
        loopBack = False
        activeInnerBoundaries = 0
        progressNotifier = Not (frmProg Is Nothing)
        Try
            Dim idx As Integer
            Dim cEdge, outerEdge As clsTopEdge
            Dim sTitle, sPrmpt As String
            Dim bHalt As Boolean
            ' The header counts the same -1 rings that the main loop writes, so it matches the
            ' number of polygons that follow when the loop runs to the end.
            For Each lc As clsTopRing In _pList
                If lc.ringOrientation = -1 Then
                    activeInnerBoundaries += 1
                End If
            Next
            bw.Write(activeInnerBoundaries)
            If progressNotifier Then
                runTIN.ComputeDecimalScale(_pList.Count, iStep, iProgDelta)
                frmProg.initStep(StringTable.Word(246811), "", 0, iStep, iProgDelta)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            loopCount = 0
            polyCount = 0
            For Each faceRing As clsTopRing In _pList
                '
                If progressNotifier Then
                    If loopCount Mod iProgDelta = 0 Then
                        If frmProg.cancelPressed Then
                            sTitle = StringTable.Word(65812)
                            sPrmpt = StringTable.Word(246872)
                            bHalt = False
                            DialogHelper.ShowMessage(sTitle, sPrmpt, bHalt)
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", loopCount)
                        End If
                    End If
                End If
                '
                polyRecords.Clear()
                ' Both lists are reused for every ring, so they are cleared at the start of each
                ' one.
                ringPnts.Clear()
                ' Rings of any other orientation are passed over here; loopCount still advances,
                ' so the progress count covers every ring.
                If faceRing.ringOrientation = -1 Then
                    outerEdge = faceRing.startEdge
                    cEdge = outerEdge
                    loopBack = True
                    ringUA = False
                    Do While loopBack
                        segPnts = _segDict.Item(cEdge.segmentID)
                        ' Forward edges copy their points in order, skipping a point equal to the
                        ' last one kept; the ring ends with its start point repeated, since only
                        ' neighbouring repeats are skipped.
                        If cEdge.edgeDirection Then
                            For idx = 0 To segPnts.Count - 1
                                If ringPnts.Count > 0 Then
                                    If Not (segPnts.Item(idx).x = ringPnts.Item(ringPnts.Count - 1).x And segPnts.Item(idx).y = ringPnts.Item(ringPnts.Count - 1).y) Then
                                        ringPnts.Add(segPnts.Item(idx))
                                        If segPnts.Item(idx).pType <> 0 Then
                                            ringUA = True
                                        End If
                                    End If
                                Else
                                    ringPnts.Add(segPnts.Item(idx))
                                    If segPnts.Item(idx).pType <> 0 Then
                                        ringUA = True
                                    End If
                                End If
                            Next
                        Else
                            ' Reversed edges are read backward, and types 1 and 2 are swapped in
                            ' new clsTopPnt copies, matching the opposite turn that
                            ' constructPolygons gives reversed edges while the stored segment
                            ' points stay unchanged. A non-zero type other than 1 or 2 adds
                            ' nothing here.
                            For idx = segPnts.Count - 1 To 0 Step -1
                                '
                                If ringPnts.Count > 0 Then
                                    If Not (segPnts.Item(idx).x = ringPnts.Item(ringPnts.Count - 1).x And segPnts.Item(idx).y = ringPnts.Item(ringPnts.Count - 1).y) Then
                                        If segPnts.Item(idx).pType <> 0 Then
                                            ringUA = True
                                            If segPnts.Item(idx).pType = 1 Then
                                                ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 2))
                                            ElseIf segPnts.Item(idx).pType = 2 Then
                                                ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 1))
                                            End If
                                        Else
                                            ringPnts.Add(segPnts.Item(idx))
                                        End If
                                    End If
                                Else
                                    If segPnts.Item(idx).pType <> 0 Then
                                        ringUA = True
                                        If segPnts.Item(idx).pType = 1 Then
                                            ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 2))
                                        ElseIf segPnts.Item(idx).pType = 2 Then
                                            ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 1))
                                        End If
                                    Else
                                        ringPnts.Add(segPnts.Item(idx))
                                    End If
                                End If
                            Next
                        End If
                        cEdge = cEdge.nextE
                        If (cEdge Is outerEdge) Then
                            loopBack = False
                        End If
                    Loop
                    For idx = 0 To ringPnts.Count - 1
                        polyRecords.Add(ringPnts(idx))

                    Next
                    polyRecords.Add(New clsTopPnt(dZero, dZero, iMinusOne))
                    ' Each attached ring is walked the same way from its startEdge and is followed
                    ' by its own (0, 0, -1) record.
                    If faceRing.innerRingList.Count > 0 Then
                        For Each holeRing As clsTopRing In faceRing.innerRingList
                            ringPnts.Clear()
                            ringUA = False
                            outerEdge = holeRing.startEdge
                            cEdge = outerEdge
                            loopBack = True
                            Do While loopBack
                                segPnts = _segDict.Item(cEdge.segmentID)
                                If cEdge.edgeDirection Then
                                    For idx = 0 To segPnts.Count - 1
                                        If ringPnts.Count > 0 Then
                                            If Not (segPnts.Item(idx).x = ringPnts.Item(ringPnts.Count - 1).x And segPnts.Item(idx).y = ringPnts.Item(ringPnts.Count - 1).y) Then
                                                ringPnts.Add(segPnts.Item(idx))
                                                If segPnts.Item(idx).pType <> 0 Then
                                                    ringUA = True
                                                End If
                                            End If
                                        Else
                                            ringPnts.Add(segPnts.Item(idx))
                                            If segPnts.Item(idx).pType <> 0 Then
                                                ringUA = True
                                            End If
                                        End If
                                    Next
                                Else
                                    For idx = segPnts.Count - 1 To 0 Step -1
                                        If ringPnts.Count > 0 Then
                                            If Not (segPnts.Item(idx).x = ringPnts.Item(ringPnts.Count - 1).x And segPnts.Item(idx).y = ringPnts.Item(ringPnts.Count - 1).y) Then
                                                If segPnts.Item(idx).pType <> 0 Then
                                                    ringUA = True
                                                    If segPnts.Item(idx).pType = 1 Then
                                                        ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 2))
                                                    ElseIf segPnts.Item(idx).pType = 2 Then
                                                        ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 1))
                                                    End If
                                                Else
                                                    ringPnts.Add(segPnts.Item(idx))
                                                End If
                                            End If
                                        Else
                                            If segPnts.Item(idx).pType <> 0 Then
                                                ringUA = True
                                                If segPnts.Item(idx).pType = 1 Then
                                                    ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 2))
                                                ElseIf segPnts.Item(idx).pType = 2 Then
                                                    ringPnts.Add(New clsTopPnt(segPnts.Item(idx).x, segPnts.Item(idx).y, 1))
                                                End If
                                            Else
                                                ringPnts.Add(segPnts.Item(idx))
                                            End If
                                        End If
                                    Next
                                End If
                                cEdge = cEdge.nextE
                                If (cEdge Is outerEdge) Then
                                    loopBack = False
                                End If
                            Loop
                            For idx = 0 To ringPnts.Count - 1
                                polyRecords.Add(ringPnts(idx))

                            Next
                            polyRecords.Add(New clsTopPnt(dZero, dZero, iMinusOne))
                        Next
                    End If
                    ' Example: an outer ring of 5 points and one attached ring of 4 give 5 + 1 + 4
                    ' + 1 + 1 = 12 records, and 12 is written before them.
                    polyRecords.Add(New clsTopPnt(dZero, dZero, iMinusOne))
                    bw.Write(polyRecords.Count)

                    For idx = 0 To polyRecords.Count - 1
                        bw.Write(polyRecords.Item(idx).x)
                        bw.Write(polyRecords.Item(idx).y)
                        bw.Write(polyRecords.Item(idx).pType)
                    Next
                    polyCount += 1
                End If
                loopCount += 1
            Next
            If progressNotifier Then
                frmProg.Hide()
            End If
            Return -1
        Catch ex As Exception
            Dim eMsg As String = ex.Message
            Dim tSt As Integer = 246901
            Dim sPrmpt As String = StringTable.Word(tSt)
            Dim bHalt As Boolean = False
            DialogHelper.ShowMessage(eMsg, sPrmpt, bHalt)
            Return 1000099
        Finally
            ' The writer is closed on every exit from the Try, including cancel and error, so a
            ' stopped run leaves a partly written file behind.
            bw.Close()
        End Try
    End Function
    '
    '
    Private Function removeDangleChain(ByRef nodeIDParent As String, ByRef keyDList As List(Of String)) As Boolean
        ' trace the removal of an edge network from a node that is a dangle
        '
        Dim isSuccess As Boolean
        ' Removes the single edge of the dangling node nodeIDParent and its twin from both edge
        ' lists, deletes the segment, and queues nodeIDParent for later removal, then recurses
        ' when the other list is left with exactly one edge. Returns False if any step throws.
        Dim nDangleEdges As List(Of clsTopEdge)
        Dim dDangleEdge, nDangleEdgeTwin As clsTopEdge
        Dim nDangleSegID As Integer
        Dim nDangleNodeID As String
        Dim nDangleNodeEdges As List(Of clsTopEdge)
        '
        Try
            nDangleEdges = _nDict.Item(nodeIDParent)
            dDangleEdge = nDangleEdges(0)  ' the parent edge
            nDangleEdgeTwin = dDangleEdge.twinE  ' the twin of the parent edge
            nDangleSegID = dDangleEdge.segmentID
            ' The twin's n1 selects the edge list from which the twin is removed below.
            nDangleNodeID = nDangleEdgeTwin.n1
            nDangleNodeEdges = _nDict.Item(nDangleNodeID)
            isSuccess = nDangleEdges.Remove(dDangleEdge)    ' remove from the parent node
            nDangleNodeEdges.Remove(nDangleEdgeTwin)    ' remove from the child node
            isSuccess = _segDict.Remove(nDangleSegID)   ' remove the segment from the dictionary
            keyDList.Add(nodeIDParent)      '  node key to be removed from the dictionary later
            ' recursive call
            If nDangleNodeEdges.Count = 1 Then
                ' Example: for a chain A-B-C where A has one edge, B two and C three, removing A-B
                ' leaves B with one edge, so B-C goes too; C keeps two edges, the walk stops, and
                ' A and B are queued.
                removeDangleChain(nDangleNodeID, keyDList)
            End If
            Return True
        Catch ex As Exception
            ' A missing key makes Item throw, and the chain stops at that node.
            Return False
        End Try
        '

    End Function
    '
    Private Function findEnclosingRing(ByRef outerRing As clsTopRing) As clsTopRing
        ' find the smallest ring that contains this ring
        '
        Dim enclosingRing, tRing As clsTopRing
        ' Looks for a -1 ring whose extent strictly surrounds outerRing's extent and whose
        ' contains test accepts a point of outerRing; the first such candidate gets outerRing
        ' added to its innerRingList and is returned.
        Dim inserted, outerBound As Boolean
        Dim testPoint As clsTopPnt
        Dim candidateRings As New List(Of clsTopRing)
        Dim breakRef As Integer
        '
        enclosingRing = Nothing : inserted = False
        Try
            For Each tRing In _pList
                If tRing.ringOrientation = -1 Then
                    ' The extent test is strict on all four sides: a ring that shares an extent
                    ' line with outerRing, such as xMin 0 against xMin 0, is never a candidate.
                    outerBound = tRing.xMin < outerRing.xMin And tRing.xMax > outerRing.xMax And tRing.yMin < outerRing.yMin And tRing.yMax > outerRing.yMax
                    If outerBound Then ' compare the extents to idfy the smallest rings that contain this one, and avoid testing all others
                        inserted = False
                        For breakRef = 0 To candidateRings.Count - 1
                            If tRing.extentArea < candidateRings.Item(breakRef).extentArea Then
                                candidateRings.Insert(breakRef, tRing)
                                inserted = True
                            End If
                        Next
                        If Not inserted Then
                            candidateRings.Add(tRing)
                        End If
                    End If
                End If
            Next
            '
            ' select a point on outerRing
            testPoint = _segDict.Item(outerRing.startEdge.segmentID)(0)
            ' remember that a ring is defined as its startEdge (segment) and startNode- the node emanating from the segment
            ' use the smallest to commence this test for greatest hit probability
            For Each tRing In candidateRings
                ' The test point is point 0 of the segment under outerRing's startEdge, whichever
                ' way that edge runs; the first candidate whose contains accepts it wins.
                outerBound = tRing.contains(testPoint, _segDict)
                If outerBound Then  ' this test point lies within tRing and tRing is thus a bounding ring for outerRing
                    enclosingRing = tRing
                    ' createPolygons reads this list to write outerRing as part of the enclosing
                    ' polygon.
                    enclosingRing.innerRingList.Add(outerRing)
                    Exit For
                End If
            Next
            Return enclosingRing

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    '
    Friend Class AngleComparer
        Implements IComparer(Of clsTopEdge)
        '
        Public Function Compare(ByVal e1 As clsTopEdge, ByVal e2 As clsTopEdge) As Integer Implements System.Collections.Generic.IComparer(Of clsTopEdge).Compare
            ' Orders edges by ascending segAngle for the sort in constructPolygons; only exactly
            ' equal doubles compare as 0.
            If e1.segAngle = e2.segAngle Then
                Return 0
            ElseIf e1.segAngle < e2.segAngle Then
                Return -1
            Else
                Return 1
            End If
        End Function
    End Class
    '
End Class
End Namespace
