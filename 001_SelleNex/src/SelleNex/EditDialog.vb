Namespace SelleNex
''' <summary>
''' The check command's dialog, opened outside an edit session. Its contents are the product's own
''' and not part of this source: it is an empty dialog under the command's caption.
''' </summary>
Public Class EditDialog
    Inherits Form

    Public Sub New()
        Text = gc_ethnicCompositionCheckTitleCmd
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(320, 160)
    End Sub

End Class
End Namespace
