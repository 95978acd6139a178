// Stand-in for the host's system library (ESRI.ArcGIS.esriSystem): the array, the UID, the name,
// clone and cancel interfaces that the plug-in's geoprocessing parts use. Types are partial so that
// each part of the stand-in adds the members its callers use.
using System.Collections.Generic;

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IArray
    {
        int Count { get; }
        object Element(int index);
        void Add(object item);
    }

    /// <summary>An ordered list of objects.</summary>
    public partial class ArrayClass : IArray
    {
        internal readonly List<object> Items = new List<object>();
        public int Count => Items.Count;
        public object Element(int index) => Items[index];
        public void Add(object item) => Items.Add(item);
    }

    /// <summary>A class identifier, as text (a GUID in braces or a ProgId).</summary>
    public partial class UID
    {
        public object Value { get; set; }
    }

    public partial class UIDClass : UID { }

    /// <summary>A name object: a light reference to something that can be opened.</summary>
    public partial interface IName { }

    public partial interface IClone
    {
        IClone Clone();
    }

    public partial interface ITrackCancel { }
}
