Namespace App.GraphicElements
''' <summary>
''' Stand-in for the product's licence check values. They are filled only from a stored licence;
''' this source holds none and makes none, so they stay 0 and every check that reads them refuses.
''' </summary>
Public Module CheckValues

    Public gv_FctCheck(9) As Integer
    Public gv_ControlCheck(9) As Integer
    Public Values(9) As Integer

    ''' <summary>
    ''' Reads the stored licence into gv_FctCheck. There is none, so the values are cleared.
    ''' </summary>
    Public Sub Init_Check()
        Array.Clear(gv_FctCheck, 0, gv_FctCheck.Length)
    End Sub

End Module
End Namespace
