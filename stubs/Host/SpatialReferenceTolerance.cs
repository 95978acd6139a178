// Stand-in for the host's spatial reference tolerance (ESRI.ArcGIS.Geometry): the XY tolerance
// the host gives a reference by default, 1 mm in the reference's unit (about 8.98e-9 degrees for
// WGS84, 0.001 for an unknown system, whose unit is taken as the metre).
namespace ESRI.ArcGIS.Geometry
{
    public partial interface ISpatialReferenceTolerance
    {
        double XYTolerance { get; }
    }

    public abstract partial class SpatialReferenceBase : ISpatialReferenceTolerance
    {
        public double XYTolerance => this is IGeographicCoordinateSystem ? 0.001 / 111319.49079327357 : 0.001;
    }
}
