Namespace SelleNex
''' <summary>
''' Point of a topology segment: coordinates and its kind (0 plain vertex, geoFIG arc centre,
''' -1 end of a ring in the polygon file).
''' </summary>
Public Class clsTopPnt

#Region " Class Members "

    Protected _x As Double
    Protected _y As Double
    Protected _pType As Short
#End Region

#Region " Constructor "

    Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal pointType As Short)
        _x = xCoor
        _y = yCoor
        _pType = pointType
    End Sub

#End Region

#Region " Class Properties "

    Public ReadOnly Property x() As Double
        Get
            Return _x
        End Get
    End Property

    Public ReadOnly Property y() As Double
        Get
            Return _y
        End Get
    End Property

    Public ReadOnly Property pType() As Short
        Get
            Return _pType
        End Get
    End Property
#End Region

End Class
End Namespace
