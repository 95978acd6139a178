' Derives a raster grid from an ArcGIS envelope and a cell size: the lower-left corner comes from
' the envelope, optionally pushed out by one cell, the column and row counts round the extent up
' to whole cells, and the upper-right corner is rebuilt from those counts. All of it happens once
' in the constructor; the setters afterwards change one value without recomputing the others.
Imports ESRI.ArcGIS.Geometry
Namespace SelleNex
Public Class clsGridParams

#Region " Class Members "

    Protected _lowerLeftX As Double
    Protected _lowerLeftY As Double
    Protected _upperRightX As Double
    Protected _upperRightY As Double
    Protected _width As Integer
    Protected _height As Integer
    Protected _cellsize As Double

#End Region

#Region " Constructor "

    Public Sub New(ByVal pEnv As IEnvelope, ByVal dCellSize As Double, Optional ByVal bAdd As Boolean = False)
        ' Any exception reaches the caller: a Nothing envelope, or a zero cell size, which makes
        ' the division infinite, so that CInt throws.
        Try
            Dim dWidth As Double
            Dim dHeight As Double
            _cellsize = dCellSize
            ' With bAdd a one-cell margin is added on every side, so the extent grows by two cells
            ' in each direction.
            If bAdd = True Then
                _lowerLeftX = pEnv.XMin - dCellSize
                _lowerLeftY = pEnv.YMin - dCellSize
                dWidth = pEnv.Width + dCellSize * 2
                dHeight = pEnv.Height + dCellSize * 2

            Else
                _lowerLeftX = pEnv.XMin
                _lowerLeftY = pEnv.YMin
                dWidth = pEnv.Width
                dHeight = pEnv.Height
            End If

            ' Example: width 10.5 and cell size 2 give 5.25, rounded up to 6 columns; with bAdd
            ' the width is 14.5, giving 7.25 and so 8 columns.
            _width = CInt(Math.Ceiling(dWidth / _cellsize))
            _height = CInt(Math.Ceiling(dHeight / _cellsize))
            ' Because counts were rounded up, the upper-right corner can lie beyond the envelope:
            ' 6 columns of 2 put it 12 past the lower-left X, not 10.5.
            _upperRightX = _lowerLeftX + _width * _cellsize
            _upperRightY = _lowerLeftY + _height * _cellsize
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region " Class Properties "

    Public Property LowerLeftX() As Double
        Get
            Return _lowerLeftX
        End Get
        Set(ByVal Value As Double)
            _lowerLeftX = Value
        End Set
    End Property

    Public Property LowerLeftY() As Double
        Get
            Return _lowerLeftY
        End Get
        Set(ByVal Value As Double)
            _lowerLeftY = Value
        End Set
    End Property

    Public Property UpperRightX() As Double
        Get
            Return _upperRightX
        End Get
        Set(ByVal Value As Double)
            _upperRightX = Value
        End Set
    End Property

    Public Property UpperRightY() As Double
        Get
            Return _upperRightY
        End Get
        Set(ByVal Value As Double)
            _upperRightY = Value
        End Set
    End Property

    Public Property iWidth() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = Value
        End Set
    End Property

    Public Property iHeight() As Integer
        Get
            Return _height
        End Get
        Set(ByVal Value As Integer)
            _height = Value
        End Set
    End Property

    Public Property cellSize() As Double
        Get
            Return _cellsize
        End Get
        Set(ByVal Value As Double)
            _cellsize = Value
        End Set
    End Property

#End Region

End Class
End Namespace
