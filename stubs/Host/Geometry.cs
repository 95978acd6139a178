// Stand-in for the host's geometry library (ESRI.ArcGIS.Geometry): points, envelopes, multipoints,
// paths, rings, lines, polylines, polygons and geometry bags that hold their points (X, Y, Z, M)
// and compute their extent, length and densification; Simplify cleans a polygon's rings. Types
// are partial so that each part of the stand-in adds the members its callers use.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace ESRI.ArcGIS.Geometry
{
    public enum esriGeometryType
    {
        esriGeometryNull = 0, esriGeometryPoint = 1, esriGeometryMultipoint = 2, esriGeometryPolyline = 3,
        esriGeometryPolygon = 4, esriGeometryEnvelope = 5, esriGeometryPath = 6, esriGeometryAny = 7,
        esriGeometryMultiPatch = 9, esriGeometryRing = 11, esriGeometryLine = 13, esriGeometryCircularArc = 14,
        esriGeometryBezier3Curve = 15, esriGeometryEllipticArc = 16, esriGeometryBag = 17,
        esriGeometryTriangleStrip = 18, esriGeometryTriangleFan = 19, esriGeometryRay = 20, esriGeometrySphere = 21,
        esriGeometryTriangles = 22
    }

    public partial interface IGeometry
    {
        esriGeometryType GeometryType { get; }
        bool IsEmpty { get; }
        IEnvelope Envelope { get; }
        ISpatialReference SpatialReference { get; set; }
        void Project(ISpatialReference newReferenceSystem);
        void SetEmpty();
    }

    public partial interface IZAware
    {
        bool ZAware { get; set; }
    }

    public partial interface IPoint : IGeometry
    {
        double X { get; set; }
        double Y { get; set; }
        double Z { get; set; }
        double M { get; set; }
        void PutCoords(double x, double y);
    }

    public partial interface IEnvelope : IGeometry
    {
        double XMin { get; set; }
        double YMin { get; set; }
        double XMax { get; set; }
        double YMax { get; set; }
        double Width { get; }
        double Height { get; }
        IPoint LowerLeft { get; }
        IPoint UpperRight { get; }
        void PutCoords(double xMin, double yMin, double xMax, double yMax);
        void Union(IEnvelope inEnvelope);
        void Expand(double dx, double dy, bool asRatio);
    }

    /// <summary>The points of a geometry, in order (all parts one after the other).</summary>
    public partial interface IPointCollection
    {
        int PointCount { get; }
        /// <summary>A copy of the point at the index.</summary>
        [IndexerName("Point")] IPoint this[int index] { get; }
        void AddPoint(IPoint inPoint, object before = null, object after = null);
    }

    /// <summary>The parts of a geometry (paths, rings, or a multipoint's points, or a bag's members).</summary>
    public partial interface IGeometryCollection
    {
        int GeometryCount { get; }
        [IndexerName("Geometry")] IGeometry this[int index] { get; }
        void AddGeometry(IGeometry inGeometry, object before = null, object after = null);
        /// <summary>Adds <paramref name="count"/> geometries starting at the one given (here: that one).</summary>
        void AddGeometries(int count, ref IGeometry newGeometries);
    }

    public partial interface ICurve : IGeometry
    {
        IPoint FromPoint { get; set; }
        IPoint ToPoint { get; set; }
        double Length { get; }
        void ReverseOrientation();
    }

    public partial interface ISegment : ICurve { }

    public partial interface ILine : ISegment
    {
        void PutCoords(IPoint from, IPoint to);
    }

    public partial interface ISegmentCollection
    {
        int SegmentCount { get; }
        void AddSegment(ISegment inSegment, object before = null, object after = null);
    }

    public partial interface IPath : ICurve { }
    public partial interface IRing : IPath { }
    public partial interface IPolycurve : ICurve
    {
        void Densify(double maxSegmentLength, double maxDeviation);
    }
    public partial interface IPolycurve2 : IPolycurve
    {
        void DensifyByAngle(double maxSegmentLength, double maxDeviationAngle);
    }
    public partial interface IPolyline : IPolycurve { }
    public partial interface IPolygon : IPolycurve { }
    public partial interface IMultipoint : IGeometry { }

    public partial interface ITopologicalOperator
    {
        bool IsKnownSimple { get; }
        void Simplify();
    }

    public partial interface ITopologicalOperator2 : ITopologicalOperator
    {
        new bool IsKnownSimple { get; set; }
    }

    /// <summary>What every geometry has: its spatial reference and Z awareness.</summary>
    public abstract partial class GeometryObject : IGeometry, IZAware
    {
        public abstract esriGeometryType GeometryType { get; }
        public abstract bool IsEmpty { get; }
        public abstract IEnvelope Envelope { get; }
        public abstract void SetEmpty();
        public ISpatialReference SpatialReference { get; set; }
        public bool ZAware { get; set; }

        /// <summary>A copy that shares nothing with this geometry.</summary>
        internal virtual GeometryObject Copy() => (GeometryObject)MemberwiseClone();

        /// <summary>
        /// Nothing to do into the same reference, and a geometry without a known reference is only
        /// given the new one; projecting between two different references is not done here.
        /// </summary>
        public void Project(ISpatialReference newReferenceSystem)
        {
            if (newReferenceSystem == null) return;
            if (SpatialReference == null || SpatialReference is IUnknownCoordinateSystem
                || SpatialReferenceEnvironmentClass.AreEqual(SpatialReference, newReferenceSystem))
            {
                SpatialReference = newReferenceSystem;
                return;
            }
            // Unlike ArcObjects, which transforms the coordinates from one coordinate system to
            // the other, this stub throws for any two references that differ.
            throw new NotSupportedException("The stand-in does not project from " + SpatialReference.Name + " to " + newReferenceSystem.Name);
        }
    }

    public partial class PointClass : GeometryObject, IPoint
    {
        private bool _empty = true;
        private double _x, _y;
        public double X { get => _x; set { _x = value; _empty = false; } }
        public double Y { get => _y; set { _y = value; _empty = false; } }
        public double Z { get; set; }
        public double M { get; set; } = double.NaN;
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryPoint;
        public override bool IsEmpty => _empty;
        public void PutCoords(double x, double y) { X = x; Y = y; }
        public override void SetEmpty() { _empty = true; _x = _y = Z = 0; M = double.NaN; }
        public override IEnvelope Envelope
        {
            get { var e = new EnvelopeClass { SpatialReference = SpatialReference }; if (!_empty) e.PutCoords(_x, _y, _x, _y); return e; }
        }

        internal new PointClass Copy() => (PointClass)MemberwiseClone();

        internal static PointClass From(IPoint p) =>
            p is PointClass pc ? pc.Copy() : new PointClass { X = p.X, Y = p.Y, Z = p.Z, M = p.M, SpatialReference = p.SpatialReference };

        internal static PointClass At(double x, double y, double z) => new PointClass { X = x, Y = y, Z = z };
    }

    public partial class Point : PointClass { }

    public partial class EnvelopeClass : GeometryObject, IEnvelope
    {
        private bool _empty = true;
        public double XMin { get; set; }
        public double YMin { get; set; }
        public double XMax { get; set; }
        public double YMax { get; set; }
        public double Width => XMax - XMin;
        public double Height => YMax - YMin;
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryEnvelope;
        public override bool IsEmpty => _empty;
        public override IEnvelope Envelope => this;
        public override void SetEmpty() { _empty = true; XMin = YMin = XMax = YMax = 0; }
        public IPoint LowerLeft => new PointClass { X = XMin, Y = YMin, SpatialReference = SpatialReference };
        public IPoint UpperRight => new PointClass { X = XMax, Y = YMax, SpatialReference = SpatialReference };

        public void PutCoords(double xMin, double yMin, double xMax, double yMax)
        {
            XMin = xMin; YMin = yMin; XMax = xMax; YMax = yMax; _empty = false;
        }

        /// <summary>Grows this envelope to hold the other one too.</summary>
        public void Union(IEnvelope inEnvelope)
        {
            if (inEnvelope == null || inEnvelope.IsEmpty) return;
            if (_empty) { PutCoords(inEnvelope.XMin, inEnvelope.YMin, inEnvelope.XMax, inEnvelope.YMax); return; }
            PutCoords(Math.Min(XMin, inEnvelope.XMin), Math.Min(YMin, inEnvelope.YMin),
                Math.Max(XMax, inEnvelope.XMax), Math.Max(YMax, inEnvelope.YMax));
        }

        /// <summary>Grows (or shrinks) about the centre: by dx and dy on each side, or to dx and dy times the size.</summary>
        public void Expand(double dx, double dy, bool asRatio)
        {
            if (asRatio) { dx = Width * (dx - 1) / 2; dy = Height * (dy - 1) / 2; }
            PutCoords(XMin - dx, YMin - dy, XMax + dx, YMax + dy);
        }

        internal static EnvelopeClass Around(IEnumerable<PointClass> points, ISpatialReference sr)
        {
            var e = new EnvelopeClass { SpatialReference = sr };
            foreach (var p in points)
                if (e._empty) e.PutCoords(p.X, p.Y, p.X, p.Y);
                else e.PutCoords(Math.Min(e.XMin, p.X), Math.Min(e.YMin, p.Y), Math.Max(e.XMax, p.X), Math.Max(e.YMax, p.Y));
            return e;
        }
    }

    /// <summary>A geometry made of one sequence of points (a multipoint, path or ring).</summary>
    public abstract partial class PointSequence : GeometryObject, IPointCollection
    {
        internal List<PointClass> Points = new List<PointClass>();
        public int PointCount => Points.Count;
        [IndexerName("Point")] public IPoint this[int index] => Points[index].Copy();
        public override bool IsEmpty => Points.Count == 0;
        public override IEnvelope Envelope => EnvelopeClass.Around(Points, SpatialReference);
        public override void SetEmpty() => Points.Clear();

        internal override GeometryObject Copy()
        {
            var copy = (PointSequence)base.Copy();
            copy.Points = Points.Select(p => p.Copy()).ToList();
            return copy;
        }

        /// <summary>Adds a copy of the point, at the end or before/after the index given.</summary>
        public void AddPoint(IPoint inPoint, object before = null, object after = null)
        {
            var p = PointClass.From(inPoint);
            if (before is int b) Points.Insert(b, p);
            else if (after is int a) Points.Insert(a + 1, p);
            else Points.Add(p);
        }
    }

    public partial class MultipointClass : PointSequence, IMultipoint, IGeometryCollection, ITopologicalOperator2
    {
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryMultipoint;
        public int GeometryCount => Points.Count;
        IGeometry IGeometryCollection.this[int index] => Points[index];
        public void AddGeometry(IGeometry inGeometry, object before = null, object after = null) => AddPoint((IPoint)inGeometry, before, after);
        public void AddGeometries(int count, ref IGeometry newGeometries) => AddGeometry(newGeometries);
        public bool IsKnownSimple { get; set; }

        /// <summary>Drops the points that repeat an earlier one.</summary>
        public void Simplify()
        {
            var kept = new List<PointClass>();
            foreach (var p in Points)
                if (!kept.Any(k => k.X == p.X && k.Y == p.Y)) kept.Add(p);
            Points.Clear();
            Points.AddRange(kept);
            IsKnownSimple = true;
        }
    }

    public partial class Multipoint : MultipointClass { }

    public partial class PathClass : PointSequence, IPath, ISegmentCollection
    {
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryPath;
        public IPoint FromPoint
        {
            get => Points.Count > 0 ? Points[0].Copy() : new PointClass();
            set { if (Points.Count == 0) Points.Add(PointClass.From(value)); else Points[0] = PointClass.From(value); }
        }
        public IPoint ToPoint
        {
            get => Points.Count > 0 ? Points[Points.Count - 1].Copy() : new PointClass();
            set { if (Points.Count < 2) Points.Add(PointClass.From(value)); else Points[Points.Count - 1] = PointClass.From(value); }
        }
        public double Length
        {
            get
            {
                double len = 0;
                for (int i = 1; i < Points.Count; i++) len += Distance(Points[i - 1], Points[i]);
                return len;
            }
        }
        public void ReverseOrientation() => Points.Reverse();
        public int SegmentCount => Math.Max(0, Points.Count - 1);

        /// <summary>Adds a segment at the end: its end point, and its start point where the path does not end there.</summary>
        public void AddSegment(ISegment inSegment, object before = null, object after = null)
        {
            var from = inSegment.FromPoint;
            var last = Points.Count > 0 ? Points[Points.Count - 1] : null;
            if (last == null || last.X != from.X || last.Y != from.Y) Points.Add(PointClass.From(from));
            Points.Add(PointClass.From(inSegment.ToPoint));
        }

        internal static double Distance(IPoint a, IPoint b) => Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y));

        /// <summary>Splits every segment longer than the given length into equal pieces, Z and M following.</summary>
        internal void Densify(double maxSegmentLength)
        {
            if (maxSegmentLength <= 0 || Points.Count < 2) return;
            var result = new List<PointClass> { Points[0] };
            for (int i = 1; i < Points.Count; i++)
            {
                PointClass a = Points[i - 1], b = Points[i];
                int pieces = (int)Math.Ceiling(Distance(a, b) / maxSegmentLength);
                for (int k = 1; k < pieces; k++)
                {
                    double t = (double)k / pieces;
                    var p = PointClass.At(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y), a.Z + t * (b.Z - a.Z));
                    p.M = a.M + t * (b.M - a.M);
                    result.Add(p);
                }
                result.Add(b);
            }
            Points.Clear();
            Points.AddRange(result);
        }

        internal PathClass CopyAs(PathClass target)
        {
            target.Points.AddRange(Points.Select(p => p.Copy()));
            target.ZAware = ZAware;
            target.SpatialReference = SpatialReference;
            return target;
        }
    }

    /// <summary>A closed path: its last point repeats its first.</summary>
    public partial class RingClass : PathClass, IRing
    {
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryRing;

        /// <summary>Twice the area, positive when the ring runs counter-clockwise.</summary>
        internal double SignedArea2()
        {
            double a = 0;
            for (int i = 1; i < Points.Count; i++) a += Points[i - 1].X * Points[i].Y - Points[i].X * Points[i - 1].Y;
            return a;
        }

        internal bool Contains(double x, double y)
        {
            bool inside = false;
            for (int i = 1; i < Points.Count; i++)
            {
                PointClass a = Points[i - 1], b = Points[i];
                if ((a.Y > y) != (b.Y > y) && x < a.X + (y - a.Y) * (b.X - a.X) / (b.Y - a.Y)) inside = !inside;
            }
            return inside;
        }
    }

    public partial class Ring : RingClass { }

    /// <summary>A straight segment between two points.</summary>
    public partial class LineClass : GeometryObject, ILine
    {
        private PointClass _from = new PointClass(), _to = new PointClass();
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryLine;
        public override bool IsEmpty => _from.IsEmpty || _to.IsEmpty;
        public override IEnvelope Envelope => EnvelopeClass.Around(new[] { _from, _to }, SpatialReference);
        public override void SetEmpty() { _from = new PointClass(); _to = new PointClass(); }
        public IPoint FromPoint { get => _from.Copy(); set => _from = PointClass.From(value); }
        public IPoint ToPoint { get => _to.Copy(); set => _to = PointClass.From(value); }
        public double Length => PathClass.Distance(_from, _to);
        public void ReverseOrientation() { var t = _from; _from = _to; _to = t; }
        public void PutCoords(IPoint from, IPoint to) { FromPoint = from; ToPoint = to; }
    }

    public partial class Line : LineClass { }

    /// <summary>
    /// A polyline or polygon: a list of parts (paths or rings). As a point collection it gives
    /// all parts' points in order, and adds a point to the last part.
    /// </summary>
    public abstract partial class Polycurve : GeometryObject, IPolycurve2, IPointCollection, IGeometryCollection, ITopologicalOperator2
    {
        internal List<PathClass> Parts = new List<PathClass>();
        internal abstract PathClass NewPart();

        public override bool IsEmpty => Parts.All(p => p.IsEmpty);
        public override IEnvelope Envelope => EnvelopeClass.Around(Parts.SelectMany(p => p.Points), SpatialReference);
        public override void SetEmpty() => Parts.Clear();

        internal override GeometryObject Copy()
        {
            var copy = (Polycurve)base.Copy();
            copy.Parts = Parts.Select(p => (PathClass)p.Copy()).ToList();
            return copy;
        }
        public bool IsKnownSimple { get; set; }

        public int PointCount => Parts.Sum(p => p.PointCount);
        IPoint IPointCollection.this[int index]
        {
            get
            {
                foreach (var part in Parts)
                {
                    if (index < part.PointCount) return part[index];
                    index -= part.PointCount;
                }
                throw new ArgumentOutOfRangeException(nameof(index));
            }
        }

        public void AddPoint(IPoint inPoint, object before = null, object after = null)
        {
            if (Parts.Count == 0) Parts.Add(NewPart());
            Parts[Parts.Count - 1].AddPoint(inPoint, before, after);
        }

        public int GeometryCount => Parts.Count;
        IGeometry IGeometryCollection.this[int index] => Parts[index];

        /// <summary>Adds a part (a path or ring; a path added to a polygon becomes a ring).</summary>
        public void AddGeometry(IGeometry inGeometry, object before = null, object after = null)
        {
            var part = inGeometry as PathClass ?? throw new ArgumentException("A part must be a path or a ring");
            if (this is PolygonClass ? !(part is RingClass) : part is RingClass) part = part.CopyAs(NewPart());
            if (before is int b) Parts.Insert(b, part);
            else if (after is int a) Parts.Insert(a + 1, part);
            else Parts.Add(part);
        }

        public void AddGeometries(int count, ref IGeometry newGeometries) => AddGeometry(newGeometries);

        public IPoint FromPoint
        {
            get => Parts.Count > 0 ? Parts[0].FromPoint : new PointClass();
            set { if (Parts.Count == 0) Parts.Add(NewPart()); Parts[0].FromPoint = value; }
        }
        public IPoint ToPoint
        {
            get => Parts.Count > 0 ? Parts[Parts.Count - 1].ToPoint : new PointClass();
            set { if (Parts.Count == 0) Parts.Add(NewPart()); Parts[Parts.Count - 1].ToPoint = value; }
        }
        public double Length => Parts.Sum(p => p.Length);

        public void ReverseOrientation()
        {
            foreach (var p in Parts) p.ReverseOrientation();
            Parts.Reverse();
        }

        public void Densify(double maxSegmentLength, double maxDeviation)
        {
            // maxDeviation is ignored; in ArcObjects it only bounds how far densified curved
            // segments may stray, and this stub has only straight segments.
            foreach (var p in Parts) p.Densify(maxSegmentLength);
        }

        /// <summary>All segments are straight, so only the segment length limits apply.</summary>
        public void DensifyByAngle(double maxSegmentLength, double maxDeviationAngle) => Densify(maxSegmentLength, 0);

        /// <summary>Drops repeated consecutive points and the parts left with too few points.</summary>
        public virtual void Simplify()
        {
            foreach (var part in Parts)
            {
                for (int i = part.Points.Count - 1; i > 0; i--)
                    if (part.Points[i].X == part.Points[i - 1].X && part.Points[i].Y == part.Points[i - 1].Y) part.Points.RemoveAt(i);
            }
            Parts.RemoveAll(p => p.PointCount < MinPoints);
            IsKnownSimple = true;
        }

        internal abstract int MinPoints { get; }
    }

    public partial class PolylineClass : Polycurve, IPolyline
    {
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryPolyline;
        internal override PathClass NewPart() => new PathClass { ZAware = ZAware, SpatialReference = SpatialReference };
        internal override int MinPoints => 2;
    }

    public partial class Polyline : PolylineClass { }

    public partial class PolygonClass : Polycurve, IPolygon
    {
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryPolygon;
        internal override PathClass NewPart() => new RingClass { ZAware = ZAware, SpatialReference = SpatialReference };
        internal override int MinPoints => 4;

        /// <summary>
        /// Closes each ring, drops repeated points and rings without area, and turns outer rings
        /// clockwise and the rings inside them (holes) counter-clockwise.
        /// </summary>
        public override void Simplify()
        {
            foreach (RingClass ring in Parts)
            {
                var pts = ring.Points;
                if (pts.Count > 0 && (pts[0].X != pts[pts.Count - 1].X || pts[0].Y != pts[pts.Count - 1].Y)) pts.Add(pts[0].Copy());
            }
            // Rings that cross themselves or each other are not cut apart or merged here, as
            // ArcObjects' Simplify does.
            base.Simplify();
            Parts.RemoveAll(r => ((RingClass)r).SignedArea2() == 0);
            foreach (RingClass ring in Parts)
            {
                var p = ring.Points[0];
                bool hole = Parts.Count(o => o != ring && ((RingClass)o).Contains(p.X, p.Y)) % 2 == 1;
                if ((ring.SignedArea2() > 0) != hole) ring.ReverseOrientation();
            }
        }
    }

    public partial class Polygon : PolygonClass { }

    /// <summary>An unordered collection of geometries of any kind.</summary>
    public partial class GeometryBagClass : GeometryObject, IGeometryCollection
    {
        internal readonly List<IGeometry> Items = new List<IGeometry>();
        public override esriGeometryType GeometryType => esriGeometryType.esriGeometryBag;
        public override bool IsEmpty => Items.All(g => g.IsEmpty);
        public override void SetEmpty() => Items.Clear();
        public override IEnvelope Envelope
        {
            get { var e = new EnvelopeClass { SpatialReference = SpatialReference }; foreach (var g in Items) e.Union(g.Envelope); return e; }
        }
        public int GeometryCount => Items.Count;
        [IndexerName("Geometry")] public IGeometry this[int index] => Items[index];
        public void AddGeometry(IGeometry inGeometry, object before = null, object after = null)
        {
            if (before is int b) Items.Insert(b, inGeometry);
            else if (after is int a) Items.Insert(a + 1, inGeometry);
            else Items.Add(inGeometry);
        }
        public void AddGeometries(int count, ref IGeometry newGeometries) => AddGeometry(newGeometries);
    }

    public partial class GeometryBag : GeometryBagClass { }
}
