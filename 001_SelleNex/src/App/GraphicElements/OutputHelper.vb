Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase

Namespace App.GraphicElements
''' <summary>
''' Saving the tools' results under the names the user gave.
''' </summary>
Module OutputHelper

    ''' <summary>
    ''' Saves the class (a shapefile) under sOutPath by renaming its files, when sOutPath lies in
    ''' the same folder and names no file yet; the names of the files written are added to
    ''' asFileNames. Gives the class under its new name, or Nothing when it cannot be saved so.
    ''' oTrackCancel is not used.
    ''' </summary>
    Public Function SaveFeatureClass(ByVal pFC As IFeatureClass, ByVal sOutPath As String, ByVal asFileNames As List(Of String), ByVal oTrackCancel As Object) As IFeatureClass
        Try
            Dim oWorkspace As IWorkspace = CType(pFC, IDataset).Workspace
            Dim sFolder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(sOutPath))
            Dim sOutName As String = IO.Path.GetFileNameWithoutExtension(sOutPath)
            If Not String.Equals(IO.Path.GetFullPath(oWorkspace.PathName), sFolder, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            If IO.Directory.GetFiles(sFolder, sOutName & ".*").Length > 0 Then Return Nothing
            Dim sName As String = CType(pFC, IDataset).Name
            For Each sFile In IO.Directory.GetFiles(sFolder, sName & ".*")
                If Not String.Equals(IO.Path.GetFileNameWithoutExtension(sFile), sName, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim sNewFile As String = IO.Path.Combine(sFolder, sOutName & IO.Path.GetExtension(sFile))
                IO.File.Move(sFile, sNewFile)
                asFileNames.Add(sNewFile)
            Next
            Return CType(New ShapefileWorkspaceFactory().OpenFromFile(sFolder, 0), IFeatureWorkspace).OpenFeatureClass(sOutName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
End Namespace
