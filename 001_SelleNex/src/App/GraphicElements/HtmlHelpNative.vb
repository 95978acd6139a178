' Opens a topic of a compiled HTML help file through the ANSI HtmlHelp entry of hhctrl.ocx. The
' help file path is built on the first call and kept in a module field. HTML_Help and ShowHelp
' both forward to the same routine, so all three entry points behave alike.
Namespace App.GraphicElements
Friend Module HtmlHelpNative

    Private m_HelpFile As String
    Private m_HelpContextId As Integer

    Private Const HH_DISPLAY_TOPIC As Integer = 0
    Private Const HH_SET_WIN_TYPE As Integer = 4
    Private Const HH_GET_WIN_TYPE As Integer = 5
    Private Const HH_GET_WIN_HANDLE As Integer = 6
    Private Const HH_DISPLAY_TEXT_POPUP As Integer = 14
    Private Const HH_HELP_CONTEXT As Integer = 15
    Private Const HH_TP_HELP_CONTEXTMENU As Integer = 16
    Private Const HH_TP_HELP_WM_HELP As Integer = 17

    Private Declare Ansi Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As Integer, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As String) As Integer

    ''' <summary>
    ''' Shows a topic of the plug-in's help file over the given window. hhctrl.ocx is a Windows
    ''' library: where it is missing, no help is shown.
    ''' </summary>
    Public Sub showHTMLHelpTopicID(ByVal hwnd As Integer, ByVal topic As String)
        ' The path is built from the application folder only once; every later call reuses the
        ' stored string.
        If m_HelpFile Is Nothing Then m_HelpFile = My.Application.Info.DirectoryPath & "\Help\LORBEVANWizards.chm"
        Try
            ' With HH_DISPLAY_TOPIC the topic string goes in as dwData. The return value is
            ' ignored, so a missing file or topic fails silently.
            HtmlHelp(hwnd, m_HelpFile, HH_DISPLAY_TOPIC, topic)
        Catch ex As DllNotFoundException
        End Try
    End Sub

    Public Sub HTML_Help(ByVal hwnd As Integer, ByVal topic As String)
        showHTMLHelpTopicID(hwnd, topic)
    End Sub

    Public Sub ShowHelp(ByVal hwnd As Integer, ByVal topic As String)
        showHTMLHelpTopicID(hwnd, topic)
    End Sub

End Module
End Namespace
