Namespace SelleNex
''' <summary>
''' The About dialog: the plug-in's version, its registration status, and the registered user and
''' organisation with a warning. CYVOVOAbout fills and places it.
''' </summary>
Public Class InfoDialog
    Inherits Form

#Region "Controls"
    Friend lblVersion As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Friend lblMVP As New Label With {.Location = New Point(12, 40), .AutoSize = True}
    Friend lblOrganization As New Label With {.Location = New Point(12, 68), .AutoSize = True}
    Friend TextBox1 As New TextBox With {.Location = New Point(12, 92), .Width = 296, .ReadOnly = True}
    Friend lblWarning As New Label With {.Location = New Point(12, 124), .AutoSize = True, .ForeColor = Color.DarkRed, .Text = "Warning"}
#End Region

    Public Sub New()
        Text = gc_ProductAbout
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(320, 156)
        lblVersion.Text = "Version " & GetType(InfoDialog).Assembly.GetName().Version.ToString(2)
        Controls.AddRange(New Control() {lblVersion, lblMVP, lblOrganization, TextBox1, lblWarning})
    End Sub

End Class
End Namespace
