// Stand-in for the host program (the desktop GIS that loads this plug-in). It does the host's part
// and no more: loads the plug-in assembly, puts the shapefiles named on its command line into its
// map as layers, then lists what the plug-in offers, runs one command (Commands.cs) or runs one
// geoprocessing tool (Tools.cs).
//
//   MapHost.exe [--plugin SelleNex.dll] [--layer file.shp]... list
//   MapHost.exe [--layer file.shp]... [--editing] command <ProgId>
//   MapHost.exe [--layer file.shp]... tool <name> [value]...
// With --unattended (a run with nobody at the screen, as under xvfb-run) every dialog the plug-in
// opens is printed and closed instead of waiting for a click.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;

namespace MapHost
{
    internal static partial class Program
    {
        /// <summary>The host's map, with the layers named on the command line.</summary>
        internal static readonly MapClass Map = new MapClass();
        /// <summary>True when the command line asks for an edit session (--editing).</summary>
        internal static bool Editing;

        [STAThread]
        private static int Main(string[] args)
        {
            var plugin = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SelleNex.dll");
            var rest = new List<string>();
            for (var i = 0; i < args.Length; i++)
            {
                if (args[i] == "--plugin" && i + 1 < args.Length) plugin = args[++i];
                else if (args[i] == "--layer" && i + 1 < args.Length) AddLayer(args[++i]);
                else if (args[i] == "--editing") Editing = true;
                else if (args[i] == "--unattended") Application.Idle += CloseDialogs;
                else rest.Add(args[i]);
            }
            if (rest.Count == 0) rest.Add("list");

            var assembly = Assembly.LoadFrom(plugin);
            var rc = 2;
            switch (rest[0])
            {
                case "list":
                    Console.WriteLine("Commands:");
                    foreach (var t in assembly.GetTypes().Where(t => t.IsClass && !t.IsAbstract))
                    {
                        var progId = t.GetCustomAttribute<ProgIdAttribute>();
                        if (progId != null) Console.WriteLine("  " + progId.Value);
                    }
                    Console.WriteLine("Tools:");
                    ListTools(assembly);
                    rc = 0;
                    break;
                case "command" when rest.Count > 1:
                    RunCommand(assembly, rest[1], ref rc);
                    break;
                case "tool" when rest.Count > 1:
                    RunTool(assembly, rest[1], rest.Skip(2).ToList(), ref rc);
                    break;
                default:
                    Console.Error.WriteLine("usage: MapHost [--plugin dll] [--layer file.shp]... [--editing] [--unattended] list | command <ProgId> | tool <name> [value]...");
                    break;
            }
            return rc;
        }

        private static void AddLayer(string shpPath)
        {
            var fc = FeatureClass.Open(shpPath);
            Map.AddLayer(new FeatureLayerClass { Name = fc.AliasName, FeatureClass = fc });
            Console.WriteLine("Layer: " + fc.AliasName);
        }

        /// <summary>Prints and closes each dialog that is open (for --unattended).</summary>
        private static void CloseDialogs(object sender, EventArgs e)
        {
            foreach (var form in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
            {
                // A message box paints its text itself and keeps it in a field of its own.
                var texts = form.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic)
                    .Where(f => f.FieldType == typeof(string)).Select(f => (string)f.GetValue(form))
                    .Concat(form.Controls.Cast<Control>().Select(c => c.Text))
                    .Where(t => !string.IsNullOrEmpty(t));
                Console.WriteLine("Dialog: " + string.Join(" | ", new[] { form.Text }.Concat(texts)));
                form.Close();
            }
        }

        /// <summary>Lists the plug-in's geoprocessing tools (Tools.cs).</summary>
        static partial void ListTools(Assembly plugin);
        /// <summary>Creates a command by ProgId and runs it (Commands.cs); sets rc.</summary>
        static partial void RunCommand(Assembly plugin, string progId, ref int rc);
        /// <summary>Runs a geoprocessing tool by name (Tools.cs); sets rc.</summary>
        static partial void RunTool(Assembly plugin, string name, List<string> values, ref int rc);
    }
}
