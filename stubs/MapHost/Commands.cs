// The host program's part in running a toolbar command: create it by ProgId, hand it the
// application (whose map is Program.Map, whose editor edits only with --editing), then click it
// when it is enabled, or, for a toolbar control, show the window whose handle it gives.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.SystemUI;

namespace MapHost
{
    internal static partial class Program
    {
        static partial void RunCommand(Assembly plugin, string progId, ref int rc)
        {
            var type = plugin.GetTypes().FirstOrDefault(t => t.GetCustomAttribute<ProgIdAttribute>()?.Value == progId);
            if (type == null)
            {
                Console.Error.WriteLine("No command " + progId);
                return;
            }
            var command = (BaseCommand)Activator.CreateInstance(type);
            command.OnCreate(new ApplicationClass(Map, StartEditor()));
            rc = 0;
            if (command is IToolControl control)
            {
                var hWnd = control.hWnd;
                if (hWnd == 0)
                {
                    Console.WriteLine(progId + ": no window to show");
                    return;
                }
                Application.Run(Control.FromHandle(new IntPtr(hWnd)).FindForm());
            }
            else if (command.Enabled)
                command.OnClick();
            else
                Console.WriteLine(progId + ": disabled");
        }

        /// <summary>The editor: with --editing it edits the workspace of the map's first feature layer.</summary>
        private static IEditor StartEditor()
        {
            var editor = new EditorClass();
            if (!Editing) return editor;
            for (var i = 0; i < Map.LayerCount; i++)
            {
                if (Map.Layer(i) is IFeatureLayer fl && fl.FeatureClass is IDataset ds)
                {
                    editor.StartEditing(ds.Workspace);
                    Console.WriteLine("Editing: " + ds.Workspace.PathName);
                    return editor;
                }
            }
            Console.WriteLine("--editing: no feature layer to edit");
            return editor;
        }
    }
}
