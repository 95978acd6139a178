Namespace SelleNex
''' <summary>
''' Grid cell (column x, row y) with a height z.
''' </summary>
Public Class clsXYZ

#Region " Class Members "

    ''' <summary>
    ''' The class itself never changes the column, row and height after the constructor sets them,
    ''' and callers can only read them through the read-only properties below.
    ''' </summary>
    Protected _x As Integer
    Protected _y As Integer
    Protected _z As Single
#End Region

#Region " Constructor "

    ''' <summary>
    ''' No range check is made, so negative or out-of-grid cell indices are stored exactly as given.
    ''' </summary>
    Public Sub New(ByVal xCell As Integer, ByVal yCell As Integer, ByVal zVal As Single)
        _x = xCell
        _y = yCell
        _z = zVal
    End Sub

#End Region

#Region " Class Properties "

    Public ReadOnly Property x() As Integer
        Get
            Return _x
        End Get
    End Property

    Public ReadOnly Property y() As Integer
        Get
            Return _y
        End Get
    End Property

    Public ReadOnly Property z() As Single
        Get
            Return _z
        End Get
    End Property
#End Region

End Class
End Namespace
