''' <summary>
''' Checks the geometry helpers against hand-worked cases: the sign that Algorithms.orientation
''' gives, the points that Algorithms.addArcPoints adds for an arc walked in each direction, and the
''' cells that LineRasterizer gives for thin and thick lines. Cells turns a cell array into one
''' string of x,y,z triples, so a whole line is compared with a single Assert.Equal.
''' </summary>
Public Class GeometryAlgorithmTests

    Private Shared Function Cells(ByVal pts() As clsXYZ) As String
        ' InvariantCulture fixes the decimal separator, so the expected strings hold under any
        ' machine locale.
        Return String.Join(" ", pts.Select(Function(p) String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", p.x, p.y, p.z)))
    End Function

    <Fact>
    Public Sub OrientationTellsLeftRightAndCollinear()
        Dim p1 As New clsTopPnt(0, 0, 0)
        Dim p2 As New clsTopPnt(10, 0, 0)
        ' The point (12, 5) lies left of the ray from (0,0) to (10,0), which gives 1. The point
        ' (12, -5) lies right of it, which gives -1. The point (20, 0) lies on its extension,
        ' which gives 0.
        Assert.Equal(1, Algorithms.orientation(p1, p2, New clsTopPnt(12, 5, 0)))
        Assert.Equal(-1, Algorithms.orientation(p1, p2, New clsTopPnt(12, -5, 0)))
        Assert.Equal(0, Algorithms.orientation(p1, p2, New clsTopPnt(20, 0, 0)))
    End Sub

    <Fact>
    Public Sub ArcPointsLieOnTheCircleBetweenStartAndEnd()
        Dim centre As New clsTopPnt(0, 0, CShort(geoFIG.geoARC_INCREASING))
        Dim startPnt As New clsTopPnt(10, 0, 0)
        Dim endPnt As New clsTopPnt(0, 10, 0)
        Dim ring As New List(Of clsTopPnt)
        ' This is a quarter circle of radius 10 about the origin, from 0 to 90 degrees. The
        ' returned count equals the number of points added, and every point lies strictly inside
        ' the quadrant, so neither end point is among them.
        Dim n = Algorithms.addArcPoints(ring, centre, startPnt, endPnt, True)
        Assert.Equal(76, n)
        Assert.Equal(76, ring.Count)
        For Each p In ring
            Assert.Equal(10.0, Math.Sqrt(p.x * p.x + p.y * p.y), 6)
            Assert.True(p.x > 0 AndAlso p.y > 0)
        Next
        ' Counter-clockwise from the start: angles rise.
        Assert.True(Math.Atan2(ring(0).y, ring(0).x) < Math.Atan2(ring(75).y, ring(75).x))

        ' Walked against the edge direction, the same arc is listed from the end back to the start.
        Dim back As New List(Of clsTopPnt)
        Assert.Equal(76, Algorithms.addArcPoints(back, centre, startPnt, endPnt, False))
        Assert.True(back.All(Function(p) p.x > 0 AndAlso p.y > 0))
        Assert.True(Math.Atan2(back(0).y, back(0).x) > Math.Atan2(back(75).y, back(75).x))
    End Sub

    <Fact>
    Public Sub BrezLineStepsRisingAndFalling()
        ' From (0,0) to (4,2), y rises one row every two columns. From (0,3) to (4,0), y falls. In
        ' both lines each x column gets exactly one cell.
        Assert.Equal("0,0,0 1,1,0 2,1,0 3,2,0 4,2,0", Cells(LineRasterizer.ETR_BrezLine(0, 0, 4, 2)))
        Assert.Equal("0,3,0 1,2,0 2,1,0 3,1,0 4,0,0", Cells(LineRasterizer.ETR_BrezLine(0, 3, 4, 0)))
    End Sub

    <Fact>
    Public Sub ThickLineGivesCrossedCellsWithHeights()
        ' The line runs between cell centres at .5 and crosses four cells. Its z rises by 5 per
        ' cell from the start's 10, so the last cell gets 25 rather than the end's 30.
        Assert.Equal("0,0,10 1,0,15 1,1,20 2,1,25", Cells(LineRasterizer.ETR_ThickLine(0.5, 0.5, 10, 2.5, 1.5, 30)))
        Assert.Equal("0,1,10 1,1,15 1,0,20 2,0,25", Cells(LineRasterizer.ETR_ThickLine(0.5, 1.5, 10, 2.5, 0.5, 30)))
        ' One column, rising and falling rows: z still runs from the start's to the end's.
        Assert.Equal("3,2,10 3,3,12 3,4,14 3,5,16", Cells(LineRasterizer.ETR_ThickLine(3.5, 2.5, 10, 3.5, 5.5, 16)))
        ' Reversing the rows lists the same column from top to bottom with the same z sequence.
        Assert.Equal("3,5,10 3,4,12 3,3,14 3,2,16", Cells(LineRasterizer.ETR_ThickLine(3.5, 5.5, 10, 3.5, 2.5, 16)))
    End Sub

End Class
