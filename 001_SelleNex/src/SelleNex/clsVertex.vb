Namespace SelleNex
''' <summary>
''' Vertex of a triangulation: a point (x, y, z) and one half-edge that leaves it.
''' </summary>
Public Class clsVertex
    Inherits clsPoint

#Region " Class Members "

    Protected _he As clsHEdge
#End Region

#Region " Constructor "

    Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Single)
        MyBase.New(xCoor, yCoor, zCoor)
        _he = Nothing
    End Sub

#End Region

#Region " Class Properties "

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
