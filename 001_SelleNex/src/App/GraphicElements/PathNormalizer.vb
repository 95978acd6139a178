Namespace App.GraphicElements
''' <summary>
''' Paths as the geoprocessing framework hands them over in a parameter's text.
''' </summary>
Module PathNormalizer

    ''' <summary>
    ''' Returns the path without the single quotes the framework puts around a value that holds
    ''' its separator; any other text is returned as it is.
    ''' </summary>
    Public Function Normalize(ByVal sPath As String) As String
        If sPath.Length >= 2 AndAlso sPath.StartsWith("'") AndAlso sPath.EndsWith("'") Then
            Return sPath.Substring(1, sPath.Length - 2)
        End If
        Return sPath
    End Function

    Public Function UnEscapeSemiColon(ByVal sPath As String) As String
        Return Normalize(sPath)
    End Function

End Module
End Namespace
