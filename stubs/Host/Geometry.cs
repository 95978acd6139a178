// Stand-in for the host's geometry library (ESRI.ArcGIS.Geometry): points and envelopes that hold
// their coordinates.
namespace ESRI.ArcGIS.Geometry
{
    public interface IGeometry
    {
        bool IsEmpty { get; }
        IEnvelope Envelope { get; }
    }

    public interface IPoint : IGeometry
    {
        double X { get; set; }
        double Y { get; set; }
        double Z { get; set; }
        void PutCoords(double x, double y);
    }

    public interface IEnvelope : IGeometry
    {
        double XMin { get; set; }
        double YMin { get; set; }
        double XMax { get; set; }
        double YMax { get; set; }
        double Width { get; }
        double Height { get; }
        void PutCoords(double xMin, double yMin, double xMax, double yMax);
    }

    public class PointClass : IPoint
    {
        private bool _empty = true;
        private double _x, _y;
        public double X { get => _x; set { _x = value; _empty = false; } }
        public double Y { get => _y; set { _y = value; _empty = false; } }
        public double Z { get; set; }
        public bool IsEmpty => _empty;
        public void PutCoords(double x, double y) { X = x; Y = y; }
        public IEnvelope Envelope
        {
            get { var e = new EnvelopeClass(); if (!_empty) e.PutCoords(_x, _y, _x, _y); return e; }
        }
    }

    public class EnvelopeClass : IEnvelope
    {
        private bool _empty = true;
        public double XMin { get; set; }
        public double YMin { get; set; }
        public double XMax { get; set; }
        public double YMax { get; set; }
        public double Width => XMax - XMin;
        public double Height => YMax - YMin;
        public bool IsEmpty => _empty;
        public IEnvelope Envelope => this;
        public void PutCoords(double xMin, double yMin, double xMax, double yMax)
        {
            XMin = xMin; YMin = yMin; XMax = xMax; YMax = yMax; _empty = false;
        }
    }
}

namespace ESRI.ArcGIS.Geometry
{
    public enum esriGeometryType
    {
        esriGeometryNull = 0, esriGeometryPoint = 1, esriGeometryMultipoint = 2, esriGeometryPolyline = 3,
        esriGeometryPolygon = 4, esriGeometryEnvelope = 5, esriGeometryAny = 7
    }
}
