// Stand-in for the host's TIN dataset (ESRI.ArcGIS.Geodatabase: the Tin class with ITin, ITinEdit
// and ITinAdvanced, and its nodes, triangles and edges). The host triangulates the points it is given;
// this stand-in keeps the triangles it is handed as they are. A TIN is stored as one text file at its
// full name: a line "TIN nodes triangles xmin ymin xmax ymax", then per node "x y z", then per
// triangle its three node indices, the types of its three edges and 1 when inside the data area.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriTinEdgeType { esriTinRegularEdge = 0, esriTinSoftEdge = 1, esriTinHardEdge = 2 }

    public interface ITin
    {
        IEnvelope Extent { get; }
        /// <summary>Opens the stored TIN of that name.</summary>
        void Init(string fullName);
    }

    public interface ITinEdit : ITin
    {
        void InitNew(IEnvelope extent);
        /// <summary>Adds a node; nodes are numbered from 1 in the order added.</summary>
        void AddPointZ(IPoint point, int tagValue);
        /// <summary>Adds the triangle n1, n2, n3 (node indices, counter-clockwise); gives its index.</summary>
        int AddTriangle(int n1, int n2, int n3, bool insideDataArea);
        /// <summary>Edge k (0 to 2) of triangle t, from its node k to node k+1, has the index 3 (t - 1) + k + 1.</summary>
        void SetEdgeType(int edgeIndex, esriTinEdgeType type);
        void SaveAs(string fullName, ref object overwrite);
    }

    public interface ITinAdvanced : ITin
    {
        int NodeCount { get; }
        int TriangleCount { get; }
        ITinNode GetNode(int index);
        ITinTriangle GetTriangle(int index);
    }

    public interface ITinNode
    {
        int Index { get; }
        double X { get; }
        double Y { get; }
        double Z { get; }
    }

    public interface ITinEdge
    {
        int Index { get; }
        esriTinEdgeType Type { get; }
    }

    public interface ITinTriangle
    {
        int Index { get; }
        bool IsInsideDataArea { get; }
        ITinNode get_Node(int i);
        ITinEdge get_Edge(int i);
    }

    public class TinClass : ITinEdit, ITinAdvanced
    {
        private class Node : ITinNode
        {
            public int Index { get; set; }
            public double X { get; set; }
            public double Y { get; set; }
            public double Z { get; set; }
        }

        private class Edge : ITinEdge
        {
            public int Index { get; set; }
            public esriTinEdgeType Type { get; set; }
        }

        private class Triangle : ITinTriangle
        {
            public TinClass Tin;
            public int[] Nodes;
            public int Index { get; set; }
            public bool IsInsideDataArea { get; set; }
            public ITinNode get_Node(int i) => Tin._nodes[Nodes[i] - 1];
            public ITinEdge get_Edge(int i) => Tin._edges[3 * (Index - 1) + i];
        }

        private readonly List<Node> _nodes = new List<Node>();
        private readonly List<Triangle> _triangles = new List<Triangle>();
        private readonly List<Edge> _edges = new List<Edge>();

        public IEnvelope Extent { get; private set; } = new EnvelopeClass();
        public int NodeCount => _nodes.Count;
        public int TriangleCount => _triangles.Count;
        public ITinNode GetNode(int index) => _nodes[index - 1];
        public ITinTriangle GetTriangle(int index) => _triangles[index - 1];

        public void InitNew(IEnvelope extent)
        {
            _nodes.Clear(); _triangles.Clear(); _edges.Clear();
            Extent = new EnvelopeClass();
            Extent.PutCoords(extent.XMin, extent.YMin, extent.XMax, extent.YMax);
        }

        public void AddPointZ(IPoint point, int tagValue) =>
            _nodes.Add(new Node { Index = _nodes.Count + 1, X = point.X, Y = point.Y, Z = point.Z });

        public int AddTriangle(int n1, int n2, int n3, bool insideDataArea)
        {
            if (new[] { n1, n2, n3 }.Any(n => n < 1 || n > _nodes.Count))
                throw new ArgumentOutOfRangeException(nameof(n1), "A triangle's node is not in the TIN");
            var t = new Triangle { Tin = this, Nodes = new[] { n1, n2, n3 }, Index = _triangles.Count + 1, IsInsideDataArea = insideDataArea };
            _triangles.Add(t);
            for (int k = 0; k < 3; k++) _edges.Add(new Edge { Index = _edges.Count + 1 });
            return t.Index;
        }

        public void SetEdgeType(int edgeIndex, esriTinEdgeType type) => _edges[edgeIndex - 1].Type = type;

        public void SaveAs(string fullName, ref object overwrite)
        {
            if (File.Exists(fullName) && !Convert.ToBoolean(overwrite))
                throw new IOException("The TIN " + fullName + " exists already");
            var c = CultureInfo.InvariantCulture;
            using (var w = new StreamWriter(fullName))
            {
                w.WriteLine(string.Format(c, "TIN {0} {1} {2:R} {3:R} {4:R} {5:R}", _nodes.Count, _triangles.Count,
                    Extent.XMin, Extent.YMin, Extent.XMax, Extent.YMax));
                foreach (var n in _nodes) w.WriteLine(string.Format(c, "{0:R} {1:R} {2:R}", n.X, n.Y, n.Z));
                foreach (var t in _triangles)
                    w.WriteLine(string.Join(" ", t.Nodes.Concat(Enumerable.Range(0, 3).Select(k => (int)_edges[3 * (t.Index - 1) + k].Type))
                        .Concat(new[] { t.IsInsideDataArea ? 1 : 0 })));
            }
        }

        public void Init(string fullName)
        {
            var c = CultureInfo.InvariantCulture;
            using (var r = new StreamReader(fullName))
            {
                string[] head = r.ReadLine().Split(' ');
                if (head[0] != "TIN") throw new InvalidDataException(fullName + " is not a TIN");
                var ext = new EnvelopeClass();
                ext.PutCoords(double.Parse(head[3], c), double.Parse(head[4], c), double.Parse(head[5], c), double.Parse(head[6], c));
                InitNew(ext);
                for (int i = 0, n = int.Parse(head[1], c); i < n; i++)
                {
                    double[] v = r.ReadLine().Split(' ').Select(s => double.Parse(s, c)).ToArray();
                    _nodes.Add(new Node { Index = i + 1, X = v[0], Y = v[1], Z = v[2] });
                }
                for (int i = 0, n = int.Parse(head[2], c); i < n; i++)
                {
                    int[] v = r.ReadLine().Split(' ').Select(s => int.Parse(s, c)).ToArray();
                    int t = AddTriangle(v[0], v[1], v[2], v[6] != 0);
                    for (int k = 0; k < 3; k++) SetEdgeType(3 * (t - 1) + k + 1, (esriTinEdgeType)v[3 + k]);
                }
            }
        }
    }
}
