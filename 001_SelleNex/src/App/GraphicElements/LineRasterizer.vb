' Turns line segments into arrays of integer grid cells. ETR_ThickLine takes real end points and
' walks the cells the segment crosses, from the end with the smaller x. It spreads the third value
' linearly over those cells and returns Nothing on any exception. ETR_BrezLine takes integer end
' points and builds a Bresenham path of max(|dx|,|dy|)+1 cells with the third value 0. The two
' functions share no state.
Imports SelleNex

Namespace App.GraphicElements
Module LineRasterizer

    Public Function ETR_ThickLine(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As clsXYZ()
        Try
            Dim oPointList As New List(Of clsXYZ)
            Dim oPoint As clsXYZ
            Dim nXstart, nZstart, nYstart As Double
            Dim nXend, nYend, nZend As Double
            Dim nStep As Integer
            Dim nSide As Integer
            Dim nDeltaZ As Double
            Dim nDeltaA As Double
            Dim nAngle As Double
            Dim nCurX, nCurY As Integer
            Dim nCurZ As Double
            Dim nXYStep As Integer
            Dim nXZStep As Integer
            Dim nJX, nJY, nJZ As Double
            Dim nJXX, nJXY As Double
            Dim nJDX As Double
            Dim nStepX As Integer
            Dim nCellX, nCellY As Integer

            nXstart = x1
            nYstart = y1
            nZstart = z1
            nXend = x2
            nYend = y2
            nZend = z2
            ' The end points are swapped so the walks below run with x increasing; the z values
            ' travel with their points.
            If x1 > x2 Then
                nXstart = x2
                nYstart = y2
                nZstart = z2
                nXend = x1
                nYend = y1
                nZend = z1
            End If

            ' Single column: rows are walked inclusively, up or down; rows 2 to 5 (or 5 to 2) with
            ' z 10 to 16 give z 10, 12, 14, 16.
            If Math.Floor(nXstart) = Math.Floor(nXend) Then
                nCurX = CInt(Math.Floor(nXstart))
                nCurY = CInt(Math.Floor(nYstart))
                nStepX = CInt(Math.Floor(nYend))
                nStep = nStepX - nCurY
                If nStep <> 0 Then
                    nDeltaZ = (nZend - nZstart) / Math.Abs(nStep)
                Else
                    nDeltaZ = 0
                End If
                nSide = 1
                If nYstart > nYend Then nSide = -1
                nCurZ = nZstart
                Dim nYi, nYe, ny As Integer
                nYi = nCurY
                nYe = nStepX
                For ny = nYi To nYe Step nSide
                    oPoint = New clsXYZ(nCurX, ny, CSng(nCurZ))
                    oPointList.Add(oPoint)
                    nCurZ = nCurZ + nDeltaZ
                Next
                GoTo exit_model
            End If

            ' Single row: here nCurY holds the last column. For x 1.5 to 4.2 on row 3 with z 0 to
            ' 6, the cells are x 1 to 4 and z steps by 6/3 = 2, giving z values 0, 2, 4 and 6.
            If Math.Floor(nYstart) = Math.Floor(nYend) Then
                nXYStep = CInt(Math.Floor(nYstart))
                nCurX = CInt(Math.Floor(nXstart))
                nCurY = CInt(Math.Floor(nXend))
                nXZStep = nCurY - nCurX
                If nXZStep <> 0 Then
                    nDeltaA = (nZend - nZstart) / (nXZStep)
                Else
                    nDeltaA = 0
                End If
                nSide = 1
                If nXstart > nXend Then nSide = -1
                nAngle = nZstart
                Dim nXi, nXe, nx As Integer
                nXi = nCurX
                nXe = nCurY
                For nx = nXi To nXe Step nSide
                    oPoint = New clsXYZ(nx, nXYStep, CSng(nAngle))
                    oPointList.Add(oPoint)
                    nAngle = nAngle + nDeltaA
                Next
                GoTo exit_model
            End If

            ' The columns differ here, so dx is not zero. nJY is the y change per unit x and nJXY
            ' is the z change per unit x.
            nJY = (nYend - nYstart) / (nXend - nXstart)
            nJZ = nZstart
            nJX = nXend - nXstart
            If nJX <> 0 Then
                nJXY = (nZend - nZstart) / nJX
            Else
                nJXY = 0
            End If

            ' Each pass lists the current cell with the z where the walk entered it, then moves to
            ' whichever comes first, the next column edge or the next row edge. From (0.5,0.2) to
            ' (2.5,1.4) with z 0 to 4, the slope is 0.6 and the cells are (0,0) z0, (1,0) z1,
            ' (1,1) z2.67 and (2,1) z3. The walk then reaches x=3 and stops.
            Do While nXstart < nXend
                nCellX = CInt(Math.Floor(nXstart))
                nCellY = CInt(Math.Floor(nYstart))
                oPoint = New clsXYZ(nCellX, nCellY, CSng(nJZ))
                oPointList.Add(oPoint)
                ' This is the distance to the next column edge; it is 1 when x sits exactly on an
                ' edge.
                nJDX = Math.Floor(nXstart + 1) - nXstart
                nJXX = nJDX * nJY

                If Int(Math.Floor(nYstart + nJXX)) = nCellY Then
                    nXstart = nXstart + nJDX
                    nYstart = nYstart + nJXX
                    nJZ = nJZ + nJXY * nJDX
                ElseIf nJY < 0 Then
                    ' Steps just past the row edge, so the next cell is the row below and this
                    ' cell is not listed twice.
                    nJXX = nCellY - nYstart - 0.0000000001
                    If nJXX > -0.0000000001 Then
                        nJXX = -0.0000000001
                    End If
                    nJDX = nJXX / nJY
                    nXstart = nXstart + nJDX
                    nYstart = nYstart + nJXX
                    nJZ = nJZ + nJXY * nJDX
                Else
                    ' With a rising slope the walk lands exactly on the next row's lower edge. The
                    ' 1e-10 minimum keeps y moving so the loop cannot stall.
                    nJXX = nCellY + 1 - nYstart
                    If nJXX < 0.0000000001 Then
                        nJXX = 0.0000000001
                    End If
                    nJDX = nJXX / nJY
                    nXstart = nXstart + nJDX
                    nYstart = nYstart + nJXX
                    nJZ = nJZ + nJXY * nJDX
                End If

            Loop
exit_model:

            ETR_ThickLine = oPointList.ToArray
            Exit Function
        Catch ex As Exception
            ETR_ThickLine = Nothing
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' dx1 and dy1 form the diagonal step. dx2 and dy2 form the straight step along the major axis,
    ''' which starts horizontal.
    ''' </summary>
    Public Function ETR_BrezLine(ByVal x As Integer, ByVal y As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As clsXYZ()
        Dim oPoint As clsXYZ
        Dim OutPath() As clsXYZ
        Dim w, h, dx1, dy1, dx2, dy2 As Integer
        Dim longest, shortest, numerator As Integer
        w = x2 - x
        h = y2 - y
        dx1 = 0
        dy1 = 0
        dx2 = 0
        dy2 = 0
        Try
            If w < 0 Then
                dx1 = (-1)
            ElseIf w > 0 Then
                dx1 = 1
            End If

            If h < 0 Then
                dy1 = -1
            ElseIf h > 0 Then
                dy1 = 1
            End If

            If w < 0 Then
                dx2 = -1
            ElseIf w > 0 Then
                dx2 = 1
            End If

            longest = Math.Abs(w)
            shortest = Math.Abs(h)

            ' When y is the major axis, or the run is an exact diagonal, the straight step becomes
            ' vertical.
            If longest <= shortest Then
                longest = Math.Abs(h)
                shortest = Math.Abs(w)
                If h < 0 Then
                    dy2 = -1
                ElseIf h > 0 Then
                    dy2 = 1
                End If
                dx2 = 0
            End If
            ' ReDim gives longest+1 slots, so both end points are included; a zero-length line
            ' yields one cell.
            ReDim OutPath(longest)
            numerator = longest >> 1

            Dim nx As Integer

            For nx = 0 To longest
                oPoint = New clsXYZ(x, y, 0)
                OutPath(nx) = oPoint
                numerator = numerator + shortest
                ' The error sum starts at longest/2, and a diagonal step is taken once it reaches
                ' longest. From (0,0) to (4,2) this gives (0,0), (1,1), (2,1), (3,2) and (4,2).
                If Not (numerator < longest) Then
                    numerator = numerator - longest
                    x = x + dx1
                    y = y + dy1
                Else
                    x = x + dx2
                    y = y + dy2
                End If
            Next
            ETR_BrezLine = OutPath
        Catch ex As Exception
            ETR_BrezLine = Nothing
        End Try
    End Function

End Module
End Namespace
