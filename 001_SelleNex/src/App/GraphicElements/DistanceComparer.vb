' Compares clsDist objects by their distance field, returning -1, 0 or 1 so that sorting a list
' with this comparer orders it nearest first.
Namespace App.GraphicElements
Friend Class DistanceComparer
    Implements IComparer(Of SelleNex.clsDist)

    Friend Function Compare(ByVal d1 As SelleNex.clsDist, ByVal d2 As SelleNex.clsDist) As Integer Implements IComparer(Of SelleNex.clsDist).Compare
        Dim dc As Integer
        If d1.distance = d2.distance Then
            dc = 0
        ElseIf d1.distance < d2.distance Then
            dc = -1
        Else
            dc = 1
        End If
        Return dc
    End Function
End Class
End Namespace
