' A record that pairs two integer indexes with a distance between them; the parameterless
' constructor zeroes all three and the other sets them as given.
Namespace SelleNex
Public Class clsDist

#Region " Class Members "

    Protected _fromIndex As Integer
    Protected _toIndex As Integer
    Protected _distance As Double


#End Region

#Region " Constructor "

    Public Sub New()
        _fromIndex = 0
        _toIndex = 0
        _distance = 0
    End Sub

    ''' <summary>
    ''' No check is made on the indexes or the distance, so negative or out-of-range values are
    ''' stored as passed.
    ''' </summary>
    Public Sub New(ByVal i1 As Integer, ByVal i2 As Integer, ByVal Dist As Double)
        _fromIndex = i1
        _toIndex = i2
        _distance = Dist

    End Sub

#End Region

#Region " Class Properties "

    Public Property FromIndex() As Integer
        Get
            Return _fromIndex
        End Get
        Set(ByVal Value As Integer)
            _fromIndex = Value
        End Set
    End Property

    Public Property ToIndex() As Integer
        Get
            Return _toIndex
        End Get
        Set(ByVal Value As Integer)
            _toIndex = Value
        End Set
    End Property

    Public Property distance() As Double
        Get
            Return _distance
        End Get
        Set(ByVal Value As Double)
            _distance = Value
        End Set
    End Property

#End Region

End Class
End Namespace
