// Stand-in for the host's data creation and writing (ESRI.ArcGIS.Geodatabase, with the workspace
// factories of ESRI.ArcGIS.DataSourcesFile and ESRI.ArcGIS.DataSourcesGDB): every workspace is a
// folder of shapefiles; feature classes are created from their fields and geometry definition,
// filled through feature buffers and insert cursors, filtered by plain where clauses, and written
// as real shapefiles (.shp/.shx/.dbf, and a .prj for WGS84) of points, multipoints, polylines or
// polygons, with Z, through NetTopologySuite. Types are partial so that each part of the stand-in
// adds the members its callers use.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.Geometry;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using NetTopologySuite.IO.Esri.Shapefiles.Writers;
using Nts = NetTopologySuite.Geometries;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriDatasetType
    {
        esriDTFeatureClass = 5, esriDTTable = 10
    }

    public enum esriFeatureType
    {
        esriFTSimple = 1
    }

    public partial interface IGeometryDef
    {
        esriGeometryType GeometryType { get; }
        bool HasZ { get; }
        bool HasM { get; }
        ISpatialReference SpatialReference { get; }
    }

    public partial interface IGeometryDefEdit : IGeometryDef
    {
        new esriGeometryType GeometryType { get; set; }
        new bool HasZ { get; set; }
        new bool HasM { get; set; }
        new ISpatialReference SpatialReference { get; set; }
    }

    public partial class GeometryDefClass : IGeometryDefEdit
    {
        public esriGeometryType GeometryType { get; set; }
        public bool HasZ { get; set; }
        public bool HasM { get; set; }
        public ISpatialReference SpatialReference { get; set; }
    }

    public partial class GeometryDef : GeometryDefClass { }

    public partial interface IField
    {
        string AliasName { get; }
        int Precision { get; }
        int Scale { get; }
        bool IsNullable { get; }
        bool Editable { get; }
        object DefaultValue { get; }
        IGeometryDef GeometryDef { get; }
    }

    public partial interface IFieldEdit
    {
        new int Length { get; set; }
        new string AliasName { get; set; }
        new int Precision { get; set; }
        new int Scale { get; set; }
        new bool IsNullable { get; set; }
        new bool Editable { get; set; }
        new object DefaultValue { get; set; }
        new IGeometryDef GeometryDef { get; set; }
    }

    public partial class FieldClass
    {
        private string _alias;
        public string AliasName { get => _alias ?? Name; set => _alias = value; }
        public int Precision { get; set; }
        public int Scale { get; set; }
        public bool IsNullable { get; set; } = true;
        public bool Editable { get; set; } = true;
        public object DefaultValue { get; set; }
        public IGeometryDef GeometryDef { get; set; }

        /// <summary>A copy of any field's definition.</summary>
        internal static FieldClass From(IField f) => new FieldClass
        {
            Name = f.Name, Type = f.Type, Length = f.Length, _alias = f.AliasName, Precision = f.Precision, Scale = f.Scale,
            IsNullable = f.IsNullable, Editable = f.Editable, DefaultValue = f.DefaultValue, GeometryDef = f.GeometryDef
        };
    }

    public partial class Fields : FieldsClass { }

    public partial interface IWorkspace2
    {
        bool NameExists(esriDatasetType type, string name);
    }

    public partial interface IFeatureWorkspace
    {
        IFeatureClass CreateFeatureClass(string name, IFields fields, ESRI.ArcGIS.esriSystem.UID clsid,
            ESRI.ArcGIS.esriSystem.UID extClsid, esriFeatureType featureType, string shapeFieldName, string configKeyword);
        IFeatureClass OpenFeatureClass(string name);
    }

    public partial interface IWorkspaceFactory
    {
        IWorkspace OpenFromFile(string fileName, int hWnd);
    }

    /// <summary>A workspace factory: every kind opens a folder of shapefiles.</summary>
    public abstract partial class FolderWorkspaceFactory : IWorkspaceFactory
    {
        public IWorkspace OpenFromFile(string fileName, int hWnd)
        {
            if (!Directory.Exists(fileName)) throw new DirectoryNotFoundException("No workspace at " + fileName);
            return new ShapefileWorkspace(Path.GetFullPath(fileName));
        }
    }

    public partial class ShapefileWorkspace : IWorkspace2, IFeatureWorkspace
    {
        /// <summary>A dBASE table holds field names of up to 10 characters.</summary>
        internal static string DbfFieldName(string name) => name != null && name.Length > 10 ? name.Substring(0, 10) : name;

        internal string ShpPath(string name) =>
            Path.Combine(PathName, name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) ? name : name + ".shp");

        /// <summary>
        /// Unlike the host's NameExists, which looks for a dataset of the given type, this stub
        /// ignores the type argument and only checks whether a .shp file of that name exists in the
        /// folder.
        /// </summary>
        public bool NameExists(esriDatasetType type, string name) => File.Exists(ShpPath(name));

        public IFeatureClass OpenFeatureClass(string name) => FeatureClass.Open(ShpPath(name));

        /// <summary>
        /// Creates an empty shapefile: its shape type, Z and spatial reference come from the geometry
        /// field's definition, its table from the other fields (the object ID is the shapefile's FID).
        /// </summary>
        public IFeatureClass CreateFeatureClass(string name, IFields fields, ESRI.ArcGIS.esriSystem.UID clsid,
            ESRI.ArcGIS.esriSystem.UID extClsid, esriFeatureType featureType, string shapeFieldName, string configKeyword)
        {
            if (NameExists(esriDatasetType.esriDTFeatureClass, name)) throw new IOException("A feature class named " + name + " exists already");
            IGeometryDef def = null;
            // The host uses the shapeFieldName argument to tell which field is the shape field.
            // This stub ignores that argument and takes the definition of the last geometry field
            // in the collection. It also ignores clsid, extClsid, featureType and configKeyword.
            for (int i = 0; i < fields.FieldCount; i++)
                if (fields.Field(i).Type == esriFieldType.esriFieldTypeGeometry) def = fields.Field(i).GeometryDef;
            if (def == null) throw new ArgumentException("The fields hold no geometry field with a geometry definition");
            var fc = new FeatureClass(Path.GetFileNameWithoutExtension(ShpPath(name)), def.GeometryType, this);
            fc.FieldList.Items[fc.FindField(fc.ShapeFieldName)] = new FieldClass
            {
                Name = fc.ShapeFieldName, Type = esriFieldType.esriFieldTypeGeometry,
                GeometryDef = new GeometryDefClass
                {
                    GeometryType = def.GeometryType, HasZ = def.HasZ, HasM = def.HasM,
                    SpatialReference = def.SpatialReference ?? new UnknownCoordinateSystemClass()
                }
            };
            for (int i = 0; i < fields.FieldCount; i++)
            {
                var f = fields.Field(i);
                if (f.Type == esriFieldType.esriFieldTypeOID || f.Type == esriFieldType.esriFieldTypeGeometry) continue;
                var copy = FieldClass.From(f);
                copy.Name = DbfFieldName(f.Name);
                fc.FieldList.Items.Add(copy);
            }
            fc.WriteShapefile();
            return fc;
        }
    }

    public partial interface IDataset
    {
        void Delete();
    }

    public partial interface IFeatureBuffer
    {
        IGeometry Shape { get; set; }
        [IndexerName("Value")] object this[int index] { get; set; }
        IFields Fields { get; }
    }

    public partial interface IFeature
    {
        IFields Fields { get; }
        void Store();
    }

    public partial interface IFeatureCursor
    {
        /// <summary>Adds a row with the buffer's values; gives its object ID.</summary>
        object InsertFeature(IFeatureBuffer buffer);
    }

    public partial interface IFeatureClass
    {
        int FeatureCount(IQueryFilter filter);
        IFeatureCursor Insert(bool useBuffering);
        IFeatureBuffer CreateFeatureBuffer();
        IFeature CreateFeature();
    }

    public partial interface IQueryFilter
    {
        string WhereClause { get; set; }
    }

    /// <summary>
    /// A filter on the rows' attributes. The where clause is plain: comparisons of a field with a
    /// number or a quoted text (=, &lt;&gt;, &lt;, &gt;, &lt;=, &gt;=), joined by AND.
    /// </summary>
    public partial class QueryFilterClass : IQueryFilter
    {
        public string WhereClause { get; set; } = "";

        private static readonly Regex Term = new Regex(@"^\s*""?(\w+)""?\s*(=|<>|!=|<=|>=|<|>)\s*('(?:[^']|'')*'|[-+0-9.eE]+)\s*$");

        internal static bool Passes(IQueryFilter filter, Feature row)
        {
            var where = filter?.WhereClause;
            if (string.IsNullOrWhiteSpace(where)) return true;
            foreach (var term in Regex.Split(where, @"\s+AND\s+", RegexOptions.IgnoreCase))
            {
                var m = Term.Match(term);
                if (!m.Success) throw new NotSupportedException("The stand-in's filters take field-value comparisons joined by AND, not: " + term);
                int index = row.Owner.FindField(m.Groups[1].Value);
                if (index < 0) throw new ArgumentException("No field named " + m.Groups[1].Value);
                var value = row.Values[index];
                var literal = m.Groups[3].Value;
                int cmp;
                // Here a null or DBNull value counts as empty text, so a term such as NAME = ''
                // passes for a null row. In SQL, as the host evaluates it, a comparison with NULL
                // is never true.
                if (literal.StartsWith("'"))
                    cmp = string.CompareOrdinal(Convert.ToString(value, CultureInfo.InvariantCulture) ?? "", literal.Substring(1, literal.Length - 2).Replace("''", "'"));
                else if (value == null || value is DBNull) return false;
                else cmp = Convert.ToDouble(value, CultureInfo.InvariantCulture).CompareTo(double.Parse(literal, CultureInfo.InvariantCulture));
                bool pass;
                switch (m.Groups[2].Value)
                {
                    case "=": pass = cmp == 0; break;
                    case "<": pass = cmp < 0; break;
                    case ">": pass = cmp > 0; break;
                    case "<=": pass = cmp <= 0; break;
                    case ">=": pass = cmp >= 0; break;
                    default: pass = cmp != 0; break;
                }
                if (!pass) return false;
            }
            return true;
        }
    }

    public partial class QueryFilter : QueryFilterClass { }

    public partial class Feature : IFeatureBuffer
    {
        public IFields Fields => Owner.Fields;

        /// <summary>Writes the feature class, with this row, to its shapefile.</summary>
        public void Store() => Owner.WriteShapefile();
    }

    /// <summary>
    /// An insert cursor: each inserted buffer becomes a new row. Without buffering the shapefile is
    /// written at once; with buffering at Flush, when the shapefile is opened again, or at the
    /// latest when the program ends.
    /// </summary>
    public partial class InsertCursor : IFeatureCursor
    {
        private readonly FeatureClass _owner;
        private readonly bool _buffered;

        internal InsertCursor(FeatureClass owner, bool buffered) { _owner = owner; _buffered = buffered; }

        public object InsertFeature(IFeatureBuffer buffer)
        {
            var row = _owner.NewFeature();
            var source = (Feature)buffer;
            for (int i = 1; i < row.Values.Length && i < source.Values.Length; i++)
                row.Values[i] = source.Values[i] is GeometryObject g ? g.Copy() : source.Values[i];
            if (_buffered) FeatureClass.MarkPending(_owner); else _owner.WriteShapefile();
            return row.OID;
        }

        public void Flush() => _owner.WriteShapefile();
        public IFeature NextFeature() => null;
        public void UpdateFeature(IFeature feature) => throw new InvalidOperationException("An insert cursor updates no rows");
    }

    public partial class FeatureCursor
    {
        public object InsertFeature(IFeatureBuffer buffer) => throw new InvalidOperationException("A search or update cursor inserts no rows");
    }

    public partial class FeatureClass
    {
        private static readonly HashSet<FeatureClass> Pending = new HashSet<FeatureClass>();

        static FeatureClass()
        {
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { foreach (var fc in Pending.ToList()) fc.WriteShapefile(); };
        }

        internal string ShpPath => Path.Combine(Workspace.PathName, Name + ".shp");

        internal static void MarkPending(FeatureClass fc) { lock (Pending) Pending.Add(fc); }

        /// <summary>Writes the rows still buffered for the shapefile at that path.</summary>
        internal static void WritePending(string shpPath)
        {
            var full = Path.GetFullPath(shpPath);
            List<FeatureClass> due;
            lock (Pending) due = Pending.Where(fc => string.Equals(Path.GetFullPath(fc.ShpPath), full, StringComparison.OrdinalIgnoreCase)).ToList();
            foreach (var fc in due) fc.WriteShapefile();
        }

        public int FeatureCount(IQueryFilter filter) => Rows.Count(r => QueryFilterClass.Passes(filter, r));
        public IFeatureCursor Insert(bool useBuffering) => new InsertCursor(this, useBuffering);

        /// <summary>A row that is not yet part of the class (InsertFeature adds a copy).</summary>
        public IFeatureBuffer CreateFeatureBuffer() => new Feature(this, -1);

        /// <summary>A new row of the class; Store writes it.</summary>
        public IFeature CreateFeature() => NewFeature();

        /// <summary>Deletes the shapefile's files.</summary>
        public void Delete()
        {
            lock (Pending) Pending.Remove(this);
            foreach (var ext in new[] { ".shp", ".shx", ".dbf", ".prj", ".cpg" })
            {
                var file = Path.Combine(Workspace.PathName, Name + ext);
                if (File.Exists(file)) File.Delete(file);
            }
        }

        /// <summary>Writes all rows, shapes and attributes, as the shapefile (a .prj for WGS84).</summary>
        internal void WriteShapefile()
        {
            lock (Pending) Pending.Remove(this);
            var def = ShapeDef;
            var attributes = FieldList.Items.Where(f => f.Type != esriFieldType.esriFieldTypeOID && f.Type != esriFieldType.esriFieldTypeGeometry).ToList();
            var dbfFields = attributes.Select(DbfFieldOf).ToArray();
            var options = new ShapefileWriterOptions(ShapeTypeOf(def.GeometryType, def.HasZ), dbfFields);
            // Only a geographic reference gets a .prj, and it is always written as WGS84. Any
            // other reference, projected ones included, gets no .prj, and an old one is deleted.
            // The host writes a .prj for any known spatial reference.
            if (def.SpatialReference is IGeographicCoordinateSystem) options.Projection = GeographicCoordinateSystemClass.Wgs84Wkt;
            var prj = Path.ChangeExtension(ShpPath, ".prj");
            if (options.Projection == null && File.Exists(prj)) File.Delete(prj);
            using (var writer = Shapefile.OpenWrite(ShpPath, options))
                foreach (var row in Rows)
                {
                    writer.Geometry = GeometryConvert.ToNts(row.Shape, def.HasZ);
                    for (int i = 0; i < attributes.Count; i++)
                        dbfFields[i].Value = DbfValue(row.Values[FindField(attributes[i].Name)], attributes[i].Type);
                    writer.Write();
                }
        }

        private static NetTopologySuite.IO.Esri.ShapeType ShapeTypeOf(esriGeometryType type, bool hasZ)
        {
            switch (type)
            {
                case esriGeometryType.esriGeometryPoint: return hasZ ? NetTopologySuite.IO.Esri.ShapeType.PointZM : NetTopologySuite.IO.Esri.ShapeType.Point;
                case esriGeometryType.esriGeometryMultipoint: return hasZ ? NetTopologySuite.IO.Esri.ShapeType.MultiPointZM : NetTopologySuite.IO.Esri.ShapeType.MultiPoint;
                case esriGeometryType.esriGeometryPolyline: return hasZ ? NetTopologySuite.IO.Esri.ShapeType.PolyLineZM : NetTopologySuite.IO.Esri.ShapeType.PolyLine;
                case esriGeometryType.esriGeometryPolygon: return hasZ ? NetTopologySuite.IO.Esri.ShapeType.PolygonZM : NetTopologySuite.IO.Esri.ShapeType.Polygon;
                default: throw new NotSupportedException("A shapefile holds no " + type);
            }
        }

        private static DbfField DbfFieldOf(IField f)
        {
            switch (f.Type)
            {
                case esriFieldType.esriFieldTypeSmallInteger: return new DbfNumericInt32Field(f.Name, f.Precision > 0 ? f.Precision : 4);
                case esriFieldType.esriFieldTypeInteger: return new DbfNumericInt32Field(f.Name, f.Precision > 0 ? f.Precision : 9);
                case esriFieldType.esriFieldTypeSingle:
                case esriFieldType.esriFieldTypeDouble:
                    return f.Precision > 0 ? new DbfNumericDoubleField(f.Name, f.Precision, f.Scale) : new DbfNumericDoubleField(f.Name, 19, 11);
                case esriFieldType.esriFieldTypeDate: return new DbfDateField(f.Name, 8);
                default: return new DbfCharacterField(f.Name, f.Length > 0 ? Math.Min(f.Length, 254) : 254);
            }
        }

        private static object DbfValue(object value, esriFieldType type)
        {
            if (value == null || value is DBNull) return null;
            switch (type)
            {
                case esriFieldType.esriFieldTypeSmallInteger:
                case esriFieldType.esriFieldTypeInteger: return Convert.ToInt32(value, CultureInfo.InvariantCulture);
                case esriFieldType.esriFieldTypeSingle:
                case esriFieldType.esriFieldTypeDouble: return Convert.ToDouble(value, CultureInfo.InvariantCulture);
                case esriFieldType.esriFieldTypeDate: return Convert.ToDateTime(value, CultureInfo.InvariantCulture);
                default: return Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }
    }

    internal static partial class GeometryConvert
    {
        private static readonly Nts.GeometryFactory Factory = new Nts.GeometryFactory();

        /// <summary>The host's geometry as a shapefile's shape; polygons' clockwise rings are shells,
        /// the others holes of the shell they lie in.</summary>
        public static Nts.Geometry ToNts(IGeometry g, bool hasZ)
        {
            switch (g)
            {
                case null: return null;
                case PointClass p: return p.IsEmpty ? null : Factory.CreatePoint(Coordinate(p, hasZ));
                case MultipointClass mp: return Factory.CreateMultiPointFromCoords(mp.Points.Select(p => Coordinate(p, hasZ)).ToArray());
                case PolylineClass pl:
                    return Factory.CreateMultiLineString(pl.Parts.Where(part => part.PointCount >= 2)
                        .Select(part => Factory.CreateLineString(part.Points.Select(p => Coordinate(p, hasZ)).ToArray())).ToArray());
                case PolygonClass pg:
                    var shells = new List<(RingClass ring, List<Nts.LinearRing> holes)>();
                    var holes = new List<RingClass>();
                    foreach (RingClass ring in pg.Parts.Where(r => r.PointCount >= 3))
                        if (ring.SignedArea2() <= 0) shells.Add((ring, new List<Nts.LinearRing>())); else holes.Add(ring);
                    foreach (var hole in holes)
                    {
                        var p = hole.Points[0];
                        var shell = shells.FirstOrDefault(s => s.ring.Contains(p.X, p.Y));
                        if (shell.ring != null) shell.holes.Add(LinearRing(hole, hasZ));
                        else shells.Add((hole, new List<Nts.LinearRing>()));
                    }
                    return Factory.CreateMultiPolygon(shells.Select(s => Factory.CreatePolygon(LinearRing(s.ring, hasZ), s.holes.ToArray())).ToArray());
                default: throw new NotSupportedException("A shapefile holds no " + g.GeometryType);
            }
        }

        private static Nts.Coordinate Coordinate(IPoint p, bool hasZ) =>
            hasZ ? new Nts.CoordinateZ(p.X, p.Y, double.IsNaN(p.Z) ? 0 : p.Z) : new Nts.Coordinate(p.X, p.Y);

        private static Nts.LinearRing LinearRing(RingClass ring, bool hasZ)
        {
            var coords = ring.Points.Select(p => Coordinate(p, hasZ)).ToList();
            if (!coords[0].Equals2D(coords[coords.Count - 1])) coords.Add(coords[0].Copy());
            return Factory.CreateLinearRing(coords.ToArray());
        }
    }
}

namespace ESRI.ArcGIS.DataSourcesFile
{
    public partial class ShapefileWorkspaceFactoryClass : ESRI.ArcGIS.Geodatabase.FolderWorkspaceFactory { }
    public partial class ShapefileWorkspaceFactory : ShapefileWorkspaceFactoryClass { }

    /// <summary>Coverages are not kept here: a coverage workspace is a folder of shapefiles too.</summary>
    public partial class ArcInfoWorkspaceFactoryClass : ESRI.ArcGIS.Geodatabase.FolderWorkspaceFactory { }
    public partial class ArcInfoWorkspaceFactory : ArcInfoWorkspaceFactoryClass { }
}

namespace ESRI.ArcGIS.DataSourcesGDB
{
    /// <summary>File geodatabases are not kept here: the .gdb folder holds shapefiles.</summary>
    public partial class FileGDBWorkspaceFactoryClass : ESRI.ArcGIS.Geodatabase.FolderWorkspaceFactory { }
    public partial class FileGDBWorkspaceFactory : FileGDBWorkspaceFactoryClass { }
}
