' Holds module-wide state shared by the GraphicElements code (the ArcMap application reference and
' one command form), plus two plain structures describing a feature class to create and a
' workspace.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.DataSourcesGDB
Imports SelleNex

Namespace App.GraphicElements
Module SharedState
    '  globals
    Public MxApplication As IMxApplication
    ''' <summary>
    ''' Created when the module is first used, so every caller shares this single form instance.
    ''' </summary>
    Public CommandForm As frmCYVOVOCommand = New frmCYVOVOCommand

    Friend Structure ClassCreationInfo
        Dim className As String  ' just short name
        Dim baseName As String
        Dim fullName As String
        Dim locationPath As String
        Dim locationCategory As String
        Dim locationWritable As Boolean
        Dim classExists As Boolean
        Dim classReplace As Boolean
        Dim classValid As Boolean
    End Structure

    Friend Structure WorkspaceInfo
        Dim wsName As String
        Dim wsCategory As String
        Dim wsValid As Boolean
    End Structure
End Module
End Namespace
