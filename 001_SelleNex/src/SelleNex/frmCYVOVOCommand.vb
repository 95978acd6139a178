Namespace SelleNex
''' <summary>
''' The toolbar control's form. The host places its drop-down button on the toolbar; the button
''' opens a menu of the plug-in's wizards, to which each wizard adds its item.
''' </summary>
Public Class frmCYVOVOCommand
    Inherits Form

#Region "Controls"
    Friend WithEvents btnDropDown As New Button With {.Text = gc_commandCat & " " & ChrW(&H25BE), .AutoSize = True, .Location = New Point(0, 0)}
    Friend mnuWizards As New ContextMenuStrip
#End Region

    Public Sub New()
        Text = gc_commandCat
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ClientSize = New Size(160, 32)
        Controls.Add(btnDropDown)
        mnuWizards.Items.Add("Import Google KML data", Nothing, Sub() Call New ImportFromGoogleWizard().Show())
        mnuWizards.Items.Add("Convert Textfile to Feature Class", Nothing, Sub() Call New GenerateWizard().Show())
        mnuWizards.Items.Add(App.GraphicElements.StringTable.VMsg(281671), Nothing, AddressOf mnuExportToGoogle_Click)
    End Sub

    ''' <summary>
    ''' Opens the export wizard, unless it closed itself in New (a map without visible feature layers).
    ''' </summary>
    Private Sub mnuExportToGoogle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim wizard As New ExportToGoogleWizard
        If Not wizard.IsDisposed Then wizard.Show(Me)
    End Sub

    Private Sub btnDropDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDropDown.Click
        mnuWizards.Show(btnDropDown, New Point(0, btnDropDown.Height))
    End Sub

End Class
End Namespace
