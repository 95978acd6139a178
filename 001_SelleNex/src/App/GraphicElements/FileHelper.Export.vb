Namespace App.GraphicElements
Partial Module FileHelper

    ''' <summary>
    ''' The path with every character that a file name may not hold replaced by "_" in its name.
    ''' </summary>
    Public Function CleanName(ByVal sPath As String) As String
        Dim fileName As String = IO.Path.GetFileName(sPath)
        For Each c As Char In IO.Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "_"c)
        Next
        Return Left(sPath, Len(sPath) - Len(IO.Path.GetFileName(sPath))) & fileName
    End Function

End Module
End Namespace
