Imports ESRI.ArcGIS.Geometry

Public Class DataClassTests

    <Fact>
    Public Sub MinHeapGivesItemsInKeyOrder()
        ' Starting with two slots and inserting five keys out of order makes the heap grow, and
        ' Min followed by RemoveMin must still yield the items in ascending key order.
        Dim heap As New MinHeap(Of String)(2)
        heap.Insert(5.0, "e")
        heap.Insert(1.0, "a")
        heap.Insert(3.0, "c")
        heap.Insert(4.0, "d")
        heap.Insert(2.0, "b")
        Dim order As New List(Of String)
        While heap.Size > 0
            order.Add(heap.Min)
            heap.RemoveMin()
        End While
        Assert.Equal(New String() {"a", "b", "c", "d", "e"}, order.ToArray())
        ' Once the heap is empty, both RemoveMin and MinKey throw.
        Assert.ThrowsAny(Of Exception)(Sub() heap.RemoveMin())
        Assert.ThrowsAny(Of Exception)(Function() heap.MinKey)

        ' A heap made with no slots grows on its first insert.
        Dim empty As New MinHeap(Of String)(0)
        empty.Insert(1.0, "x")
        Assert.Equal("x", empty.Min)
    End Sub

    <Fact>
    Public Sub Crc32GivesTheStandardCheckValue()
        Dim hash = New Crc32Hash().ComputeHash(Text.Encoding.ASCII.GetBytes("123456789"))
        ' BitConverter reads the first four hash bytes in the machine's byte order to form the
        ' expected value.
        Assert.Equal(&HCBF43926UI, BitConverter.ToUInt32(hash, 0))
    End Sub

    <Fact>
    Public Sub GridParamsCoverTheEnvelopeInWholeCells()
        Dim env As New EnvelopeClass()
        env.PutCoords(100, 200, 195, 240)
        ' The envelope is 95 by 40, so with cells of 10 there are 10 columns (9.5 rounded up) and
        ' 4 rows, and UpperRightX moves to 100 + 10 * 10 = 200.
        Dim plain As New clsGridParams(env, 10)
        Assert.Equal(10, plain.iWidth)
        Assert.Equal(4, plain.iHeight)
        Assert.Equal(100.0, plain.LowerLeftX)
        Assert.Equal(200.0, plain.UpperRightX)
        Assert.Equal(240.0, plain.UpperRightY)

        ' With the margin flag one extra cell is added on each side, giving 12 by 6; the lower
        ' left moves to (90, 190), and UpperRightX becomes 90 + 12 * 10 = 210.
        Dim margin As New clsGridParams(env, 10, True)
        Assert.Equal(12, margin.iWidth)
        Assert.Equal(6, margin.iHeight)
        Assert.Equal(90.0, margin.LowerLeftX)
        Assert.Equal(190.0, margin.LowerLeftY)
        Assert.Equal(210.0, margin.UpperRightX)

        ' No envelope or no cell size: no grid, and the caller is told.
        Assert.ThrowsAny(Of Exception)(Function() New clsGridParams(Nothing, 10))
        Assert.ThrowsAny(Of Exception)(Function() New clsGridParams(env, 0))
    End Sub

    <Fact>
    Public Sub DistanceComparerSortsNearestFirst()
        Dim items As New List(Of clsDist) From {New clsDist(1, 2, 7.5), New clsDist(1, 3, 0.5), New clsDist(2, 3, 3.0)}
        items.Sort(New DistanceComparer())
        ' Sorting by ascending distance gives 0.5, 3.0 and 7.5, whose ToIndex values are 3, 3 and
        ' 2.
        Assert.Equal(New Integer() {3, 3, 2}, items.Select(Function(d) d.ToIndex).ToArray())
        Assert.Equal(0.5, items(0).distance)
    End Sub

End Class
