Namespace SelleNex
''' <summary>
''' The status dialog the wizards show after Finish: one label with the result and an OK button.
''' The wizards set the label labInfo.
''' </summary>
Public Class ExportStatusForm
    Inherits Form

    Friend labInfo As New Label With {.Location = New Point(12, 12), .Size = New Size(300, 40)}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(237, 60), .DialogResult = DialogResult.OK}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(324, 96)
        Controls.Add(labInfo)
        Controls.Add(btnOK)
        AcceptButton = btnOK
    End Sub

End Class
End Namespace
