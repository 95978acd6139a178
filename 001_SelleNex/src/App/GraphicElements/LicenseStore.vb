Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Namespace App.GraphicElements
''' <summary>
''' Stand-in for the product's licence store, with the workspace tests that the toolbar commands
''' make on the host's map and editor before they enable themselves.
''' </summary>
Partial Module LicenseStore

    ''' <summary>
    ''' Reads a stored licence setting (the registration code, the version). This source stores no
    ''' licence, so every setting reads empty.
    ''' </summary>
    Public Function ReadSetting(ByVal key As String) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' The path of the workspace in the host's edit session; empty when no edit session is active.
    ''' </summary>
    Public Function gf_WorkspaceEdited() As String
        Dim pEditor As IEditor = ArcMapHelper.gf_AccessEditor()
        If pEditor Is Nothing OrElse pEditor.EditState <> esriEditState.esriStateEditing Then
            Return String.Empty
        End If
        Return pEditor.EditWorkspace.PathName
    End Function

    ''' <summary>
    ''' True when the host's map holds a feature layer whose data lies in a workspace.
    ''' </summary>
    Public Function gf_WorkspaceList() As Boolean
        Dim pMxApp As IApplication = SharedState.MxApplication
        If pMxApp Is Nothing Then Return False
        Dim pMap As IMap = CType(pMxApp.Document, IMxDocument).FocusMap
        For i As Integer = 0 To pMap.LayerCount - 1
            Dim pFtrLayer As IFeatureLayer = TryCast(pMap.Layer(i), IFeatureLayer)
            If pFtrLayer IsNot Nothing AndAlso TypeOf pFtrLayer.FeatureClass Is IDataset Then
                If CType(pFtrLayer.FeatureClass, IDataset).Workspace IsNot Nothing Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The folder for the plug-in's temporary files (KMZ contents), without a trailing separator.
    ''' </summary>
    Public Function GetTempPath() As String
        Return IO.Path.GetTempPath().TrimEnd(IO.Path.DirectorySeparatorChar)
    End Function

    Public Function GetWorkFolder() As String
        Return GetTempPath()
    End Function

    Public Function TempFolder() As String
        Return GetTempPath()
    End Function

End Module
End Namespace
