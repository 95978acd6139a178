Namespace App.GraphicElements
Partial Module SharedState

    ''' <summary>
    ''' Lets the user pick the workspace a wizard writes into, starting at the one picked before. A
    ''' folder of shapefiles gives category 172193, a file geodatabase (a ".gdb" folder) 172180 and
    ''' a coverage workspace (a folder holding "info") 172226: the categories the wizards choose
    ''' their workspace factory by. Returns info.wsValid; a cancelled choice clears info.
    ''' </summary>
    Friend Function SetupWorkspaceObjectUI(ByVal title As String, ByRef info As WorkspaceInfo, ByVal owner As IWin32Window) As Boolean
        Dim wsPath As String = String.Empty
        Using pDialog As New FolderBrowserDialog
            pDialog.Description = title
            If info.wsValid Then pDialog.SelectedPath = info.wsName
            If pDialog.ShowDialog(owner) = DialogResult.OK Then wsPath = pDialog.SelectedPath
        End Using
        info = New WorkspaceInfo
        If wsPath = String.Empty OrElse Not IO.Directory.Exists(wsPath) Then Return False

        info.wsName = wsPath
        If wsPath.TrimEnd("\"c, "/"c).EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) Then
            info.wsCategory = StringTable.GetString(172180)
        ElseIf IO.Directory.Exists(IO.Path.Combine(wsPath, "info")) Then
            info.wsCategory = StringTable.GetString(172226)
        Else
            info.wsCategory = StringTable.GetString(172193)
        End If
        info.wsValid = True
        Return True
    End Function

End Module
End Namespace
