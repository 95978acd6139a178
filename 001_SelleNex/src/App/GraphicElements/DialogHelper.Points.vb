Namespace App.GraphicElements
Partial Module DialogHelper

    ''' <summary>
    ''' Reports a message outside the host's geoprocessing messages: the message box.
    ''' </summary>
    Public Function AddMsgNoArcmap(ByVal message As String, ByVal title As String, ByVal showPrompt As Boolean) As Boolean
        Return ShowMessage(message, title, showPrompt)
    End Function

End Module
End Namespace
