// Stand-in for the host's map view (ESRI.ArcGIS.Carto): the map as the document's active view,
// with its visible extent (all layers' extent until it is set); the map's layers enumerated
// (feature layers only, when the identifier of a feature-layer interface is given), its spatial
// reference (the first layer's), and layers' visibility and validity. Nothing is drawn here, so a
// refresh has nothing to redraw. Types are partial so that each part of the stand-in adds the
// members its callers use.
using System;
using System.Collections.Generic;
using System.Linq;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    [Flags]
    public enum esriViewDrawPhase
    {
        esriViewNone = 0, esriViewBackground = 1, esriViewGeography = 2, esriViewGeoSelection = 4,
        esriViewGraphics = 8, esriViewGraphicSelection = 16, esriViewLabels = 32, esriViewForeground = 64
    }

    public partial interface IActiveView
    {
        IEnvelope Extent { get; set; }
        void Refresh();
        void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope);
    }

    public partial interface ILayer
    {
        bool Visible { get; set; }
        bool Valid { get; }
    }

    public partial interface IEnumLayer
    {
        ILayer Next();
        void Reset();
    }

    public partial interface IMap
    {
        ISpatialReference SpatialReference { get; set; }
        IEnumLayer Layers(UID uid, bool recursive);
    }

    public partial class EnumLayer : IEnumLayer
    {
        private readonly List<ILayer> _layers;
        private int _next;
        internal EnumLayer(IEnumerable<ILayer> layers) { _layers = layers.ToList(); }
        public ILayer Next() => _next < _layers.Count ? _layers[_next++] : null;
        public void Reset() => _next = 0;
    }

    public partial class FeatureLayerClass
    {
        public bool Visible { get; set; } = true;
        /// <summary>Valid while the layer has its data.</summary>
        public bool Valid => FeatureClass != null;
    }

    public partial class FeatureLayer : FeatureLayerClass { }

    public partial class MapClass : IActiveView
    {
        /// <summary>The interface identifiers that ask for feature layers (IFeatureLayer, IGeoFeatureLayer).</summary>
        private static readonly string[] FeatureLayerIds = { "{40A9E885-5533-11D0-98BE-00805F7CED21}", "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" };
        private ISpatialReference _spatialReference;
        private IEnvelope _extent;

        /// <summary>The reference set, or else the first layer's.</summary>
        public ISpatialReference SpatialReference
        {
            get => _spatialReference ?? _layers.OfType<IFeatureLayer>().Select(l => (l.FeatureClass as IGeoDataset)?.SpatialReference).FirstOrDefault(r => r != null);
            set => _spatialReference = value;
        }

        /// <summary>The layers (the feature layers when the identifier names a feature-layer interface, else all).</summary>
        public IEnumLayer Layers(UID uid, bool recursive)
        {
            var id = uid?.Value?.ToString();
            if (id == null) return new EnumLayer(_layers);
            if (FeatureLayerIds.Contains(id.ToUpperInvariant())) return new EnumLayer(_layers.OfType<IFeatureLayer>());
            // An identifier the stand-in cannot read (the plug-in passes its own hidden strings) filters nothing.
            return new EnumLayer(_layers);
        }

        /// <summary>The visible extent: the one set, or else all layers' extent.</summary>
        public IEnvelope Extent
        {
            get
            {
                if (_extent != null) return _extent;
                var e = new EnvelopeClass { SpatialReference = SpatialReference };
                foreach (var l in _layers.OfType<IFeatureLayer>())
                    if (l.FeatureClass is IGeoDataset ds) e.Union(ds.Extent);
                return e;
            }
            set => _extent = value;
        }

        public void Refresh() { }
        public void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope) { }
    }
}

namespace ESRI.ArcGIS.ArcMapUI
{
    public partial interface IMxDocument
    {
        /// <summary>The view shown: the focus map (data view).</summary>
        ESRI.ArcGIS.Carto.IActiveView ActiveView { get; }
    }

    public partial class MxDocumentClass
    {
        public ESRI.ArcGIS.Carto.IActiveView ActiveView => (ESRI.ArcGIS.Carto.IActiveView)FocusMap;
    }
}
