Namespace SelleNex
''' <summary>
''' Shows the first lines of the text file the generate wizard reads.
''' </summary>
Public Class PreviewForm
    Inherits Form

    Friend txtPreview As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9.0!)}

    Public Sub New()
        Text = "Preview"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(480, 360)
        Controls.Add(txtPreview)
    End Sub

End Class
End Namespace
