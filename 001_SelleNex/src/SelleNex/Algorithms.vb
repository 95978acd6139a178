Option Strict Off
Option Explicit On

Imports System.Math
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesFile
Imports SelleNex.modUtility

Namespace SelleNex
Module Algorithms


    ' 内積（外積）の正負により相対位置を判定（表計算で検算済み）
    Public Function orientation(ByRef p1 As clsTopPnt, ByRef p2 As clsTopPnt, ByRef q As clsTopPnt) As Integer
        ' r stays 0 if anything below throws, so a failure returns the same value as collinear
        ' points.
        Dim r As Integer
        Dim x1, y1 As Double
        Dim xq, yq As Double

        Try
            ' q は p1p2 より右 または 線上　なら lnum < 0
            ' q は p1p2 より左 または 線上　なら lnum > 0
            x1 = p2.x - p1.x
            y1 = p2.y - p1.y
            ' Measuring q from p2 instead of p1 gives the same cross-product sign, because (p2-p1)
            ' crossed with itself is zero.
            xq = q.x - p2.x
            yq = q.y - p2.y

            r = detSign(x1, y1, xq, yq)

        Catch ex As Exception

        End Try

        Return r
    End Function

    ' --------------------------------------------------------------------- 
    ' detSign
    ' ベクトルp=(x1,y1)とq=(x2,y2)の単純外積の符号を出力する
    ' 先に判定して返してしまうので再帰的
    ' --------------------------------------------------------------------- 
    Public Function detSign(ByVal x1 As Double, _
                            ByVal y1 As Double, _
                            ByVal x2 As Double, _
                            ByVal y2 As Double) As Integer

        ' The result is the sign of x1*y2 - y1*x2, reached by comparisons and reductions instead
        ' of forming that difference.
        Dim d As Integer = 1
        Dim roop As Long = 0
        Dim tmp, work As Double

        ' 符号処理　過程は符号を考えない　最後に採用する
        If x1 = 0 OrElse y2 = 0 Then

            ' bug fix 
            ' 一方が０処理を考慮
            If y1 = 0 OrElse x2 = 0 Then
                ' Both products x1*y2 and y1*x2 are zero here, so the determinant is 0.
                Return 0
            End If

            ' Here x1*y2 is zero, so the sign is that of -y1*x2.
            If y1 > 0 Then
                If x2 > 0 Then
                    Return -d
                Else
                    Return d
                End If
            Else
                If x2 > 0 Then
                    Return d
                Else
                    Return -d
                End If
            End If
        End If

        ' Here y1*x2 is zero, so the sign is that of x1*y2.
        If y1 = 0 OrElse x2 = 0 Then
            If y2 > 0 Then
                If x1 > 0 Then
                    Return d
                Else
                    Return -d
                End If
            Else
                If x1 > 0 Then
                    Return -d
                Else
                    Return d
                End If
            End If
        End If


        ' Bring both vectors into the upper half plane with 0 < y1 <= y2. Negating one vector or
        ' swapping them flips the determinant and d records it, while negating both keeps it.
        If 0 < y1 Then
            If 0 < y2 Then
                If y1 <= y2 Then
                Else
                    ' swap p and q
                    d = -d
                    tmp = x1 : x1 = x2 : x2 = tmp
                    tmp = y1 : y1 = y2 : y2 = tmp
                End If
            Else
                If y1 <= -y2 Then
                    d = -d
                    x2 = -x2 : y2 = -y2
                Else
                    ' swap p and q 
                    ' (x1 y1) = (-x2 -y2), (x2 y2) = (x1 y1)
                    tmp = x1 : x1 = -x2 : x2 = tmp
                    tmp = y1 : y1 = -y2 : y2 = tmp
                End If
            End If

        ElseIf 0 < y2 Then
            If -y1 <= y2 Then
                d = -d
                x1 = -x1 : y1 = -y1
            Else
                ' swap p and q 
                tmp = -x1 : x1 = x2 : x2 = tmp
                tmp = -y1 : y1 = y2 : y2 = tmp
            End If
        Else
            If y1 >= y2 Then
                x1 = -x1 : y1 = -y1 : x2 = -x2 : y2 = -y2
            Else
                d = -d
                ' swap p and q
                tmp = -x1 : x1 = -x2 : x2 = tmp ' (x1 y1) = (-x2 -y2)
                tmp = -y1 : y1 = -y2 : y2 = tmp ' (x2 y2) = (-x1 -y1)
            End If
        End If

        ' With 0 < y1 <= y2 the sign is already known unless x1 and x2 share a sign and |x1| <=
        ' |x2|. For example, x1 > 0 >= x2 makes x1*y2 - y1*x2 positive.
        If 0 < x1 Then
            If 0 < x2 Then
                If x1 <= x2 Then
                Else
                    Return d
                End If
            Else
                Return d
            End If
        ElseIf 0 < x2 Then
            Return -d
        Else
            If x1 >= x2 Then
                ' Mirroring in x flips the sign. Afterwards 0 < x1 <= x2 and 0 < y1 <= y2, which
                ' the loop relies on.
                d = -d : x1 = -x1 : x2 = -x2
            Else
                Return -d
            End If
        End If

        ' Each step subtracts a whole multiple of one vector from the other, which leaves the
        ' determinant unchanged, until a comparison settles the sign.
        While (True)
            roop = roop + 1
            work = Floor(x2 / x1)
            x2 = x2 - work * x1
            y2 = y2 - work * y1
            ' After the reduction 0 <= x2 < x1, so a negative y2 makes the determinant negative
            ' and y2 > y1 makes it positive.
            If y2 < 0 Then
                Return -d
            End If

            If y2 > y1 Then
                Return d
            End If

            If x1 > (x2 + x2) Then
                If y1 < (y2 + y2) Then
                    Return d
                End If
            Else
                If y1 > (y2 + y2) Then
                    Return -d
                Else
                    ' The determinant of vector 1 and (vector 1 - vector 2) is the negative of the
                    ' original, hence d = -d. This keeps vector 2 at most half of vector 1.
                    x2 = x1 - x2
                    y2 = y1 - y2

                    d = -d
                End If
            End If

            If y2 = 0 Then
                If x2 = 0 Then
                    Return 0
                Else
                    Return -d
                End If
            End If

            If x2 = 0 Then
                Return d
            End If

            ' Same reduction with the roles swapped, shrinking vector 1 by multiples of vector 2.
            work = Floor(x1 / x2)
            x1 = x1 - work * x2
            y1 = y1 - work * y2
            If y1 < 0 Then
                Return d
            End If
            If y1 > y2 Then
                Return -d
            End If
            If x2 > (x1 + x1) Then
                If y2 < (y1 + y1) Then
                    Return -d
                End If
            Else
                If y2 > (y1 + y1) Then
                    Return d
                Else
                    x1 = x2 - x1
                    y1 = y2 - y1

                    d = -d
                End If
            End If

            If y1 = 0 Then
                If x1 = 0 Then
                    Return 0
                End If
                Return d
            Else
                If x1 = 0 Then
                    Return -d
                End If
            End If

        End While

    End Function


    ''' <summary>
    ''' Appends points strictly between startPnt and endPnt on the circle about cenPnt and returns
    ''' how many were added. startPnt and endPnt themselves are never added. If cenPnt.pType is
    ''' neither arc type, nothing is added and 0 is returned.
    ''' </summary>
    Public Function addArcPoints(ByRef ringPointList As List(Of clsTopPnt), ByRef cenPnt As clsTopPnt, ByRef startPnt As clsTopPnt, ByRef endPnt As clsTopPnt, ByVal bEdgeDirection As Boolean) As Integer
        Dim startAngle, endAngle As Double
        Dim maxPnts As Integer
        Dim numOfPnts As Integer
        Dim xDist, yDist, radDist As Double
        Dim cnt As Integer
        Dim desiredAngle As Double
        Dim xOffset, yOffset, x, y As Double
        Const angle_incr As Double = 0.02 ' rads
        Dim pi As Double = 4 * Atan(1)

        numOfPnts = 0

        Try
            ' determine radius
            xDist = (cenPnt.x - startPnt.x)
            yDist = (cenPnt.y - startPnt.y)

            ' The radius comes from startPnt only. endPnt contributes just its angle.
            radDist = Sqrt((xDist * xDist) + (yDist * yDist))

            If bEdgeDirection Then

                ' geometry is INCREASING in angle from startPnt to endPnt
                If cenPnt.pType = geoFIG.geoARC_INCREASING Then
                    ' get start angle and end angle for arc
                    startAngle = Atan2((startPnt.y - cenPnt.y), (startPnt.x - cenPnt.x))
                    endAngle = Atan2((endPnt.y - cenPnt.y), (endPnt.x - cenPnt.x))
                    ' determine maxPnts if getting points by interpolating if more than 2 intermediate points
                    If (endAngle <= startAngle) Then endAngle = endAngle + 2 * pi
                    ' Equal start and end angles give a full turn. Points are spaced angle_incr
                    ' apart and the loop adds maxPnts - 2 of them, so none are added when the
                    ' sweep is below 0.06 rad. Example: a quarter arc with sweep 1.5708 gives
                    ' maxPnts 78 and 76 points, the last 1.52 rad from the start.
                    maxPnts = Floor((endAngle - startAngle) / angle_incr)
                    ' loop thru maxPnts
                    For cnt = 1 To maxPnts - 2
                        ' desired angle
                        desiredAngle = startAngle + (cnt * angle_incr)
                        ' get points on arc or within domain and add them to List
                        xOffset = radDist * Cos(desiredAngle) : yOffset = radDist * Sin(desiredAngle)
                        x = cenPnt.x + xOffset : y = cenPnt.y + yOffset

                        ringPointList.Add(New clsTopPnt(x, y, 0))
                        numOfPnts = numOfPnts + 1
                    Next cnt
                ElseIf cenPnt.pType = geoFIG.geoARC_DECREASING Then

                    ' geometry is DECREASING in angle from startPnt to endPnt
                    ' get start angle and end angle for arc
                    startAngle = Atan2((startPnt.y - cenPnt.y), (startPnt.x - cenPnt.x))
                    endAngle = Atan2((endPnt.y - cenPnt.y), (endPnt.x - cenPnt.x))
                    ' determine maxPnts if getting points by interpolating if more than 2 intermediate points
                    If (startAngle <= endAngle) Then startAngle = startAngle + 2 * pi
                    ' Same counting as the increasing case, with the sweep measured downward from
                    ' startAngle.
                    maxPnts = Floor((startAngle - endAngle) / angle_incr)
                    ' loop thru maxPnts
                    For cnt = 1 To maxPnts - 2
                        ' desired angle
                        desiredAngle = startAngle - (cnt * angle_incr)
                        ' get points on arc or within domain and add them to List
                        xOffset = radDist * Cos(desiredAngle) : yOffset = radDist * Sin(desiredAngle)
                        x = cenPnt.x + xOffset : y = cenPnt.y + yOffset
                        ringPointList.Add(New clsTopPnt(x, y, 0))
                        numOfPnts = numOfPnts + 1
                    Next cnt
                End If
            Else
                ' edge direction is from endPnt to startPnt
                ' geometry is INCREASING in angle from startPnt to endPnt
                If cenPnt.pType = geoFIG.geoARC_INCREASING Then
                    ' get start angle and end angle for arc
                    startAngle = Atan2((startPnt.y - cenPnt.y), (startPnt.x - cenPnt.x))
                    endAngle = Atan2((endPnt.y - cenPnt.y), (endPnt.x - cenPnt.x))
                    ' determine maxPnts if getting points by interpolating if more than 2 intermediate points
                    If (endAngle <= startAngle) Then endAngle = endAngle + 2 * pi

                    ' The edge runs from endPnt to startPnt, so points are generated from endAngle
                    ' back toward startAngle and the list follows the edge direction.
                    maxPnts = Floor((endAngle - startAngle) / angle_incr)
                    ' loop thru maxPnts
                    For cnt = 1 To maxPnts - 2
                        ' desired angle
                        desiredAngle = endAngle - (cnt * angle_incr)
                        ' get points on arc or within domain and add them to List
                        xOffset = radDist * Cos(desiredAngle) : yOffset = radDist * Sin(desiredAngle)
                        x = cenPnt.x + xOffset : y = cenPnt.y + yOffset

                        ringPointList.Add(New clsTopPnt(x, y, 0))
                        numOfPnts = numOfPnts + 1
                    Next cnt
                ElseIf cenPnt.pType = geoFIG.geoARC_DECREASING Then
                    ' geometry is DECREASING in angle from startPnt to endPnt
                    ' get start angle and end angle for arc
                    startAngle = Atan2((startPnt.y - cenPnt.y), (startPnt.x - cenPnt.x))
                    endAngle = Atan2((endPnt.y - cenPnt.y), (endPnt.x - cenPnt.x))
                    ' determine maxPnts if getting points by interpolating if more than 2 intermediate points
                    If (startAngle <= endAngle) Then startAngle = startAngle + 2 * pi
                    ' Same reversal, walking upward from endAngle.
                    maxPnts = Floor((startAngle - endAngle) / angle_incr)
                    ' loop thru maxPnts
                    For cnt = 1 To maxPnts - 2
                        ' desired angle
                        desiredAngle = endAngle + (cnt * angle_incr)
                        ' get points on arc or within domain and add them to List
                        xOffset = radDist * Cos(desiredAngle) : yOffset = radDist * Sin(desiredAngle)
                        x = cenPnt.x + xOffset : y = cenPnt.y + yOffset

                        ringPointList.Add(New clsTopPnt(x, y, 0))
                        numOfPnts = numOfPnts + 1
                    Next cnt
                End If
            End If
            Return numOfPnts
        Catch ex As Exception
            ' Points appended before an exception stay in ringPointList even though 0 is returned.
            Return 0
        End Try
    End Function

End Module
End Namespace
