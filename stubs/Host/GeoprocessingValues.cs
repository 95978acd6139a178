// Stand-in for more of the host's geoprocessing framework (ESRI.ArcGIS.Geoprocessing, with the GP
// value and message types of ESRI.ArcGIS.Geodatabase and the file type of
// ESRI.ArcGIS.DataSourcesFile): the data types and values of whole numbers, doubles, booleans and
// files, the numeric domain, messages replaced by position, the overwrite setting, deleting a
// dataset, and the names the tools create these by (without "Class").
using System;
using System.Globalization;
using System.IO;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IGPBoolean
    {
        bool Value { get; set; }
    }

    public partial interface IGPMessages
    {
        /// <summary>Makes the message at the index an error with this code and text.</summary>
        void ReplaceError(int index, int errorCode, string text);
        void ReplaceWarning(int index, string text);
    }

    public partial class GPMessagesClass
    {
        public void ReplaceError(int index, int errorCode, string text) =>
            Items[index] = new GPMessageClass { Type = esriGPMessageType.esriGPMessageTypeError, ErrorCode = errorCode, Description = text };

        public void ReplaceWarning(int index, string text) =>
            Items[index] = new GPMessageClass { Type = esriGPMessageType.esriGPMessageTypeWarning, Description = text };
    }

    public partial class GPMessages : GPMessagesClass { }

    public partial class FieldType : FieldTypeClass { }
}

namespace ESRI.ArcGIS.Geoprocessing
{
    /// <summary>A tool that can run in the background of the host.</summary>
    public partial interface IGPToolBackground
    {
        bool CanRunInBackground { get; set; }
    }

    /// <summary>The environment's settings a tool reads: whether outputs may be overwritten.</summary>
    public partial interface IGeoProcessorSettings
    {
        bool OverwriteOutput { get; set; }
    }

    public partial interface IGPNumericDomain
    {
        bool AllowEmpty { get; set; }
        double LowLimit { get; set; }
        bool LowLimitInclusive { get; set; }
        void SetHighLimit(bool inclusive, double limit);
    }

    /// <summary>A range of numbers a value must lie in.</summary>
    public partial class GPNumericDomain : IGPNumericDomain, IGPDomain
    {
        public bool AllowEmpty { get; set; }
        public double LowLimit { get; set; } = double.MinValue;
        public bool LowLimitInclusive { get; set; }
        public double HighLimit { get; private set; } = double.MaxValue;
        public bool HighLimitInclusive { get; private set; }
        public void SetHighLimit(bool inclusive, double limit) { HighLimitInclusive = inclusive; HighLimit = limit; }
    }

    public partial class GPFeatureLayerType : GPFeatureLayerTypeClass { }
    public partial class GPStringType : GPStringTypeClass { }
    public partial class GPLongType : IGPDataType { }
    public partial class GPDoubleType : IGPDataType { }
    public partial class GPBooleanType : IGPDataType { }
    public partial class GPFieldDomain : GPFieldDomainClass { }
    public partial class GPCodedValueDomain : GPCodedValueDomainClass { }

    /// <summary>A number value; empty until one is set. Its text is the number in the invariant culture.</summary>
    public abstract partial class GPNumber : IGPValue
    {
        protected double? Number;
        protected abstract double Parse(string text);
        public bool IsEmpty() => Number == null;
        public string GetAsText() => Number?.ToString(CultureInfo.InvariantCulture) ?? "";
        public IGPMessage SetAsText(string text)
        {
            Number = string.IsNullOrEmpty(text) ? (double?)null : Parse(text);
            return null;
        }
    }

    public partial class GPLong : GPNumber
    {
        protected override double Parse(string text) => int.Parse(text, CultureInfo.InvariantCulture);
        public int Value { get => (int)(Number ?? 0); set => Number = value; }
    }

    public partial class GPDouble : GPNumber
    {
        protected override double Parse(string text) => double.Parse(text, CultureInfo.InvariantCulture);
        public double Value { get => Number ?? 0; set => Number = value; }
    }

    /// <summary>A true/false value (False until set); its text is "true" or "false".</summary>
    public partial class GPBoolean : IGPValue, IGPBoolean
    {
        public bool Value { get; set; }
        public bool IsEmpty() => false;
        public string GetAsText() => Value ? "true" : "false";
        public IGPMessage SetAsText(string text) { Value = bool.Parse(text); return null; }
    }

    public partial class GPUtilities
    {
        /// <summary>Deletes the file the value names.</summary>
        public void Delete(IGPValue value) => File.Delete(UnpackGPValue(value).GetAsText());
    }
}

namespace ESRI.ArcGIS.DataSourcesFile
{
    public partial class DEFileType : IGPDataType { }

    /// <summary>A file as a parameter value: its text is the file's path.</summary>
    public partial class DEFile : IGPValue
    {
        private string _path = "";
        public bool IsEmpty() => string.IsNullOrEmpty(_path);
        public string GetAsText() => _path;
        public IGPMessage SetAsText(string text) { _path = text ?? ""; return null; }
    }
}

namespace ESRI.ArcGIS.esriSystem
{
    public partial class Array : ArrayClass { }
}
