Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile

Namespace App.GraphicElements
''' <summary>
''' The file and class pickers of the generate wizard, and the removal of a class it replaces.
''' </summary>
Partial Module SharedState

    ''' <summary>
    ''' Lets the user pick a text file; gives its path, or "" when cancelled.
    ''' </summary>
    Friend Function PickTextFile(ByVal caption As String, ByVal owner As Form) As String
        Using dlg As New OpenFileDialog With {.Title = caption, .Filter = "Text files (*.txt;*.csv)|*.txt;*.csv|All files (*.*)|*.*", .CheckFileExists = True}
            If dlg.ShowDialog(owner) <> DialogResult.OK Then Return String.Empty
            Return dlg.FileName
        End Using
    End Function

    ''' <summary>
    ''' Lets the user name a new shapefile, and fills info with it. A file that exists is replaced
    ''' once the user agrees to overwrite it. False when cancelled.
    ''' </summary>
    Friend Function FC_Location(ByVal caption As String, ByRef info As ClassCreationInfo, ByVal owner As Form) As Boolean
        Using dlg As New SaveFileDialog With {.Title = caption, .Filter = "Shapefiles (*.shp)|*.shp", .DefaultExt = "shp", .OverwritePrompt = True}
            If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
            info.fullName = dlg.FileName
            info.locationPath = Path.GetDirectoryName(dlg.FileName)
            info.baseName = Path.GetFileNameWithoutExtension(dlg.FileName)
            info.className = info.baseName
            info.locationCategory = StringTable.GetString(172193)
            info.locationWritable = True
            info.classExists = File.Exists(dlg.FileName)
            info.classReplace = info.classExists
            info.classValid = True
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Deletes the class baseName of the folder locationPath (a shapefile, the one category
    ''' FC_Location gives). True when it is gone or was not there.
    ''' </summary>
    Friend Function DeleteExistingClass(ByVal locationPath As String, ByVal baseName As String, ByVal locationCategory As String) As Boolean
        Try
            Dim pWorkspace As IFeatureWorkspace = CType(New ShapefileWorkspaceFactory().OpenFromFile(locationPath, 0), IFeatureWorkspace)
            If Not CType(pWorkspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, baseName) Then Return True
            CType(pWorkspace.OpenFeatureClass(baseName), IDataset).Delete()
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
End Namespace
