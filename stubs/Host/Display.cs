// Stand-in for the host's display library (ESRI.ArcGIS.Display): colours (an RGB value, red in
// the low byte as VB's RGB gives it) and the marker, line, fill and text symbols with their
// colour and size. Nothing is drawn here. Types are partial so that each part of the stand-in
// adds the members its callers use.
namespace ESRI.ArcGIS.Display
{
    public partial interface IColor
    {
        /// <summary>Red + 256 * green + 65536 * blue.</summary>
        int RGB { get; set; }
    }

    public partial interface IRgbColor : IColor
    {
        int Red { get; set; }
        int Green { get; set; }
        int Blue { get; set; }
    }

    public partial class RgbColorClass : IRgbColor
    {
        public int RGB { get; set; }
        public int Red { get => RGB & 0xFF; set => RGB = (RGB & ~0xFF) | (value & 0xFF); }
        public int Green { get => (RGB >> 8) & 0xFF; set => RGB = (RGB & ~0xFF00) | ((value & 0xFF) << 8); }
        public int Blue { get => (RGB >> 16) & 0xFF; set => RGB = (RGB & ~0xFF0000) | ((value & 0xFF) << 16); }
    }

    public partial class RgbColor : RgbColorClass { }

    public partial interface ISymbol { }

    public partial interface IMarkerSymbol : ISymbol
    {
        IColor Color { get; set; }
        double Size { get; set; }
    }

    public partial interface ILineSymbol : ISymbol
    {
        IColor Color { get; set; }
        double Width { get; set; }
    }

    public partial interface IFillSymbol : ISymbol
    {
        IColor Color { get; set; }
        ILineSymbol Outline { get; set; }
    }

    public partial interface ITextSymbol : ISymbol { }

    public partial class SimpleMarkerSymbolClass : IMarkerSymbol
    {
        public IColor Color { get; set; } = new RgbColorClass();
        public double Size { get; set; } = 8;
    }

    public partial class SimpleLineSymbolClass : ILineSymbol
    {
        public IColor Color { get; set; } = new RgbColorClass();
        public double Width { get; set; } = 1;
    }

    public partial class SimpleFillSymbolClass : IFillSymbol
    {
        public IColor Color { get; set; } = new RgbColorClass();
        public ILineSymbol Outline { get; set; } = new SimpleLineSymbolClass();
    }

    public partial class TextSymbolClass : ITextSymbol { }
}
