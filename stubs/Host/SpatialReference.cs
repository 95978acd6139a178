// Stand-in for the host's spatial references (ESRI.ArcGIS.Geometry): a reference is the WGS84
// geographic coordinate system (factory code 4326) or an unknown coordinate system; the
// factory creates WGS84, or reads a .prj file. Two references are equal when they are the same system. Types are
// partial so that each part of the stand-in adds the members its callers use.
namespace ESRI.ArcGIS.Geometry
{
    public enum esriSRGeoCSType
    {
        esriSRGeoCS_WGS1984 = 4326
    }

    public partial interface ISpatialReference
    {
        string Name { get; }
        int FactoryCode { get; }
        bool HasXYPrecision();
        bool HasZPrecision();
        bool HasMPrecision();
        void SetFalseOriginAndUnits(double falseX, double falseY, double xyUnits);
        void SetZDomain(double inZMin, double inZMax);
    }

    public partial interface ISpatialReference2 : ISpatialReference { }
    public partial interface IGeographicCoordinateSystem : ISpatialReference { }
    public partial interface IUnknownCoordinateSystem : ISpatialReference { }

    /// <summary>What both kinds of reference hold: the XY and Z domains once they are set.</summary>
    public abstract partial class SpatialReferenceBase : ISpatialReference2
    {
        private double[] _xy, _z;
        public abstract string Name { get; }
        public abstract int FactoryCode { get; }
        public bool HasXYPrecision() => _xy != null;
        public bool HasZPrecision() => _z != null;
        public bool HasMPrecision() => false;
        public void SetFalseOriginAndUnits(double falseX, double falseY, double xyUnits) => _xy = new[] { falseX, falseY, xyUnits };
        public void SetZDomain(double inZMin, double inZMax) => _z = new[] { inZMin, inZMax };
    }

    /// <summary>The WGS84 geographic coordinate system.</summary>
    public partial class GeographicCoordinateSystemClass : SpatialReferenceBase, IGeographicCoordinateSystem
    {
        internal const string Wgs84Wkt = "GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137.0,298.257223563]],PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]]";
        public override string Name => "GCS_WGS_1984";
        public override int FactoryCode => (int)esriSRGeoCSType.esriSRGeoCS_WGS1984;
    }

    public partial class UnknownCoordinateSystemClass : SpatialReferenceBase, IUnknownCoordinateSystem
    {
        public override string Name => "Unknown";
        public override int FactoryCode => 0;
    }

    public partial interface ISpatialReferenceFactory
    {
        IGeographicCoordinateSystem CreateGeographicCoordinateSystem(int gcsType);
        ISpatialReference CreateESRISpatialReferenceFromPRJFile(string prjFile);
    }

    public partial class SpatialReferenceEnvironmentClass : ISpatialReferenceFactory
    {
        public IGeographicCoordinateSystem CreateGeographicCoordinateSystem(int gcsType)
        {
            if (gcsType != (int)esriSRGeoCSType.esriSRGeoCS_WGS1984)
                throw new System.NotSupportedException("The stand-in knows only WGS84 (4326), not " + gcsType);
            return new GeographicCoordinateSystemClass();
        }

        /// <summary>The reference a .prj file names, read as a shapefile's .prj is.</summary>
        public ISpatialReference CreateESRISpatialReferenceFromPRJFile(string prjFile) => FromPrj(System.IO.File.ReadAllText(prjFile));

        /// <summary>The same system: both unknown, or the same factory code.</summary>
        internal static bool AreEqual(ISpatialReference a, ISpatialReference b) =>
            ReferenceEquals(a, b) || (a != null && b != null && a.FactoryCode == b.FactoryCode
                && (a is IUnknownCoordinateSystem) == (b is IUnknownCoordinateSystem));

        /// <summary>The reference a shapefile's .prj text names: WGS84 when it says so, else unknown.</summary>
        internal static ISpatialReference FromPrj(string wkt) =>
            wkt != null && wkt.TrimStart().StartsWith("GEOGCS") && wkt.Contains("WGS_1984")
                ? new GeographicCoordinateSystemClass() : (ISpatialReference)new UnknownCoordinateSystemClass();
    }

    public partial class SpatialReferenceEnvironment : SpatialReferenceEnvironmentClass { }
}
