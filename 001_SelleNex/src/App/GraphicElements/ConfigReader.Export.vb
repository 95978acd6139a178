Namespace App.GraphicElements
''' <summary>
''' The licence and trial checks of the Google Earth export. No licence is stored in this source,
''' so they answer as for an unlicensed copy.
''' </summary>
Partial Module ConfigReader

    ''' <summary>True when the product is licensed for the tools. Never, without a licence.</summary>
    Public Function IsLicensed() As Boolean
        Return False
    End Function

    ''' <summary>Reads the stored setup. None is stored.</summary>
    Public Function ReadSetup() As Object
        Return Nothing
    End Function

    ''' <summary>True when a stored setup is valid for this version. There is none to check.</summary>
    Public Function VerifySetup(ByVal setup As Object) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' True for the full version, False for the trial (whose exports stop at about 100 features
    ''' per layer). Without a licence, the trial.
    ''' </summary>
    Public Function cGetLangType() As Boolean
        Return False
    End Function

End Module
End Namespace
