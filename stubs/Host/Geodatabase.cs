// Stand-in for the host's data access library (ESRI.ArcGIS.Geodatabase): feature classes held in
// memory, filled from shapefiles through NetTopologySuite. Types are partial so that each part of
// the stand-in adds the members its callers use.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ESRI.ArcGIS.Geometry;
using NetTopologySuite.IO.Esri;
using Nts = NetTopologySuite.Geometries;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriFieldType
    {
        esriFieldTypeSmallInteger = 0, esriFieldTypeInteger = 1, esriFieldTypeSingle = 2, esriFieldTypeDouble = 3,
        esriFieldTypeString = 4, esriFieldTypeDate = 5, esriFieldTypeOID = 6, esriFieldTypeGeometry = 7
    }

    public partial interface IField
    {
        string Name { get; }
        esriFieldType Type { get; }
        int Length { get; }
    }

    public partial interface IFields
    {
        int FieldCount { get; }
        IField Field(int index);
        int FindField(string name);
    }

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
    }

    public partial interface IFeatureClass
    {
        string AliasName { get; }
        esriGeometryType ShapeType { get; }
        string ShapeFieldName { get; }
        string OIDFieldName { get; }
        IFields Fields { get; }
        int FindField(string name);
    }

    public partial class FieldClass : IField
    {
        public string Name { get; set; }
        public esriFieldType Type { get; set; }
        public int Length { get; set; }
    }

    public partial class FieldsClass : IFields
    {
        internal readonly List<IField> Items = new List<IField>();
        public int FieldCount => Items.Count;
        public IField Field(int index) => Items[index];
        public int FindField(string name) =>
            Items.FindIndex(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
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
            FieldList.Items.Add(new FieldClass { Name = ShapeFieldName, Type = esriFieldType.esriFieldTypeGeometry });
        }

        public string Name { get; }
        public string AliasName => Name;
        public IWorkspace Workspace { get; }
        public esriGeometryType ShapeType { get; }
        public string ShapeFieldName => "Shape";
        public string OIDFieldName => "FID";
        public IFields Fields => FieldList;
        public int FindField(string name) => FieldList.FindField(name);

        /// <summary>Reads a shapefile (.shp with its .dbf) into a feature class.</summary>
        public static FeatureClass Open(string shpPath)
        {
            var features = Shapefile.ReadAllFeatures(shpPath);
            var dbfFields = Shapefile.OpenRead(shpPath);
            esriGeometryType type;
            List<(string name, esriFieldType t, int len)> fields;
            try
            {
                type = ShapeTypeOf(dbfFields.ShapeType.ToString());
                fields = dbfFields.Fields.Select(f => (f.Name, FieldTypeOf(f.FieldType.ToString(), f.NumericScale), f.Length)).ToList();
            }
            finally { dbfFields.Dispose(); }

            var fc = new FeatureClass(Path.GetFileNameWithoutExtension(shpPath), type,
                new ShapefileWorkspace(Path.GetDirectoryName(Path.GetFullPath(shpPath))));
            foreach (var f in fields)
                fc.FieldList.Items.Add(new FieldClass { Name = f.name, Type = f.t, Length = f.len });
            foreach (var nf in features)
            {
                var row = fc.NewFeature();
                row.Shape = GeometryConvert.FromNts(nf.Geometry);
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
        public IGeometry Shape
        {
            get => (IGeometry)Values[Owner.FindField(Owner.ShapeFieldName)];
            set => Values[Owner.FindField(Owner.ShapeFieldName)] = value;
        }
    }

    /// <summary>Converts between NetTopologySuite geometries and the stand-in's geometries.</summary>
    internal static class GeometryConvert
    {
        public static IGeometry FromNts(Nts.Geometry g)
        {
            if (g is Nts.Point p)
            {
                var pt = new PointClass();
                pt.PutCoords(p.X, p.Y);
                if (!double.IsNaN(p.Z)) pt.Z = p.Z;
                return pt;
            }
            return null;
        }
    }
}
