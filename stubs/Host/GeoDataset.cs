// Stand-in for the host's geographic datasets (ESRI.ArcGIS.Geodatabase): a feature class's
// spatial reference (read from its shapefile's .prj) and extent, and a feature's shape copy.
// Types are partial so that each part of the stand-in adds the members its callers use.
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IGeoDataset
    {
        ISpatialReference SpatialReference { get; }
        IEnvelope Extent { get; }
    }

    public partial interface IFeature
    {
        IGeometry ShapeCopy { get; }
    }

    public partial class FeatureClass : IGeoDataset
    {
        /// <summary>The shape field's definition: shape type, Z values, spatial reference.</summary>
        internal IGeometryDef ShapeDef => FieldList.Field(FindField(ShapeFieldName)).GeometryDef;
        public ISpatialReference SpatialReference => ShapeDef.SpatialReference;

        /// <summary>The envelope of all shapes.</summary>
        public IEnvelope Extent
        {
            get
            {
                var e = new EnvelopeClass { SpatialReference = SpatialReference };
                foreach (var row in Rows) if (row.Shape != null) e.Union(row.Shape.Envelope);
                return e;
            }
        }
    }

    public partial class Feature
    {
        public IGeometry ShapeCopy => (Shape as GeometryObject)?.Copy() ?? Shape;
    }
}
