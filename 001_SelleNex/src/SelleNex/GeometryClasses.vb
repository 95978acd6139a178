' Plain data holders for the geometry work: a run of pixel columns within one row, a point with
' double x and y and a single-precision z, a segment stored as two coordinate pairs, and an edge
' that wraps a half-edge with a length. None of them compute anything; each constructor copies its
' arguments into protected fields, and read/write properties expose those fields unchanged. The
' edge's length is not set by its constructor, so it reads 0 until a caller assigns it, for
' example from clsHEdge.edgeLength.
Option Strict Off
Option Explicit On

Namespace SelleNex

''' <summary>
''' Range of pixels from a row
''' </summary>
Public Class clsRange
    ''' <summary>
    ''' Row index plus the first and last column of the run; the constructor does not check that the
    ''' start is at or before the end.
    ''' </summary>
    Protected _row As Integer
    Protected _startColumn As Integer
    Protected _endColumn As Integer

    Public Sub New(ByVal y As Integer, ByVal x1 As Integer, ByVal x2 As Integer)
        ' Constructor
        _row = y
        _startColumn = x1
        _endColumn = x2
    End Sub

    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

    Public Property StartColumn() As Integer
        Get
            Return _startColumn
        End Get
        Set(ByVal Value As Integer)
            _startColumn = Value
        End Set
    End Property

    Public Property EndColumn() As Integer
        Get
            Return _endColumn
        End Get
        Set(ByVal Value As Integer)
            _endColumn = Value
        End Set
    End Property

End Class 'clsRange

''' <summary>
''' Point - Coordinates
''' </summary>
Public Class clsPoint
    Protected _x As Double
    Protected _y As Double
    ''' <summary>
    ''' z is Single while x and y are Double, so a z assigned from a Double loses precision.
    ''' </summary>
    Protected _z As Single

    Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Single)
        _x = xCoor
        _y = yCoor
        _z = zCoor
    End Sub

    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(ByVal Value As Double)
            _x = Value
        End Set
    End Property

    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(ByVal Value As Double)
            _y = Value
        End Set
    End Property

    Public Property z() As Single
        Get
            Return _z
        End Get
        Set(ByVal Value As Single)
            _z = Value
        End Set
    End Property

End Class 'clsPoint

''' <summary>
''' Segment from two points
''' </summary>
Public Class clsSegment
    ''' <summary>
    ''' The segment keeps its ends as four raw coordinates rather than two clsPoint objects, so
    ''' changing a point elsewhere never moves a segment.
    ''' </summary>
    Protected _startX As Double
    Protected _startY As Double
    Protected _endX As Double
    Protected _endY As Double

    Public Sub New(ByVal xCoor1 As Double, ByVal yCoor1 As Double, ByVal xCoor2 As Double, ByVal yCoor2 As Double)
        _startX = xCoor1
        _startY = yCoor1
        _endX = xCoor2
        _endY = yCoor2
    End Sub

    Public Property StartX() As Double
        Get
            Return _startX
        End Get
        Set(ByVal Value As Double)
            _startX = Value
        End Set
    End Property

    Public Property StartY() As Double
        Get
            Return _startY
        End Get
        Set(ByVal Value As Double)
            _startY = Value
        End Set
    End Property

    Public Property EndX() As Double
        Get
            Return _endX
        End Get
        Set(ByVal Value As Double)
            _endX = Value
        End Set
    End Property

    Public Property EndY() As Double
        Get
            Return _endY
        End Get
        Set(ByVal Value As Double)
            _endY = Value
        End Set
    End Property
End Class 'clsSegment

Public Class clsEdge
    Protected _hEdge As clsHEdge
    ''' <summary>
    ''' Left at 0 by the constructor; nothing here derives it from hEdge.
    ''' </summary>
    Protected _edgeLength As Double

    Public Sub New(ByVal hEdge As clsHEdge)
        _hEdge = hEdge
    End Sub

    Public Property hEdge() As clsHEdge
        Get
            Return _hEdge
        End Get
        Set(ByVal Value As clsHEdge)
            _hEdge = Value
        End Set
    End Property

    Public Property edgeLength() As Double
        Get
            Return _edgeLength
        End Get
        Set(ByVal Value As Double)
            _edgeLength = Value
        End Set
    End Property
End Class 'clsEdge
End Namespace
