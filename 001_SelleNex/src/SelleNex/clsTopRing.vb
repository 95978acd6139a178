Namespace SelleNex
''' <summary>
''' Ring of the topology: the cycle of half-edges from startEdge along nextE, its extent, its
''' orientation (-1 clockwise, a bounded face; 1 counter-clockwise; 0 flat) and the rings that lie
''' inside it as holes.
''' </summary>
Public Class clsTopRing

#Region " Class Members "

    Protected _ringID As Integer
    Protected _startEdge As clsTopEdge
    Protected _innerRingList As New List(Of clsTopRing)
#End Region

#Region " Constructor "

    Public Sub New(ByVal ringID As Integer, ByVal firstEdge As clsTopEdge)
        _ringID = ringID
        _startEdge = firstEdge
    End Sub

#End Region

#Region " Class Properties "

    Public ReadOnly Property startEdge() As clsTopEdge
        Get
            Return _startEdge
        End Get
    End Property

    Public ReadOnly Property innerRingList() As List(Of clsTopRing)
        Get
            Return _innerRingList
        End Get
    End Property

    Public Property xMin() As Double
    Public Property xMax() As Double
    Public Property yMin() As Double
    Public Property yMax() As Double
    Public Property ringOrientation() As Integer

    Public ReadOnly Property extentArea() As Double
        Get
            Return (xMax - xMin) * (yMax - yMin)
        End Get
    End Property
#End Region

#Region " Class Methods "

    ''' <summary>
    ''' True when testPoint lies inside the ring. The ring's points are taken from segDict along its
    ''' edges, arcs filled in with Algorithms.addArcPoints, and a ray to the right of the point
    ''' crosses the ring an odd number of times.
    ''' </summary>
    Public Function contains(ByVal testPoint As clsTopPnt, ByVal segDict As Dictionary(Of Integer, List(Of clsTopPnt))) As Boolean
        Dim ringPnts As New List(Of clsTopPnt)
        Dim segPnts As List(Of clsTopPnt)
        Dim tEdge As clsTopEdge = _startEdge
        Dim iV, idx As Integer
        Dim p1, p2 As clsTopPnt
        Dim isInside As Boolean = False
        Do
            segPnts = segDict.Item(tEdge.segmentID)
            For idx = 0 To segPnts.Count - 1
                iV = If(tEdge.edgeDirection, idx, segPnts.Count - 1 - idx)
                If segPnts(iV).pType = 0 Then
                    ringPnts.Add(segPnts(iV))
                Else
                    Algorithms.addArcPoints(ringPnts, segPnts(iV), segPnts(iV - 1), segPnts(iV + 1), tEdge.edgeDirection)
                End If
            Next
            tEdge = tEdge.nextE
        Loop Until tEdge Is _startEdge
        For idx = 0 To ringPnts.Count - 1
            p1 = ringPnts(idx)
            p2 = ringPnts((idx + 1) Mod ringPnts.Count)
            If (p1.y > testPoint.y) <> (p2.y > testPoint.y) Then
                If testPoint.x < p1.x + (testPoint.y - p1.y) * (p2.x - p1.x) / (p2.y - p1.y) Then
                    isInside = Not isInside
                End If
            End If
        Next
        Return isInside
    End Function
#End Region

End Class
End Namespace
