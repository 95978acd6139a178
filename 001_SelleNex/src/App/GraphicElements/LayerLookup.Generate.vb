Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace App.GraphicElements
Partial Module LayerLookup

    ''' <summary>
    ''' Adds a layer of the feature class, named by its alias, to the map and redraws the map.
    ''' </summary>
    Public Function LoadFeaturetoMap(ByVal pFC As IFeatureClass, ByVal pMap As IMap) As Boolean
        Dim pLayer As IFeatureLayer = New FeatureLayer
        pLayer.FeatureClass = pFC
        pLayer.Name = pFC.AliasName
        pMap.AddLayer(pLayer)
        CType(pMap, IActiveView).Refresh()
        Return True
    End Function

End Module
End Namespace
