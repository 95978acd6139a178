Namespace SelleNex
''' <summary>
''' Vertex of a triangulation: its coordinates and one half-edge that leaves it.
''' </summary>
Public Class clsVertex

#Region " Class Members "

    Protected _x As Double
    Protected _y As Double
    Protected _z As Single
    Protected _he As clsHEdge
#End Region

#Region " Constructor "

    Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Single)
        _x = xCoor
        _y = yCoor
        _z = zCoor
        _he = Nothing
    End Sub

#End Region

#Region " Class Properties "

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

    Public Property he() As clsHEdge
        Get
            Return _he
        End Get
        Set(ByVal Value As clsHEdge)
            _he = Value
        End Set
    End Property
#End Region

End Class
End Namespace
