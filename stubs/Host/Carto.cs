// Stand-in for the host's map library (ESRI.ArcGIS.Carto): a map that holds layers, and feature
// layers that hold a feature class. Types are partial so that each part of the stand-in adds the
// members its callers use.
using System.Collections.Generic;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface ILayer
    {
        string Name { get; set; }
    }

    public partial interface IFeatureLayer : ILayer
    {
        IFeatureClass FeatureClass { get; set; }
    }

    public partial interface IMap
    {
        string Name { get; set; }
        int LayerCount { get; }
        ILayer Layer(int index);
        void AddLayer(ILayer layer);
    }

    public partial class FeatureLayerClass : IFeatureLayer
    {
        public string Name { get; set; }
        public IFeatureClass FeatureClass { get; set; }
    }

    public partial class MapClass : IMap
    {
        private readonly List<ILayer> _layers = new List<ILayer>();
        public string Name { get; set; } = "Layers";
        public int LayerCount => _layers.Count;
        public ILayer Layer(int index) => _layers[index];
        public void AddLayer(ILayer layer) => _layers.Insert(0, layer);
    }
}
