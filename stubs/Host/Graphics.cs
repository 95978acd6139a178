// Stand-in for the host's graphics (ESRI.ArcGIS.Carto): the graphic elements that a map and a page
// layout hold (line, polygon, marker, text and group elements, each with a name), their graphics
// containers with the element selection, the page layout, the document's default symbols
// (ESRI.ArcGIS.ArcMapUI) and the editor's current edit layer with the extension lookup by class id
// (ESRI.ArcGIS.Editor, ESRI.ArcGIS.Framework). Elements keep their geometry; their bounds are the
// geometry's envelope (nothing is drawn).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IElement
    {
        IGeometry Geometry { get; set; }
        void QueryBounds(IDisplay display, IEnvelope bounds);
    }

    public partial interface IElementProperties
    {
        string Name { get; set; }
    }

    public partial interface ILineElement { ILineSymbol Symbol { get; set; } }
    public partial interface IFillShapeElement { IFillSymbol Symbol { get; set; } }
    public partial interface IMarkerElement { IMarkerSymbol Symbol { get; set; } }

    public partial interface ITextElement
    {
        ITextSymbol Symbol { get; set; }
        string Text { get; set; }
    }

    public partial interface IGroupElement
    {
        int ElementCount { get; }
        IElement Element(int index);
        void AddElement(IElement element);
    }

    public partial interface IPolygonElement { }
    public partial interface IPictureElement { }
    public partial interface IEllipseElement { }
    public partial interface ICircleElement { }
    public partial interface IRectangleElement { }
    public partial interface IInkGraphic { }

    /// <summary>The graphic elements of a map or page layout, in the order they were added.</summary>
    public partial interface IGraphicsContainer
    {
        void AddElement(IElement element, int zorder);
        void DeleteElement(IElement element);
        void Reset();
        IElement Next();
    }

    public partial interface IGraphicsContainerSelect
    {
        int ElementSelectionCount { get; }
        IEnvelope SelectionBounds(IDisplay display);
        IElement SelectedElement(int index);
        void SelectElement(IElement element);
        void UnselectElement(IElement element);
        void UnselectAllElements();
    }

    public partial interface IPageLayout { }

    /// <summary>A graphic element: its geometry, name, and bounds (the geometry's envelope).</summary>
    public abstract class ElementBase : IElement, IElementProperties, IClone
    {
        public virtual IGeometry Geometry { get; set; }
        public string Name { get; set; } = "";

        public void QueryBounds(IDisplay display, IEnvelope bounds)
        {
            var env = Geometry?.Envelope;
            if (env != null && !env.IsEmpty) bounds.PutCoords(env.XMin, env.YMin, env.XMax, env.YMax);
        }

        public virtual IClone Clone() => (IClone)MemberwiseClone();
    }

    public partial class LineElementClass : ElementBase, ILineElement
    {
        public ILineSymbol Symbol { get; set; }
    }

    public partial class PolygonElementClass : ElementBase, IPolygonElement, IFillShapeElement
    {
        public IFillSymbol Symbol { get; set; }
    }

    public partial class MarkerElementClass : ElementBase, IMarkerElement
    {
        public IMarkerSymbol Symbol { get; set; }
    }

    public partial class TextElementClass : ElementBase, ITextElement
    {
        public ITextSymbol Symbol { get; set; }
        public string Text { get; set; }
    }

    /// <summary>A group of elements; its geometry is the envelope around theirs.</summary>
    public partial class GroupElementClass : ElementBase, IGroupElement
    {
        private List<IElement> _elements = new List<IElement>();

        public int ElementCount => _elements.Count;
        public IElement Element(int index) => _elements[index];
        public void AddElement(IElement element) => _elements.Add(element);

        public override IGeometry Geometry
        {
            get
            {
                var env = new EnvelopeClass();
                foreach (var e in _elements)
                {
                    var part = new EnvelopeClass();
                    e.QueryBounds(null, part);
                    if (!part.IsEmpty) env.Union(part);
                }
                return env;
            }
            set { }
        }

        public override IClone Clone()
        {
            var copy = (GroupElementClass)MemberwiseClone();
            copy._elements = _elements.Select(e => (IElement)((IClone)e).Clone()).ToList();
            return copy;
        }
    }

    /// <summary>
    /// The graphics container of a map or page layout, with its element selection. Next walks the
    /// elements as they were at Reset and skips those deleted meanwhile; a deleted element also
    /// leaves the selection.
    /// </summary>
    public abstract class GraphicsContainerBase : IGraphicsContainer, IGraphicsContainerSelect
    {
        private readonly List<IElement> _elements = new List<IElement>();
        private readonly List<IElement> _selected = new List<IElement>();
        private List<IElement> _walk = new List<IElement>();
        private int _next;

        public void AddElement(IElement element, int zorder) => _elements.Add(element);

        public void DeleteElement(IElement element)
        {
            _elements.Remove(element);
            _selected.Remove(element);
        }

        public void Reset()
        {
            _walk = new List<IElement>(_elements);
            _next = 0;
        }

        public IElement Next()
        {
            while (_next < _walk.Count)
            {
                var e = _walk[_next++];
                if (_elements.Contains(e)) return e;
            }
            return null;
        }

        public int ElementSelectionCount => _selected.Count;
        public IElement SelectedElement(int index) => _selected[index];

        public void SelectElement(IElement element)
        {
            if (_elements.Contains(element) && !_selected.Contains(element)) _selected.Add(element);
        }

        public void UnselectElement(IElement element) => _selected.Remove(element);
        public void UnselectAllElements() => _selected.Clear();

        public IEnvelope SelectionBounds(IDisplay display)
        {
            var env = new EnvelopeClass();
            foreach (var e in _selected)
            {
                var part = new EnvelopeClass();
                e.QueryBounds(display, part);
                if (!part.IsEmpty) env.Union(part);
            }
            return env;
        }
    }

    public partial interface IActiveView
    {
        IScreenDisplay ScreenDisplay { get; }
    }

    public partial class MapClass : GraphicsContainerBase
    {
        public IScreenDisplay ScreenDisplay { get; } = new ScreenDisplayClass();
    }

    /// <summary>The page layout: a view with a graphics container of its own.</summary>
    public partial class PageLayoutClass : GraphicsContainerBase, IPageLayout, IActiveView
    {
        public IScreenDisplay ScreenDisplay { get; } = new ScreenDisplayClass();
        public IEnvelope Extent { get; set; } = new EnvelopeClass();
        public void Refresh() { }
        public void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope) { }
    }
}

