Namespace SelleNex
''' <summary>
''' Half-edge of the topology: one direction of a segment, from node n1 to node n2. Its twin runs the
''' other way; nextE is the edge that follows it around its ring.
''' </summary>
Public Class clsTopEdge

#Region " Class Members "

    Protected _n1 As String
    Protected _n2 As String
    Protected _segmentID As Integer
#End Region

#Region " Constructor "

    Public Sub New(ByVal startNode As String, ByVal endNode As String, ByVal segID As Integer)
        _n1 = startNode
        _n2 = endNode
        _segmentID = segID
    End Sub

#End Region

#Region " Class Properties "

    ''' <summary>Key of the node the edge leaves.</summary>
    Public ReadOnly Property n1() As String
        Get
            Return _n1
        End Get
    End Property

    ''' <summary>Key of the node the edge reaches.</summary>
    Public ReadOnly Property n2() As String
        Get
            Return _n2
        End Get
    End Property

    ''' <summary>ID of the segment whose points the edge runs along.</summary>
    Public ReadOnly Property segmentID() As Integer
        Get
            Return _segmentID
        End Get
    End Property

    Public Property twinE() As clsTopEdge

    ''' <summary>True when the edge follows the segment's stored point order.</summary>
    Public Property edgeDirection() As Boolean

    Public Property nextE() As clsTopEdge

    ''' <summary>Direction in degrees (-180 to 180) in which the edge leaves n1.</summary>
    Public Property segAngle() As Double

    ''' <summary>0 not yet walked, -1 walked and left out, otherwise the ID of its ring.</summary>
    Public Property polyID() As Integer
#End Region

End Class
End Namespace
