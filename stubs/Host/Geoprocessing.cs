// Stand-in for the host's geoprocessing framework (ESRI.ArcGIS.Geoprocessing, with the GP value,
// message and name types of ESRI.ArcGIS.Geodatabase and the factory category of
// ESRI.ArcGIS.ADF.CATIDs): tools and their factory, parameters with their data types, values and
// domains, messages, and the utilities that validate parameters and decode a feature-layer value to
// the feature class of a layer in the host's map. Types are partial so that each part of the
// stand-in adds the members its callers use.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriGPMessageType
    {
        esriGPMessageTypeInformative = 0, esriGPMessageTypeWarning = 50, esriGPMessageTypeError = 100,
        esriGPMessageTypeEmpty = 101
    }

    /// <summary>A parameter's value; the text form is what a user or a script types.</summary>
    public partial interface IGPValue
    {
        bool IsEmpty();
        string GetAsText();
        IGPMessage SetAsText(string text);
    }

    /// <summary>A value that stands for another (a model variable); UnpackGPValue gives the value.</summary>
    public partial interface IGPVariable { }

    public partial interface IGPDataType { }

    public partial interface IGPDomain { }

    public partial interface IGPCodedValueDomain : IGPDomain
    {
        void AddStringCode(string value, string name);
    }

    /// <summary>A table's description (schema) as a parameter value carries it.</summary>
    public partial interface IDETable
    {
        IFields Fields { get; set; }
    }

    public partial class DETableClass : IDETable
    {
        public IFields Fields { get; set; }
    }

    /// <summary>The data type of a field parameter; its value is a Field.</summary>
    public partial class FieldTypeClass : IGPDataType { }

    public partial interface IGPMessage
    {
        esriGPMessageType Type { get; }
        int ErrorCode { get; }
        string Description { get; }
    }

    public partial interface IGPMessages
    {
        int Count { get; }
        IGPMessage GetMessage(int index);
        void AddError(int errorCode, string text);
        void AddWarning(string text);
        void AddMessage(string text);
    }

    public partial class GPMessageClass : IGPMessage
    {
        public esriGPMessageType Type { get; set; }
        public int ErrorCode { get; set; }
        public string Description { get; set; }
    }

    public partial class GPMessagesClass : IGPMessages
    {
        internal readonly List<GPMessageClass> Items = new List<GPMessageClass>();
        public int Count => Items.Count;
        public IGPMessage GetMessage(int index) => Items[index];
        public void AddError(int errorCode, string text) => Add(esriGPMessageType.esriGPMessageTypeError, errorCode, text);
        public void AddWarning(string text) => Add(esriGPMessageType.esriGPMessageTypeWarning, 0, text);
        public void AddMessage(string text) => Add(esriGPMessageType.esriGPMessageTypeInformative, 0, text);
        internal void Add(esriGPMessageType type, int code, string text) =>
            Items.Add(new GPMessageClass { Type = type, ErrorCode = code, Description = text });
    }

    /// <summary>A tool's name in a toolbox: the name its factory creates it by.</summary>
    public partial interface IGPName
    {
        string Name { get; set; }
        string DisplayName { get; set; }
        string Category { get; set; }
        string Description { get; set; }
        ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory Factory { get; set; }
    }

    public partial interface IEnumGPName
    {
        void Reset();
        IGPName Next();
    }

    public partial interface IEnumGPEnvironment { }
}

namespace ESRI.ArcGIS.Geoprocessing
{
    public enum esriGPParameterDirection { esriGPParameterDirectionInput = 1, esriGPParameterDirectionOutput = 2 }

    public enum esriGPParameterType
    {
        esriGPParameterTypeRequired = 0, esriGPParameterTypeOptional = 1, esriGPParameterTypeDerived = 2
    }

    public partial interface IGPEnvironmentManager { }

    public partial interface IGPFunction
    {
        string Name { get; }
        string DisplayName { get; }
        IName FullName { get; }
        int HelpContext { get; }
        string HelpFile { get; }
        string MetadataFile { get; }
        UID DialogCLSID { get; }
        IArray ParameterInfo { get; }
        object GetRenderer(IGPParameter param);
        bool IsLicensed();
        IGPMessages Validate(IArray paramvalues, bool updateValues, IGPEnvironmentManager envMgr);
        void Execute(IArray paramvalues, ITrackCancel trackcancel, IGPEnvironmentManager envMgr, IGPMessages message);
    }

