Namespace App.GraphicElements
''' <summary>
''' The plug-in's message boxes.
''' </summary>
Module DialogHelper

    ''' <summary>
    ''' Shows a message with its title; showPrompt gives it the information icon. Returns True once
    ''' the user has closed it.
    ''' </summary>
    Public Function ShowMessage(ByVal message As String, ByVal title As String, ByVal showPrompt As Boolean) As Boolean
        MessageBox.Show(message, title, MessageBoxButtons.OK, If(showPrompt, MessageBoxIcon.Information, MessageBoxIcon.None))
        Return True
    End Function

    Public Function showMsgBox(ByVal message As String, ByVal title As String, ByVal showPrompt As Boolean) As Boolean
        Return ShowMessage(message, title, showPrompt)
    End Function

    Public Function ModErrorBox(ByVal message As String, ByVal title As String, ByVal showPrompt As Boolean) As Boolean
        Return ShowMessage(message, title, showPrompt)
    End Function

    Public Function ErrHandler(ByVal message As String, ByVal title As String, ByVal showPrompt As Boolean) As Boolean
        Return ShowMessage(message, title, showPrompt)
    End Function

End Module
End Namespace
