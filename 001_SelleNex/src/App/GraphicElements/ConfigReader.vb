Namespace App.GraphicElements
''' <summary>
''' Stand-in for the product's licence configuration. No licence or registration data is part of
''' this source, so its checks answer as for an unlicensed copy.
''' </summary>
Partial Module ConfigReader

    ''' <summary>
    ''' Builds a product's registration value from its key text, version and stored code. The
    ''' computation is the product's own and not part of this source: there is no value to build.
    ''' </summary>
    Public Function FixTab(ByVal product As String, ByVal keyText As String, ByVal version As String, ByVal code As Integer) As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' True when a registration value is valid. There is no licence to check against, so never.
    ''' </summary>
    Public Function CheckTab(ByVal registration As Object) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Reads the registered user and organisation. None is stored, so both come back empty.
    ''' </summary>
    Public Sub GetProductData(ByRef userName As String, ByRef orgName As String)
        userName = String.Empty
        orgName = String.Empty
    End Sub

End Module
End Namespace
