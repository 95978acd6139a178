' Keeps a name, an ArcObjects IPoint geometry and a Double position together as one mutable
' record, read and changed through three matching properties.
Namespace SelleNex
Public Class ButPoint
    Protected _name As String
    Protected _point As ESRI.ArcGIS.Geometry.IPoint
    Protected _pos As Double

    ''' <summary>
    ''' Leaves every field at its default: Name and point return Nothing and Position returns 0
    ''' until they are set.
    ''' </summary>
    Public Sub New()

    End Sub  'New


    ''' <summary>
    ''' Fills all three fields in one step.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal pos As Double)
        _name = name
        _point = point
        _pos = pos
    End Sub 'New

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property point() As ESRI.ArcGIS.Geometry.IPoint
        Get
            Return _point
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geometry.IPoint)
            _point = Value
        End Set
    End Property

    Public Property Position() As Double
        Get
            Return _pos
        End Get
        Set(ByVal Value As Double)
            _pos = Value
        End Set
    End Property
End Class
End Namespace
