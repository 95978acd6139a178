Namespace SelleNex
''' <summary>
''' The status dialog the wizards show after Finish: one label with the result and an OK button.
''' The wizards name the label lb1, labInfo and InfoLabel.
''' </summary>
Public Class ExportStatusForm
    Inherits Form

    Friend lb1 As New Label With {.Location = New Point(12, 12), .Size = New Size(300, 40)}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(237, 60), .DialogResult = DialogResult.OK}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(324, 96)
        Controls.Add(lb1)
        Controls.Add(btnOK)
        AcceptButton = btnOK
    End Sub

    Friend ReadOnly Property labInfo() As Label
        Get
            Return lb1
        End Get
    End Property

    Friend ReadOnly Property InfoLabel() As Label
        Get
            Return lb1
        End Get
    End Property

End Class
End Namespace
