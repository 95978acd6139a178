Namespace SelleNex
' Implementation of a Min Heap as described here:
' http://en.wikipedia.org/wiki/Binary_heap
'
' performance is o(log(n)) for insert() and removeMin()
' Best for priority queues.
Public Class MinHeap(Of T)

    Private Shared _defaultCapacity As Integer = 64

    ' Constructors

    Public Sub New()
        Me.New(_defaultCapacity)
    End Sub

    ' Pre-allocate an array
    '
    ' @param iCapacity - the number of slots to create in the array initially
    ' @exception negative capacity size

    Public Sub New(ByVal iCapacity As Integer)
        ' The bound is the last index, so each array gets iCapacity slots.
        _c = New T(iCapacity - 1) {}
        _k = New Double(iCapacity - 1) {}

        Capacity = iCapacity
        Size = 0
    End Sub


    ' Properties

    Public Property Size() As Integer
        Get
            Return _size
        End Get
        Private Set(ByVal value As Integer)
            _size = value
        End Set
    End Property

    Public Property Capacity() As Integer
        Get
            Return _capacity
        End Get
        Private Set(ByVal value As Integer)
            _capacity = value
        End Set
    End Property

    ' Public API

    ' Add an object to the heap.
    '
    ' @param key - ranking of this element
    ' @param value - the object to add to the datastructure
    Public Sub Insert(ByVal key As Double, ByVal value As T)
        ' Doubling keeps growth cheap over many inserts; 64 slots become 128, and none become
        ' one. Both arrays grow together to stay parallel.
        If Size >= Capacity Then
            ' We need to allocate more memory and increase capacity
            Capacity = Math.Max(Capacity * 2, 1)
            Dim c = New T(Capacity - 1) {}
            Array.Copy(_c, c, _c.Length)
            _c = c

            Dim k = New Double(Capacity - 1) {}
            Array.Copy(_k, k, _k.Length)
            _k = k
        End If

        _c(Size) = value
        _k(Size) = key
        bubbleUp(Size)
        Size += 1
    End Sub

    ' Remove the minimum object from the heap.
    '
    ' @exception Exception if there are no items in the heap
    Public Sub RemoveMin()
        If Size = 0 Then
            Throw New Exception()
        End If

        ' Decrementing first makes Size point at the last item. pushDown reads Size, so the
        ' vacated slot is left out. With one item, slot 0 is copied onto itself and then cleared.
        Size -= 1

        _c(0) = _c(Size)
        _k(0) = _k(Size)

        ' Only _c is cleared, so the removed item is no longer referenced by the array.
        _c(Size) = Nothing ' Free the object's memory, not needed anymore

        pushDown(0)
    End Sub

    ' Get the object with the minimum rank.
    ' Does not change the data structure.
    '
    ' @return The object that is at the front of the heap (unchanged)
    Public ReadOnly Property Min() As T
        Get
            If Size = 0 Then
                Throw New Exception()
            End If

            Return _c(0)
        End Get
    End Property

    ' Get the minimum rank.
    ' Does not change the data structure.
    '
    ' @return the rank of the object at the front of the heap.
    Public ReadOnly Property MinKey() As Double
        Get
            If Size = 0 Then
                Throw New Exception()
            End If

            Return _k(0)
        End Get
    End Property

    ' Bubble up the element at the specified index inside the heap to its correct location.
    ' When adding an element, we will add it to where there is an empty spot.
    '
    ' @param index - The index to start from to traverse and find a better parent for.
    ' The index assumes the heap is already in order and one heap item will be out of order.
    Private Sub bubbleUp(ByVal index As Integer)
        ' Find parent
        Dim parent = (index - 1) \ 2

        ' The parent is (index - 1) \ 2, so indices 5 and 6 both map to 2. The strict comparison
        ' means equal keys stop the climb.
        Do While index <> 0 AndAlso _k(index) < _k(parent)
            ' swap this node with parent and climb the tree.
            Dim tmp = _c(parent)
            Dim tmpk = _k(parent)

            _c(parent) = _c(index)
            _k(parent) = _k(index)
            _c(index) = tmp
            _k(index) = tmpk

            ' Update the current index and parent pointers as you traverse up the tree
            index = parent
            parent = (index - 1) \ 2
        Loop
    End Sub

    ' Move an element at a certain index down in the heap to its right location.
    '
    ' @param index - The index to start the search from.
    ' Assumes the heap is ordered and only 1 item (the one at "index") is out of order.
    Private Sub pushDown(ByVal index As Integer)
        ' Children of index i sit at 2i+1 and 2i+2, so index 2 has children 5 and 6.
        Dim childIndex = index * 2 + 1

        Do While childIndex < Size
            ' Taking the smaller child means the one moved up is no larger than its sibling, so
            ' heap order holds on both sides.
            If childIndex + 1 < Size AndAlso _k(childIndex) > _k(childIndex + 1) Then
                childIndex += 1
                ' right node exists and it is less than left node
                ' So the right child will be our target.
            End If

            If _k(index) > _k(childIndex) Then
                ' Node is larger than our smallest child
                Dim tmp = _c(index)
                Dim tmpk = _k(index)

                _c(index) = _c(childIndex)
                _k(index) = _k(childIndex)
                _c(childIndex) = tmp
                _k(childIndex) = tmpk
            Else
                Return
            End If

            index = childIndex
            childIndex = index * 2 + 1
        Loop
    End Sub

    ' Data Members

    Private _size As Integer
    Private _capacity As Integer
    ''' <summary>
    ''' _c and _k are parallel arrays: _k(i) is the rank of _c(i), and every swap must move both.
    ''' For indices below Size, _k(parent) &lt;= _k(child).
    ''' </summary>
    Private _c() As T
    Private _k() As Double
End Class
End Namespace
