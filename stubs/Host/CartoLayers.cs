// Stand-in for the host's layer drawing and selection (ESRI.ArcGIS.Carto, with the table parts of
// ESRI.ArcGIS.Geodatabase): a feature layer's renderer (a simple renderer with the plain symbol of
// its shape type until the host sets another; the unique-value and class-break renderers are the
// host's and are handed in), its definition query, its selection (selecting by a spatial filter
// picks the features whose extent meets the filter's), and sorting a table or a selection by a
// field.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public enum esriSelectionResultEnum
    {
        esriSelectionResultNew = 0, esriSelectionResultAdd = 1, esriSelectionResultSubtract = 2,
        esriSelectionResultAnd = 3, esriSelectionResultXOR = 4
    }

    public partial interface IFeatureRenderer { }
    public partial interface ILegendInfo { }

    public partial interface ISimpleRenderer
    {
        ISymbol Symbol { get; set; }
    }

    public partial interface IUniqueValueRenderer
    {
        int FieldCount { get; }
        string Field(int index);
        string DefaultLabel { get; }
        ISymbol DefaultSymbol { get; }
        int ValueCount { get; }
        string Value(int index);
        ISymbol Symbol(string value);
    }

    public partial interface IClassBreaksRenderer
    {
        string Field { get; }
        string NormField { get; }
        double MinimumBreak { get; }
        bool SortClassesAscending { get; }
        int BreakCount { get; }
        double Break(int index);
        string Label(int index);
        ISymbol Symbol(int index);
    }

    /// <summary>Draws every feature with one symbol.</summary>
    public partial class SimpleRendererClass : IFeatureRenderer, ISimpleRenderer, ILegendInfo
    {
        public ISymbol Symbol { get; set; }
    }

    public partial interface IGeoFeatureLayer
    {
        IFeatureRenderer Renderer { get; set; }
    }

    public partial interface IFeatureLayerDefinition
    {
        string DefinitionExpression { get; set; }
    }

    public partial interface IFeatureSelection
    {
        ISelectionSet SelectionSet { get; set; }
        void SelectFeatures(IQueryFilter filter, esriSelectionResultEnum method, bool justOne);
        void SelectionChanged();
    }

    public partial class FeatureLayerClass : IGeoFeatureLayer, IFeatureLayerDefinition, IFeatureSelection
    {
        private IFeatureRenderer _renderer;
        private ISelectionSet _selection;

        /// <summary>The layer's renderer: until set, a simple one with the plain symbol of the shape type.</summary>
        public IFeatureRenderer Renderer
        {
            get
            {
                if (_renderer == null && FeatureClass != null)
                    _renderer = new SimpleRendererClass { Symbol = PlainSymbol(FeatureClass.ShapeType) };
                return _renderer;
            }
            set => _renderer = value;
        }

        public string DefinitionExpression { get; set; } = "";

        public ISelectionSet SelectionSet
        {
            get => _selection ?? (_selection = new SelectionSetClass((FeatureClass)FeatureClass, Enumerable.Empty<Feature>()));
            set => _selection = value;
        }

        /// <summary>Selects the features the filter takes (see <see cref="SelectionSetClass.Filter"/>).</summary>
        public void SelectFeatures(IQueryFilter filter, esriSelectionResultEnum method, bool justOne)
        {
            var fc = (FeatureClass)FeatureClass;
            var found = SelectionSetClass.Filter(fc.Rows, filter).Take(justOne ? 1 : int.MaxValue);
            var old = ((SelectionSetClass)SelectionSet).Rows;
            switch (method)
            {
                case esriSelectionResultEnum.esriSelectionResultAdd: found = old.Union(found); break;
                case esriSelectionResultEnum.esriSelectionResultSubtract: found = old.Except(found); break;
                case esriSelectionResultEnum.esriSelectionResultAnd: found = old.Intersect(found); break;
                case esriSelectionResultEnum.esriSelectionResultXOR: found = old.Except(found).Union(found.Except(old)); break;
            }
            _selection = new SelectionSetClass(fc, found);
        }

        /// <summary>
        /// This stub's body is empty, so no event is raised and nothing is redrawn, whereas
        /// ArcObjects fires the layer's selection-changed event from this call.
        /// </summary>
        public void SelectionChanged() { }

        private static ISymbol PlainSymbol(esriGeometryType type)
        {
            var color = new RgbColorClass { RGB = 0x808080 };
            switch (type)
            {
                case esriGeometryType.esriGeometryPoint:
                case esriGeometryType.esriGeometryMultipoint:
                    return new SimpleMarkerSymbolClass { Color = color, Size = 8 };
                case esriGeometryType.esriGeometryPolyline:
                    return new SimpleLineSymbolClass { Color = color, Width = 1 };
                default:
                    return new SimpleFillSymbolClass { Color = color, Outline = new SimpleLineSymbolClass { Color = new RgbColorClass(), Width = 1 } };
            }
        }
    }
}

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriSpatialRelEnum
    {
        esriSpatialRelUndefined = 0, esriSpatialRelIntersects = 1, esriSpatialRelEnvelopeIntersects = 2
    }

    /// <summary>A query filter that also filters by a geometry (here: by its extent).</summary>
    public partial interface ISpatialFilter : IQueryFilter
    {
        IGeometry Geometry { get; set; }
        esriSpatialRelEnum SpatialRel { get; set; }
    }

    public partial class SpatialFilterClass : QueryFilterClass, ISpatialFilter
    {
        public IGeometry Geometry { get; set; }
        public esriSpatialRelEnum SpatialRel { get; set; }
    }

    public partial class SpatialFilter : SpatialFilterClass { }

    public partial interface ICursor { }
    public partial interface ITable { }
    public partial class FeatureClass : ITable { }

    public partial interface ISelectionSet
    {
        int Count { get; }
        void Search(IQueryFilter filter, bool recycling, out ICursor cursor);
    }

    /// <summary>The selected features of one feature class.</summary>
    public partial class SelectionSetClass : ISelectionSet
    {
        internal readonly FeatureClass Owner;
        internal readonly List<Feature> Rows;

        internal SelectionSetClass(FeatureClass owner, IEnumerable<Feature> rows)
        {
            Owner = owner;
            Rows = rows.OrderBy(r => r.OID).ToList();
        }

        public int Count => Rows.Count;
        public void Search(IQueryFilter filter, bool recycling, out ICursor cursor) => cursor = new RowListCursor(Filter(Rows, filter));

        /// <summary>
        /// The rows a filter takes (its where clause as the feature class takes it); a spatial
        /// filter takes the rows whose shape's extent meets the filter geometry's extent.
        /// </summary>
        internal static IEnumerable<Feature> Filter(IEnumerable<Feature> rows, IQueryFilter filter)
        {
            rows = rows.Where(r => QueryFilterClass.Passes(filter, r));
            // This stub ignores SpatialRel and tests every spatial filter by extents alone,
            // whereas ArcObjects tests esriSpatialRelIntersects against the shapes themselves. A
            // feature whose extent meets the filter geometry's extent, but whose outline does not
            // touch that geometry, is taken here and would not be taken by the host.
            if (!(filter is ISpatialFilter s) || s.Geometry == null) return rows.ToList();
            var e = s.Geometry.Envelope;
            return rows.Where(r => r.Shape != null && !r.Shape.IsEmpty && Meets(r.Shape.Envelope, e)).ToList();
        }

        private static bool Meets(IEnvelope a, IEnvelope b) =>
            a.XMin <= b.XMax && b.XMin <= a.XMax && a.YMin <= b.YMax && b.YMin <= a.YMax;
    }

    /// <summary>A cursor over given rows, as a table cursor and as a feature cursor.</summary>
    public partial class RowListCursor : ICursor, IFeatureCursor
    {
        private readonly List<Feature> _rows;
        private int _next;
        internal RowListCursor(IEnumerable<Feature> rows) { _rows = rows.ToList(); }
        public IFeature NextFeature() => _next < _rows.Count ? _rows[_next++] : null;
        public void UpdateFeature(IFeature feature) => throw new NotSupportedException("A sorted or selected cursor does not update");
        public object InsertFeature(IFeatureBuffer buffer) => throw new NotSupportedException("A sorted or selected cursor does not insert");
        public void Flush() { }
    }

    public partial interface ITableSort
    {
        ITable Table { get; set; }
        ISelectionSet SelectionSet { get; set; }
        IQueryFilter QueryFilter { get; set; }
        string Fields { get; set; }
        [IndexerName("Ascending")] bool this[string field] { get; set; }
        void Sort(ITrackCancel trackCancel);
        ICursor Rows { get; }
    }

    /// <summary>Sorts a table's rows, or a selection's, by its fields (in order, each up or down).</summary>
    public partial class TableSortClass : ITableSort
    {
        private readonly Dictionary<string, bool> _ascending = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        private List<Feature> _sorted;

        public ITable Table { get; set; }
        public ISelectionSet SelectionSet { get; set; }
        public IQueryFilter QueryFilter { get; set; }
        public string Fields { get; set; }

        [IndexerName("Ascending")]
        public bool this[string field]
        {
            get => !_ascending.TryGetValue(field, out var up) || up;
            set => _ascending[field] = value;
        }

        /// <summary>
        /// This stub ignores the trackCancel argument, so a sort always runs to its end. In
        /// ArcObjects, that argument can stop the sort part way.
        /// </summary>
        public void Sort(ITrackCancel trackCancel)
        {
            var set = SelectionSet as SelectionSetClass;
            var fc = set?.Owner ?? (FeatureClass)Table;
            IOrderedEnumerable<Feature> rows = null;
            foreach (var name in Fields.Split(',').Select(n => n.Trim()))
            {
                var index = fc.FindField(name);
                if (index < 0) throw new ArgumentException("No field named " + name);
                Func<Feature, object> key = r => r.Values[index] is DBNull ? null : r.Values[index];
                var source = SelectionSetClass.Filter(set?.Rows ?? fc.Rows, QueryFilter);
                rows = rows == null
                    ? (this[name] ? source.OrderBy(key) : source.OrderByDescending(key))
                    : (this[name] ? rows.ThenBy(key) : rows.ThenByDescending(key));
            }
            _sorted = rows.ToList();
        }

        public ICursor Rows => new RowListCursor(_sorted);
    }

    public partial class TableSort : TableSortClass { }
}
