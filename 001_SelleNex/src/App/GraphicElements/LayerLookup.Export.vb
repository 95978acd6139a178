Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework

Namespace App.GraphicElements
Partial Module LayerLookup

    ''' <summary>
    ''' The feature layer of the host's map with the given name; Nothing when there is none.
    ''' </summary>
    Public Function openLayer(ByVal layerName As String) As IFeatureLayer
        Dim pApp As IApplication = SharedState.MxApplication
        Dim pMap As IMap = CType(pApp.Document, IMxDocument).FocusMap
        For i As Integer = 0 To pMap.LayerCount - 1
            Dim pLayer As IFeatureLayer = TryCast(pMap.Layer(i), IFeatureLayer)
            If pLayer IsNot Nothing AndAlso pLayer.Name = layerName Then Return pLayer
        Next
        Return Nothing
    End Function

End Module
End Namespace
