Namespace App.GraphicElements
Partial Module DialogHelper

    ''' <summary>
    ''' Shows an error message with its title and, when bLog is set, writes it to the plug-in's log
    ''' too. Returns True once the message has been shown.
    ''' </summary>
    Public Function WriteProtErrMsgExt(ByVal message As String, ByVal bLog As Boolean, ByVal title As String) As Boolean
        If bLog Then
            Dim bAppendLF As Boolean = False
            BriveLia.tCommon.ET_WriteLogEntry(message, title, bAppendLF)
        End If
        Return ShowMessage(message, title, False)
    End Function

End Module
End Namespace
