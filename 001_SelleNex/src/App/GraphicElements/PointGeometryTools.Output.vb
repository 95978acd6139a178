Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports SelleNex

Namespace App.GraphicElements
Partial Module PointGeometryTools

    '===============================================================================================
    ' The writers: the TIN's edges and points as feature classes, with the fields of the two-point
    ' case (the mark, the from and to OIDs of the points, the length)
    '===============================================================================================

    ''' <summary>
    ''' Writes the edges as lines. With bEachEdge each edge is a line of its own, from its start to
    ''' its end; else the edges are joined into lines through the points where exactly two meet.
    ''' With bMarkReverse an edge whose reverse was written before is marked 1, as the reverse copy
    ''' in ET_ConnectToClosestPoint; all others are marked 0. Nothing when the class cannot be made.
    ''' </summary>
    Private Function CreateEdgeFeatureClass(ByVal oTin As clsTin, ByVal oHEdges As List(Of clsHEdge), ByVal sName As String, ByVal oSpatRef As ISpatialReference, ByVal bEachEdge As Boolean, ByVal bMarkReverse As Boolean) As IFeatureClass
        Dim oOutFC As IFeatureClass = NewToolClass(sName, StringTable.GetString(9340), oSpatRef, True)
        If oOutFC Is Nothing Then Return Nothing
        Dim aLines As List(Of List(Of Integer))
        If bEachEdge Then
            aLines = oHEdges.Select(Function(e) New List(Of Integer) From {e.twinHE.v2, e.v2}).ToList()
        Else
            aLines = JoinEdges(oHEdges)
        End If
        Dim oWritten As New HashSet(Of Tuple(Of Integer, Integer))
        Dim oInsertCursor As IFeatureCursor = oOutFC.Insert(True)
        Dim oOutBuffer As IFeatureBuffer = oOutFC.CreateFeatureBuffer
        For Each aLine In aLines
            Dim oLine As IPointCollection = New Polyline
            For Each iVertex In aLine
                oLine.AddPoint(VertexPoint(oTin, iVertex))
            Next
            Dim bReverse As Boolean = oWritten.Contains(Tuple.Create(aLine.Last, aLine.First))
            oWritten.Add(Tuple.Create(aLine.First, aLine.Last))
            oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64562))) = If(bMarkReverse AndAlso bReverse, 1, 0)
            oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64584))) = oTin.VertexOID(aLine.First)
            oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64606))) = oTin.VertexOID(aLine.Last)
            oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64617))) = CType(oLine, IPolyline).Length
            oOutBuffer.Shape = CType(oLine, IGeometry)
            oInsertCursor.InsertFeature(oOutBuffer)
        Next
        oInsertCursor.Flush()
        ArcMapHelper.ReleaseVariant(oInsertCursor)
        Return oOutFC
    End Function

    ''' <summary>
    ''' Writes the TIN's points (marked 0, with their own OID as from and to) and, along each edge,
    ''' the points that split it into equal parts no longer than dMinGap (marked 1, with the OIDs
    ''' of the edge's ends). Nothing when the class cannot be made.
    ''' </summary>
    Private Function CreateDensifiedFeatureClass(ByVal oTin As clsTin, ByVal oHEdges As List(Of clsHEdge), ByVal sName As String, ByVal oSpatRef As ISpatialReference, ByVal dMinGap As Double) As IFeatureClass
        Dim oOutFC As IFeatureClass = NewToolClass(sName, StringTable.GetString(16461), oSpatRef, False)
        If oOutFC Is Nothing Then Return Nothing
        Dim oInsertCursor As IFeatureCursor = oOutFC.Insert(True)
        Dim oOutBuffer As IFeatureBuffer = oOutFC.CreateFeatureBuffer
        For Each iVertex In oTin.PointVertices()
            WritePoint(oOutFC, oInsertCursor, oOutBuffer, VertexPoint(oTin, iVertex), 0, oTin.VertexOID(iVertex), oTin.VertexOID(iVertex))
        Next
        For Each oEdge In oHEdges
            Dim oFrom As clsVertex = oTin.Vertex(oEdge.twinHE.v2)
            Dim oTo As clsVertex = oTin.Vertex(oEdge.v2)
            Dim iParts As Integer = 1
            If dMinGap > 0 Then iParts = CInt(Math.Ceiling(Math.Sqrt((oTo.x - oFrom.x) ^ 2 + (oTo.y - oFrom.y) ^ 2) / dMinGap))
            For k = 1 To iParts - 1
                Dim oPoint As IPoint = New Point
                oPoint.PutCoords(oFrom.x + (oTo.x - oFrom.x) * k / iParts, oFrom.y + (oTo.y - oFrom.y) * k / iParts)
                WritePoint(oOutFC, oInsertCursor, oOutBuffer, oPoint, 1, oTin.VertexOID(oEdge.twinHE.v2), oTin.VertexOID(oEdge.v2))
            Next
        Next
        oInsertCursor.Flush()
        ArcMapHelper.ReleaseVariant(oInsertCursor)
        Return oOutFC
    End Function

    ''' <summary>
    ''' Writes the TIN's points, marked 0, with the OID of the point each was made from as from and
    ''' to. Nothing when the class cannot be made.
    ''' </summary>
    Private Function CreatePointFeatureClass(ByVal oTin As clsTin, ByVal sName As String, ByVal oSpatRef As ISpatialReference) As IFeatureClass
        Return CreateDensifiedFeatureClass(oTin, New List(Of clsHEdge), sName, oSpatRef, 0)
    End Function

    ''' <summary>
    ''' A new class of the shape type sShapeType names, with the mark, from and to fields and, with
    ''' bLength, the length field, as the two-point case makes them.
    ''' </summary>
    Private Function NewToolClass(ByVal sName As String, ByVal sShapeType As String, ByVal oSpatRef As ISpatialReference, ByVal bLength As Boolean) As IFeatureClass
        Dim oOutFC As IFeatureClass = FileHelper.NewShapeFeatureClass(sName, StringTable.GetString(54747), sShapeType, oSpatRef, StringTable.GetString(54201), False, False)
        If oOutFC Is Nothing Then Return Nothing
        FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64562), StringTable.GetString(64573), 7, 0, "", 0)
        FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64584), StringTable.GetString(64599), 7, 0, "", 0)
        FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64606), StringTable.GetString(64599), 7, 0, "", 0)
        If bLength Then FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64617), StringTable.GetString(7863), 10, 5, "", 0)
        Return oOutFC
    End Function

    Private Sub WritePoint(ByVal oOutFC As IFeatureClass, ByVal oInsertCursor As IFeatureCursor, ByVal oOutBuffer As IFeatureBuffer, ByVal oPoint As IPoint, ByVal iMark As Integer, ByVal iFromOID As Integer, ByVal iToOID As Integer)
        oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64562))) = iMark
        oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64584))) = iFromOID
        oOutBuffer.Value(oOutFC.FindField(StringTable.GetString(64606))) = iToOID
        oOutBuffer.Shape = oPoint
        oInsertCursor.InsertFeature(oOutBuffer)
    End Sub

    Private Function VertexPoint(ByVal oTin As clsTin, ByVal iVertex As Integer) As IPoint
        Dim oPoint As IPoint = New Point
        oPoint.PutCoords(oTin.Vertex(iVertex).x, oTin.Vertex(iVertex).y)
        Return oPoint
    End Function

    ''' <summary>
    ''' The edges joined into lines, each as its vertices in order: a line runs on through the
    ''' points where exactly two edges meet and ends at the others; what is left are closed rings.
    ''' </summary>
    Private Function JoinEdges(ByVal oHEdges As List(Of clsHEdge)) As List(Of List(Of Integer))
        Dim dicAt As New Dictionary(Of Integer, List(Of clsHEdge))
        For Each oEdge In oHEdges
            For Each iVertex In {oEdge.twinHE.v2, oEdge.v2}
                If Not dicAt.ContainsKey(iVertex) Then dicAt(iVertex) = New List(Of clsHEdge)
                dicAt(iVertex).Add(oEdge)
            Next
        Next
        Dim oUsed As New HashSet(Of clsHEdge)
        Dim aLines As New List(Of List(Of Integer))
        Dim aStarts = dicAt.Keys.Where(Function(v) dicAt(v).Count <> 2).Concat(dicAt.Keys.Where(Function(v) dicAt(v).Count = 2)).ToList()
        For Each iStart In aStarts
            For Each oFirst In dicAt(iStart)
                If oUsed.Contains(oFirst) Then Continue For
                Dim aLine As New List(Of Integer) From {iStart}
                Dim oEdge As clsHEdge = oFirst
                Do While oEdge IsNot Nothing
                    oUsed.Add(oEdge)
                    Dim iNext As Integer = If(oEdge.v2 = aLine.Last, oEdge.twinHE.v2, oEdge.v2)
                    aLine.Add(iNext)
                    oEdge = Nothing
                    If dicAt(iNext).Count = 2 Then oEdge = dicAt(iNext).FirstOrDefault(Function(e) Not oUsed.Contains(e))
                Loop
                aLines.Add(aLine)
            Next
        Next
        Return aLines
    End Function

End Module
End Namespace
