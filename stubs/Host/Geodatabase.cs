// Stand-in for the host's data access library (ESRI.ArcGIS.Geodatabase): feature classes held in
// memory, filled from shapefiles through NetTopologySuite, with cursors over their rows; added
// fields and updated attributes are written back to the shapefile's table. Types are partial so
// that each part of the stand-in adds the members its callers use.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ESRI.ArcGIS.Geometry;
using System.Runtime.CompilerServices;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using Nts = NetTopologySuite.Geometries;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriFieldType
    {
        esriFieldTypeSmallInteger = 0, esriFieldTypeInteger = 1, esriFieldTypeSingle = 2, esriFieldTypeDouble = 3,
        esriFieldTypeString = 4, esriFieldTypeDate = 5, esriFieldTypeOID = 6, esriFieldTypeGeometry = 7,
        esriFieldTypeBlob = 8, esriFieldTypeXML = 12
    }

    public partial interface IField
    {
        string Name { get; }
        esriFieldType Type { get; }
        int Length { get; }
    }

    public partial interface IFieldEdit : IField
    {
        new string Name { get; set; }
        new esriFieldType Type { get; set; }
    }

    public partial interface IFields
    {
        int FieldCount { get; }
        IField Field(int index);
        int FindField(string name);
    }

    public partial interface IFieldsEdit : IFields
    {
        void AddField(IField field);
    }

    public partial interface IQueryFilter { }

    public partial interface IDataset
    {
        string Name { get; }
        IWorkspace Workspace { get; }
    }

    public partial interface IWorkspace
    {
        string PathName { get; }
    }

    public partial interface IFeature
    {
        int OID { get; }
        IGeometry Shape { get; set; }
        [IndexerName("Value")] object this[int index] { get; set; }
    }

    public partial interface IFeatureCursor
    {
        IFeature NextFeature();
        void UpdateFeature(IFeature feature);
        void Flush();
    }

    public partial interface IFeatureClass
    {
        string AliasName { get; }
        esriGeometryType ShapeType { get; }
        string ShapeFieldName { get; }
        string OIDFieldName { get; }
        IFields Fields { get; }
        int FindField(string name);
        void AddField(IField field);
        IFeatureCursor Search(IQueryFilter filter, bool recycling);
        IFeatureCursor Update(IQueryFilter filter, bool recycling);
    }

    public partial class FieldClass : IFieldEdit
    {
        public string Name { get; set; }
        public esriFieldType Type { get; set; }
        public int Length { get; set; }
    }

    /// <summary>A field as a parameter value (of a field parameter): its text is the field's name.</summary>
    public partial class Field : FieldClass, ESRI.ArcGIS.Geodatabase.IGPValue
    {
        public bool IsEmpty() => string.IsNullOrEmpty(Name);
        public string GetAsText() => Name ?? "";
        public IGPMessage SetAsText(string text) { Name = text; return null; }
    }

    public partial class FieldsClass : IFieldsEdit
    {
        internal readonly List<IField> Items = new List<IField>();
        public int FieldCount => Items.Count;
        public IField Field(int index) => Items[index];
        public int FindField(string name) =>
            Items.FindIndex(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
        public void AddField(IField field) => Items.Add(field);
        internal FieldsClass Copy()
        {
            var copy = new FieldsClass();
            copy.Items.AddRange(Items.Select(FieldClass.From));
            return copy;
        }
    }

    /// <summary>A folder of shapefiles.</summary>
    public partial class ShapefileWorkspace : IWorkspace
    {
        public ShapefileWorkspace(string folder) { PathName = folder; }
        public string PathName { get; }
    }

    public partial class FeatureClass : IFeatureClass, IDataset
    {
        internal readonly FieldsClass FieldList = new FieldsClass();
        internal readonly List<Feature> Rows = new List<Feature>();
        internal int NextOid = 0;

        public FeatureClass(string name, esriGeometryType shapeType, IWorkspace workspace)
        {
            Name = name;
            ShapeType = shapeType;
            Workspace = workspace;
            FieldList.Items.Add(new FieldClass { Name = OIDFieldName, Type = esriFieldType.esriFieldTypeOID, Length = 4 });
            FieldList.Items.Add(new FieldClass
            {
                Name = ShapeFieldName, Type = esriFieldType.esriFieldTypeGeometry,
                GeometryDef = new GeometryDefClass { GeometryType = shapeType, SpatialReference = new UnknownCoordinateSystemClass() }
            });
        }

        public string Name { get; }
        public string AliasName => Name;
        public IWorkspace Workspace { get; }
        public esriGeometryType ShapeType { get; }
        public string ShapeFieldName => "Shape";
        public string OIDFieldName => "FID";
        public IFields Fields => FieldList;
        public int FindField(string name) => FieldList.FindField(name);

        /// <summary>Adds a field (empty in every row); a shapefile's table gets it at once.</summary>
        public void AddField(IField field)
        {
            if (FindField(field.Name) >= 0) throw new ArgumentException("A field named " + field.Name + " exists already");
            var added = FieldClass.From(field);
            added.Name = ShapefileWorkspace.DbfFieldName(field.Name);
            FieldList.Items.Add(added);
            foreach (var row in Rows) Array.Resize(ref row.Values, FieldList.FieldCount);
            WriteTable();
        }

        /// <summary>The rows that pass the filter (all rows without one), in order.</summary>
        public IFeatureCursor Search(IQueryFilter filter, bool recycling) => new FeatureCursor(this, filter);

        /// <summary>
        /// This stub hands back the same cursor as Search. Its rows are the stored rows themselves,
        /// so setting a value changes the feature class at once. With an ArcObjects update cursor,
        /// a change stays on the row object until UpdateFeature stores it.
        /// </summary>
        public IFeatureCursor Update(IQueryFilter filter, bool recycling) => Search(filter, recycling);

        /// <summary>
        /// Writes the rows' attributes back to the shapefile's table (.dbf), keeping the fields'
        /// definitions as the file had them and adding the new ones; the shapes stay as they are.
        /// </summary>
        internal void WriteTable()
        {
            if (!(Workspace is ShapefileWorkspace)) return;
            var dbfPath = Path.Combine(Workspace.PathName, Name + ".dbf");
            List<DbfField> dbfFields;
            System.Text.Encoding encoding;
            using (var reader = new DbfReader(dbfPath))
            {
                dbfFields = reader.Fields.ToList();
                encoding = reader.Encoding;
            }
            foreach (var f in FieldList.Items.Where(f => f.Type != esriFieldType.esriFieldTypeOID && f.Type != esriFieldType.esriFieldTypeGeometry))
                if (!dbfFields.Any(d => string.Equals(d.Name, f.Name, StringComparison.OrdinalIgnoreCase)))
                    dbfFields.Add(DbfField.Create(f.Name, ClrTypeOf(f.Type)));
            using (var writer = new DbfWriter(dbfPath, dbfFields, encoding))
                foreach (var row in Rows)
                    writer.Write(dbfFields.ToDictionary(d => d.Name, d => row.Values[FindField(d.Name)]));
        }

        private static Type ClrTypeOf(esriFieldType type)
        {
            switch (type)
            {
                case esriFieldType.esriFieldTypeSmallInteger:
                case esriFieldType.esriFieldTypeInteger: return typeof(int);
                case esriFieldType.esriFieldTypeSingle:
                case esriFieldType.esriFieldTypeDouble: return typeof(double);
                case esriFieldType.esriFieldTypeDate: return typeof(DateTime);
                default: return typeof(string);
            }
        }

        /// <summary>Reads a shapefile (.shp with its .dbf) into a feature class.</summary>
        public static FeatureClass Open(string shpPath)
        {
            WritePending(shpPath);
            var features = Shapefile.ReadAllFeatures(shpPath);
            var dbfFields = Shapefile.OpenRead(shpPath);
            esriGeometryType type;
            bool hasZ;
            ISpatialReference sr;
            List<(string name, esriFieldType t, int len, int scale)> fields;
            try
            {
                type = ShapeTypeOf(dbfFields.ShapeType.ToString());
                hasZ = dbfFields.ShapeType.ToString().EndsWith("Z") || dbfFields.ShapeType.ToString().EndsWith("ZM");
                sr = SpatialReferenceEnvironmentClass.FromPrj(dbfFields.Projection);
                fields = dbfFields.Fields.Select(f => (f.Name, FieldTypeOf(f.FieldType.ToString(), f.NumericScale), f.Length, f.NumericScale)).ToList();
            }
            finally { dbfFields.Dispose(); }

            var fc = new FeatureClass(Path.GetFileNameWithoutExtension(shpPath), type,
                new ShapefileWorkspace(Path.GetDirectoryName(Path.GetFullPath(shpPath))));
            var shapeDef = (GeometryDefClass)fc.ShapeDef;
            shapeDef.HasZ = hasZ;
            shapeDef.SpatialReference = sr;
            foreach (var f in fields)
                fc.FieldList.Items.Add(new FieldClass { Name = f.name, Type = f.t, Length = f.len, Precision = f.len, Scale = f.scale });
            foreach (var nf in features)
            {
                var row = fc.NewFeature();
                row.Shape = GeometryConvert.FromNts(nf.Geometry, hasZ, sr);
                foreach (var f in fields)
                    row.Values[fc.FindField(f.name)] = nf.Attributes[f.name];
            }
            return fc;
        }

        internal Feature NewFeature()
        {
            var row = new Feature(this, NextOid++);
            Rows.Add(row);
            return row;
        }

        private static esriGeometryType ShapeTypeOf(string shpType)
        {
            if (shpType.StartsWith("Point")) return esriGeometryType.esriGeometryPoint;
            if (shpType.StartsWith("MultiPoint")) return esriGeometryType.esriGeometryMultipoint;
            if (shpType.StartsWith("PolyLine")) return esriGeometryType.esriGeometryPolyline;
            if (shpType.StartsWith("Polygon")) return esriGeometryType.esriGeometryPolygon;
            return esriGeometryType.esriGeometryNull;
        }

        private static esriFieldType FieldTypeOf(string dbfType, int scale)
        {
            switch (dbfType)
            {
                case "Numeric": return scale > 0 ? esriFieldType.esriFieldTypeDouble : esriFieldType.esriFieldTypeInteger;
                case "Float": return esriFieldType.esriFieldTypeDouble;
                case "Date": return esriFieldType.esriFieldTypeDate;
                default: return esriFieldType.esriFieldTypeString;
            }
        }
    }

    public partial class Feature : IFeature
    {
        internal readonly FeatureClass Owner;
        internal object[] Values;

        internal Feature(FeatureClass owner, int oid)
        {
            Owner = owner;
            OID = oid;
            Values = new object[owner.Fields.FieldCount];
            Values[0] = oid;
        }

        public int OID { get; }
        [IndexerName("Value")]
        public object this[int index] { get => Values[index]; set => Values[index] = value; }
        public IGeometry Shape
        {
            get => (IGeometry)Values[Owner.FindField(Owner.ShapeFieldName)];
            set => Values[Owner.FindField(Owner.ShapeFieldName)] = value;
        }
    }

    /// <summary>
    /// A cursor over a feature class's rows. The rows it gives are the stored rows; the ones
    /// handed to UpdateFeature are written back to the shapefile by Flush.
    /// </summary>
    public partial class FeatureCursor : IFeatureCursor
    {
        private readonly FeatureClass _owner;
        private readonly IQueryFilter _filter;
        private int _next;
        private bool _updated;

        internal FeatureCursor(FeatureClass owner, IQueryFilter filter) { _owner = owner; _filter = filter; }

        public IFeature NextFeature()
        {
            while (_next < _owner.Rows.Count)
            {
                var row = _owner.Rows[_next++];
                if (QueryFilterClass.Passes(_filter, row)) return row;
            }
            return null;
        }
        /// <summary>
        /// This stub ignores the feature handed in and only sets a flag, and nothing reaches the
        /// file until Flush rewrites the whole .dbf with every row. In ArcObjects, UpdateFeature
        /// itself writes the given row to the table.
        /// </summary>
        public void UpdateFeature(IFeature feature) => _updated = true;

        public void Flush()
        {
            if (_updated) _owner.WriteTable();
            _updated = false;
        }
    }

    /// <summary>Converts between NetTopologySuite geometries and the stand-in's geometries.</summary>
    internal static partial class GeometryConvert
    {
        /// <summary>A shapefile's shape as the host's geometry: a point, multipoint, polyline (its
        /// lines as paths) or polygon (shells and holes as rings), Z-aware when the file has Z.</summary>
        public static IGeometry FromNts(Nts.Geometry g, bool hasZ, ISpatialReference sr)
        {
            GeometryObject result;
            switch (g)
            {
                case null: return null;
                case Nts.Point p:
                    result = ToPoint(p.Coordinate);
                    break;
                case Nts.MultiPoint mp:
                    var multipoint = new MultipointClass();
                    multipoint.Points.AddRange(mp.Coordinates.Select(ToPoint));
                    result = multipoint;
                    break;
                case Nts.LineString _:
                case Nts.MultiLineString _:
                    var polyline = new PolylineClass();
                    for (int i = 0; i < g.NumGeometries; i++) polyline.Parts.Add(ToPart(g.GetGeometryN(i).Coordinates, new PathClass()));
                    result = polyline;
                    break;
                case Nts.Polygon _:
                case Nts.MultiPolygon _:
                    var polygon = new PolygonClass();
                    for (int i = 0; i < g.NumGeometries; i++)
                    {
                        var part = (Nts.Polygon)g.GetGeometryN(i);
                        polygon.Parts.Add(ToPart(part.Shell.Coordinates, new RingClass()));
                        foreach (var hole in part.Holes) polygon.Parts.Add(ToPart(hole.Coordinates, new RingClass()));
                    }
                    result = polygon;
                    break;
                default: throw new NotSupportedException("The stand-in does not read " + g.GeometryType);
            }
            SetZAwareAndReference(result, hasZ, sr);
            return result;
        }

        private static PointClass ToPoint(Nts.Coordinate c)
        {
            var p = PointClass.At(c.X, c.Y, double.IsNaN(c.Z) ? 0 : c.Z);
            p.M = c.M;
            return p;
        }

        private static PathClass ToPart(Nts.Coordinate[] coordinates, PathClass part)
        {
            part.Points.AddRange(coordinates.Select(ToPoint));
            return part;
        }

        internal static void SetZAwareAndReference(GeometryObject g, bool hasZ, ISpatialReference sr)
        {
            g.ZAware = hasZ;
            g.SpatialReference = sr;
            if (g is Polycurve pc)
                foreach (var part in pc.Parts) { part.ZAware = hasZ; part.SpatialReference = sr; }
        }
    }
}
