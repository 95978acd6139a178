Namespace App.GraphicElements
Partial Module ArcMapHelper

    ''' <summary>The screen rectangle of a window (user32), where runTIN centres its progress form.</summary>
    Public Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As Integer, ByRef lpRect As RuntimeFlags.Rect) As Int32

End Module
End Namespace
