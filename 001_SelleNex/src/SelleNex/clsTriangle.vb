Namespace SelleNex
''' <summary>
''' Triangle of a triangulation: one of its three half-edges, and the depth mark (inDA) that the
''' region searches set.
''' </summary>
Public Class clsTriangle

#Region " Class Members "

    Protected _he As clsHEdge
    Protected _inDA As Integer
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

    Public Property inDA() As Integer
        Get
            Return _inDA
        End Get
        Set(ByVal Value As Integer)
            _inDA = Value
        End Set
    End Property
#End Region

End Class
End Namespace
