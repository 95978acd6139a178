' Half-edge record for a triangle mesh: each half-edge holds only its destination vertex, a link
' to a next half-edge, its twin, its triangle, an index and an edge type. Vertex numbers are
' 1-based positions in a clsVertex list, and the origin of a half-edge is read as its twin's
' destination, so both length functions need twinHE set before they are called.
Namespace SelleNex
Public Class clsHEdge

#Region " Class Members "

    ''' <summary>
    ''' Kinds of edge: Triangle is an ordinary edge; the kinds above it are boundaries that the
    ''' water walks mark. LandHull is the name the final clean-up reads for LandRegionHull.
    ''' </summary>
    Public Enum edgeTypes
        Triangle = 0
        EdgeHull = 2
        IslandHull = 3
        LandRegionHull = 5
        LandHull = LandRegionHull
    End Enum

    Protected _destVertex As Integer
    Protected _nextHE As clsHEdge
    Protected _twinHE As clsHEdge
    Protected _triangle As clsTriangle
    Protected _index As Integer
    Protected _edgeType As Integer
#End Region

#Region " Constructor "

    ''' <summary>
    ''' ver1 is not stored; index stays 0 and edgeType starts at 0, the Triangle kind.
    ''' </summary>
    Public Sub New(ByVal ver1 As Integer, ByVal ver2 As Integer)
        _destVertex = ver2
        _nextHE = Nothing
        _twinHE = Nothing
        _triangle = Nothing
        _edgeType = 0
    End Sub

#End Region

#Region " Class Properties "

    Public Property v2() As Integer
        Get
            Return _destVertex
        End Get
        Set(ByVal Value As Integer)
            _destVertex = Value
        End Set
    End Property

    Public Property nextHE() As clsHEdge
        Get
            Return _nextHE
        End Get
        Set(ByVal Value As clsHEdge)
            _nextHE = Value
        End Set
    End Property

    Public Property twinHE() As clsHEdge
        Get
            Return _twinHE
        End Get
        Set(ByVal Value As clsHEdge)
            _twinHE = Value
        End Set
    End Property

    Public Property triangle() As clsTriangle
        Get
            Return _triangle
        End Get
        Set(ByVal Value As clsTriangle)
            _triangle = Value
        End Set
    End Property

    Public Property index() As Integer
        Get
            Return _index
        End Get
        Set(ByVal Value As Integer)
            _index = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as Integer, so values outside edgeTypes are accepted.
    ''' </summary>
    Public Property edgeType() As Integer
        Get
            Return _edgeType
        End Get
        Set(ByVal Value As Integer)
            _edgeType = Value
        End Set
    End Property
#End Region

#Region " Class Functions "

    Public Function edgeLength(ByRef vertList As System.Collections.Generic.List(Of clsVertex)) As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim EL As Double

        ' Subtracting 1 turns the 1-based vertex number into a list position; if twinHE is
        ' Nothing, the twin reads below throw NullReferenceException.
        x1 = vertList(v2 - 1).x
        y1 = vertList(v2 - 1).y
        x2 = vertList(twinHE.v2 - 1).x
        y2 = vertList(twinHE.v2 - 1).y
        ' Example: vertices (0,0) and (3,4) give sqrt(9 + 16) = 5.
        EL = Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2))
        Return EL
    End Function

    Public Function edgeLength2(ByRef vertList As System.Collections.Generic.List(Of clsVertex)) As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim EL As Double

        x1 = vertList(v2 - 1).x
        y1 = vertList(v2 - 1).y
        x2 = vertList(twinHE.v2 - 1).x
        y2 = vertList(twinHE.v2 - 1).y
        ' Same as edgeLength without the square root, so the (0,0)-(3,4) edge gives 25; comparing
        ' squared lengths orders edges the same way as true lengths.
        EL = (x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2)
        Return EL
    End Function

#End Region

End Class
End Namespace
