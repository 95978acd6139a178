Imports System.Globalization

Namespace App.GraphicElements
Partial Module ArcMapHelper

    ''' <summary>
    ''' Key filter of a text box for whole numbers: True discards the key. Digits and control keys
    ''' (backspace, ...) are kept.
    ''' </summary>
    Public Function GetKeyAscii(ByVal txtBox As TextBox, ByVal keyChr As Char) As Boolean
        Return Not (Char.IsDigit(keyChr) OrElse Char.IsControl(keyChr))
    End Function

    ''' <summary>
    ''' Key filter of a text box for numbers: True discards the key. Digits, control keys, a minus
    ''' sign in front and, unless integerOnly, one decimal separator of the current culture are kept.
    ''' </summary>
    Public Function GetNumericKey(ByVal txtBox As TextBox, ByVal keyChr As Char, ByVal integerOnly As Boolean) As Boolean
        If Char.IsDigit(keyChr) OrElse Char.IsControl(keyChr) Then Return False
        If keyChr = "-"c Then Return txtBox.SelectionStart <> 0 OrElse txtBox.Text.Contains("-")
        Dim sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Not integerOnly AndAlso CStr(keyChr) = sep Then Return txtBox.Text.Contains(sep)
        Return True
    End Function

End Module
End Namespace