namespace ESRI.ArcGIS.Display
{
    public partial interface IDisplay { }
    public partial interface IScreenDisplay : IDisplay { }

    /// <summary>The screen a view draws on (nothing is drawn here).</summary>
    public partial class ScreenDisplayClass : IScreenDisplay { }
}

namespace ESRI.ArcGIS.ArcMapUI
{
    /// <summary>The symbols a document gives new graphics.</summary>
    public partial interface IBasicDocumentDefaultSymbols
    {
        IMarkerSymbol MarkerSymbol { get; set; }
        ILineSymbol LineSymbol { get; set; }
        IFillSymbol FillSymbol { get; set; }
    }

    public partial interface IMxDocument
    {
        IPageLayout PageLayout { get; }
    }

    public partial class MxDocumentClass : IBasicDocumentDefaultSymbols
    {
        public IPageLayout PageLayout { get; } = new PageLayoutClass();
        public IMarkerSymbol MarkerSymbol { get; set; } = new SimpleMarkerSymbolClass();
        public ILineSymbol LineSymbol { get; set; } = new SimpleLineSymbolClass();
        public IFillSymbol FillSymbol { get; set; } = new SimpleFillSymbolClass();
    }

    public partial class ApplicationClass
    {
        /// <summary>
        /// The extension whose class has the id (a CLSID in braces, or a ProgId) that the UID holds;
        /// Nothing if none has.
        /// </summary>
        public Framework.IExtension FindExtensionByCLSID(UID extensionCLSID)
        {
            var id = Convert.ToString(extensionCLSID.Value).Trim();
            return _extensions.Find(e =>
                Guid.TryParse(id, out var g) ? e.GetType().GUID == g
                : e.GetType().GetCustomAttributes(typeof(ProgIdAttribute), false)
                    .Cast<ProgIdAttribute>().Any(p => p.Value == id));
        }
    }
}

namespace ESRI.ArcGIS.Framework
{
    public partial interface IApplication
    {
        IExtension FindExtensionByCLSID(UID extensionCLSID);
    }
}

namespace ESRI.ArcGIS.Editor
{
    /// <summary>The layer that new features are created in.</summary>
    public partial interface IEditLayers
    {
        IFeatureLayer CurrentLayer { get; }
        void SetCurrentLayer(IFeatureLayer layer, int subtype);
    }

    [Guid("F8842F20-BB23-11D0-802B-0000F8037368"), ProgId("esriEditor.Editor")]
    public partial class EditorClass : IEditLayers
    {
        public IFeatureLayer CurrentLayer { get; private set; }
        public void SetCurrentLayer(IFeatureLayer layer, int subtype) => CurrentLayer = layer;
    }
}