    public partial interface IGPFunctionFactory
    {
        string Alias { get; }
        UID CLSID { get; }
        string Name { get; }
        IGPFunction GetFunction(string name);
        IEnumGPEnvironment GetFunctionEnvironments();
        IGPName GetFunctionName(string name);
        IEnumGPName GetFunctionNames();
    }

    /// <summary>The name object of a function tool; its factory creates the tool by Name.</summary>
    public partial class GPFunctionNameClass : IGPName, IName
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string Category { get; set; }
        public string Description { get; set; }
        public IGPFunctionFactory Factory { get; set; }
    }

    /// <summary>The list of a factory's tool names: filled as an array, read as an enumeration.</summary>
    public partial class EnumGPNameClass : ArrayClass, IEnumGPName
    {
        private int _next;
        public void Reset() => _next = 0;
        public IGPName Next() => _next < Count ? (IGPName)Element(_next++) : null;
    }

    public partial interface IGPParameter
    {
        string Name { get; }
        string DisplayName { get; }
        IGPValue Value { get; }
        IGPDataType DataType { get; }
        IGPDomain Domain { get; }
        esriGPParameterDirection Direction { get; }
        esriGPParameterType ParameterType { get; }
        bool Enabled { get; }
    }

    public partial interface IGPParameterEdit
    {
        string Name { get; set; }
        string DisplayName { get; set; }
        IGPValue Value { get; set; }
        IGPDataType DataType { get; set; }
        IGPDomain Domain { get; set; }
        esriGPParameterDirection Direction { get; set; }
        esriGPParameterType ParameterType { get; set; }
        bool Enabled { get; set; }
        UID ControlCLSID { get; set; }
        void AddDependency(string name);
    }

    public partial interface IGPParameterEdit2 : IGPParameterEdit { }

    public partial class GPParameterClass : IGPParameter, IGPParameterEdit2
    {
        internal readonly List<string> Dependencies = new List<string>();
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public IGPValue Value { get; set; }
        public IGPDataType DataType { get; set; }
        public IGPDomain Domain { get; set; }
        public esriGPParameterDirection Direction { get; set; }
        public esriGPParameterType ParameterType { get; set; }
        public bool Enabled { get; set; }
        public UID ControlCLSID { get; set; }
        public void AddDependency(string name) => Dependencies.Add(name);
    }

    public partial class GPFeatureLayerTypeClass : IGPDataType { }

    public partial class GPStringTypeClass : IGPDataType { }

    /// <summary>A text value.</summary>
    public partial class GPString : IGPValue
    {
        public string Value { get; set; } = "";
        public bool IsEmpty() => string.IsNullOrEmpty(Value);
        public string GetAsText() => Value;
        public IGPMessage SetAsText(string text) { Value = text ?? ""; return null; }
    }

    /// <summary>
    /// A feature-layer value: the name of a layer in the host's map. Its data element (the table's
    /// schema, for Validate's preview of the output) is a copy of the layer's fields, made when
    /// first asked for.
    /// </summary>
    public partial class GPFeatureLayer : IGPValue, IClone
    {
        internal string Text = "";
        internal IDETable DataElement;
        public bool IsEmpty() => string.IsNullOrEmpty(Text);
        public string GetAsText() => Text;
        public IGPMessage SetAsText(string text) { Text = text ?? ""; DataElement = null; return null; }
        public IClone Clone() => new GPFeatureLayer { Text = Text, DataElement = DataElement == null ? null : new DETableClass { Fields = ((FieldsClass)DataElement.Fields).Copy() } };
    }

    public partial interface IGPFieldDomain : IGPDomain
    {
        void AddType(esriFieldType type);
    }

    public partial class GPFieldDomainClass : IGPFieldDomain
    {
        internal readonly List<esriFieldType> Types = new List<esriFieldType>();
        public void AddType(esriFieldType type) => Types.Add(type);
    }

    public partial class GPCodedValueDomainClass : IGPCodedValueDomain
    {
        internal readonly List<string> Codes = new List<string>();
        public void AddStringCode(string value, string name) => Codes.Add(value);
    }

    /// <summary>
    /// The framework's helpers for tools. The host hands it its map (HostMap); a feature-layer value
    /// names one of that map's layers.
    /// </summary>
    public partial class GPUtilities
    {
        /// <summary>The host's map, whose layers feature-layer values name (set by the host).</summary>
        public static IMap HostMap { get; set; }

        public IGPValue UnpackGPValue(object value) => value is IGPParameter p ? p.Value : (IGPValue)value;

        /// <summary>True when the value names a layer of the host's map, or a file or folder that exists.</summary>
        public bool Exists(IGPValue value) =>
            FindLayer(value.GetAsText()) != null || File.Exists(value.GetAsText()) || Directory.Exists(value.GetAsText());

        /// <summary>Gives the feature class of the map layer that the value names (Nothing if none).</summary>
        public void DecodeFeatureLayer(IGPValue value, out IFeatureClass featureClass, out IQueryFilter queryFilter)
        {
            featureClass = FindLayer(UnpackGPValue(value).GetAsText())?.FeatureClass;
            queryFilter = null;
        }

        public IDETable DecodeDETable(IGPValue value)
        {
            var layer = (GPFeatureLayer)UnpackGPValue(value);
            if (layer.DataElement == null)
            {
                DecodeFeatureLayer(layer, out var fc, out _);
                layer.DataElement = new DETableClass { Fields = ((FieldsClass)fc.Fields).Copy() };
            }
            return layer.DataElement;
        }

        public void PackGPValue(IGPValue value, IGPParameter param) => ((IGPParameterEdit)param).Value = value;

        /// <summary>
        /// Checks each value against its parameter: a required input must have a value, an input
        /// layer must be in the map (when checkExistence), a coded value must be one of its codes.
        /// Gives one message per parameter, empty where nothing is wrong.
        /// </summary>
        public IGPMessages InternalValidate(IArray parameters, IArray values, bool updateValues, bool checkExistence, IGPEnvironmentManager envMgr)
        {
            var messages = new GPMessagesClass();
            for (var i = 0; i < parameters.Count; i++)
            {
                var param = (IGPParameter)parameters.Element(i);
                var value = UnpackGPValue(values.Element(i));
                var input = param.Direction == esriGPParameterDirection.esriGPParameterDirectionInput;
                if (param.ParameterType == esriGPParameterType.esriGPParameterTypeRequired && input && (value == null || value.IsEmpty()))
                    messages.AddError(735, param.DisplayName + ": Value is required");
                else if (checkExistence && input && value is GPFeatureLayer && !value.IsEmpty() && !Exists(value))
                    messages.AddError(732, param.DisplayName + ": Dataset " + value.GetAsText() + " does not exist");
                else if (param.Domain is GPCodedValueDomainClass coded && value != null && !value.IsEmpty() && !coded.Codes.Contains(value.GetAsText()))
                    messages.AddError(800, param.DisplayName + ": The value is not a member of " + string.Join(" | ", coded.Codes.Where(c => c != "")));
                else
                    messages.Add(esriGPMessageType.esriGPMessageTypeEmpty, 0, "");
            }
            return messages;
        }

        private static IFeatureLayer FindLayer(string name)
        {
            for (var i = 0; HostMap != null && i < HostMap.LayerCount; i++)
                if (HostMap.Layer(i) is IFeatureLayer layer && string.Equals(layer.Name, name, StringComparison.OrdinalIgnoreCase))
                    return layer;
            return null;
        }
    }

    public partial class GPUtilitiesClass : GPUtilities { }
}

namespace ESRI.ArcGIS.ADF.CATIDs
{
    /// <summary>The component category of geoprocessing function factories, where COM registration puts them.</summary>
    public partial class GPFunctionFactories
    {
        public static void Register(string regKey) =>
            throw new PlatformNotSupportedException("COM registration is not run here: " + regKey);

        public static void Unregister(string regKey) =>
            throw new PlatformNotSupportedException("COM registration is not run here: " + regKey);
    }
}
