Namespace App.GraphicElements
Partial Module FileHelper

    ''' <summary>
    ''' True when the folder exists (a file geodatabase is a folder).
    ''' </summary>
    Public Function FolderExists(ByVal folderPath As String) As Boolean
        Return IO.Directory.Exists(folderPath)
    End Function

End Module
End Namespace
