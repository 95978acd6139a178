Namespace SelleNex
Partial Module runTIN
    ' This part of runTIN is in the build on its own: clsTopology uses it for its progress steps.
    ''' <summary>
    ''' ComputeDecimalScale copies iMaxLen into iNewMaxLen and sets iNewLength to the power of ten
    ''' one digit below the leading digit of iMaxLen. For 12345, Floor(Log10) is 4, so iNewLength is
    ''' 10^3 = 1000. For 100 it is 10.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub ComputeDecimalScale(ByRef iMaxLen As Integer, ByRef iNewMaxLen As Integer, ByRef iNewLength As Integer)
        Dim dTen As Double
        iNewMaxLen = iMaxLen
        dTen = Math.Floor(Math.Log10(iMaxLen))
        ' Values below 100 give a dTen of 1 or less and fall through to 1. Zero gives Log10 of
        ' negative infinity and a negative iMaxLen gives NaN. Both fail this test, so iNewLength
        ' becomes 1 and no exception is raised.
        If dTen > 1 Then
            ' dTen is at most 9 for an Integer, so 10^(dTen-1) is at most 10^8 and CInt cannot
            ' overflow.
            iNewLength = CInt(10 ^ (dTen - 1))
        Else
            iNewLength = 1
        End If
    End Sub

End Module
End Namespace
