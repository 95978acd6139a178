Namespace App.GraphicElements
Partial Module ArcMapHelper

    ''' <summary>
    ''' Reads the stored licence into CheckValues.Values before a tool reads them. This source
    ''' holds no stored licence, so the values are cleared.
    ''' </summary>
    Public Sub PrepareStandard()
        Array.Clear(CheckValues.Values, 0, CheckValues.Values.Length)
    End Sub

    ''' <summary>
    ''' Shows a licensing message to the user; returns True once it has been shown.
    ''' </summary>
    Public Function ShowLicensingMessage(ByVal sMessage As String) As Boolean
        MsgBox(sMessage, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        Return True
    End Function

End Module
End Namespace
