Namespace SelleNex
''' <summary>
''' The log viewer: shows the plug-in's log file (the one BriveLia.tCommon.ET_WriteLogEntry
''' writes) and saves its text to a file the user picks.
''' </summary>
Public Class btnSaveToFile
    Inherits Form

#Region "Controls"
    Friend txtLog As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Friend WithEvents btnSave As New Button With {.Text = "Save to file...", .Dock = DockStyle.Bottom}
#End Region

    Public Sub New()
        Text = ETSharedFunctions.CYVOVOCommandsTooltips(9)
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(600, 400)
        Controls.Add(txtLog)
        Controls.Add(btnSave)
        If IO.File.Exists(BriveLia.tCommon.LogFile) Then
            txtLog.Lines = IO.File.ReadAllLines(BriveLia.tCommon.LogFile)
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Using dlg As New SaveFileDialog With {.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"}
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                IO.File.WriteAllText(dlg.FileName, txtLog.Text)
            End If
        End Using
    End Sub

End Class
End Namespace
