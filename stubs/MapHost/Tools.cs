// Stand-in for the host's geoprocessing part: finds the plug-in's tool factory, lists its tools,
// and runs one tool by name as the host does: GetFunction, ParameterInfo, the values from the
// command line (in order, for the parameters that are not derived), Validate, and Execute only
// when the tool is licensed and valid; it prints the messages.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geoprocessing;

namespace MapHost
{
    internal static partial class Program
    {
        private static IEnumerable<IGPFunctionFactory> Factories(Assembly plugin) =>
            plugin.GetTypes()
                .Where(t => t.IsClass && !t.IsAbstract && typeof(IGPFunctionFactory).IsAssignableFrom(t))
                .Select(t => (IGPFunctionFactory)Activator.CreateInstance(t));

        static partial void ListTools(Assembly plugin)
        {
            foreach (var factory in Factories(plugin))
            {
                var names = factory.GetFunctionNames();
                names.Reset();
                for (var name = names.Next(); name != null; name = names.Next())
                    Console.WriteLine("  " + name.Name + " (" + name.DisplayName + ")");
            }
        }

        static partial void RunTool(Assembly plugin, string name, List<string> values, ref int rc)
        {
            var tool = Factories(plugin).Select(f => f.GetFunction(name)).FirstOrDefault(t => t != null);
            if (tool == null)
            {
                Console.Error.WriteLine("No tool named " + name);
                return;
            }
            GPUtilities.HostMap = Map;
            var parameters = tool.ParameterInfo;
            var next = 0;
            for (var i = 0; i < parameters.Count && next < values.Count; i++)
            {
                var param = (IGPParameter)parameters.Element(i);
                if (param.ParameterType != esriGPParameterType.esriGPParameterTypeDerived)
                    param.Value.SetAsText(values[next++]);
            }

            var messages = tool.Validate(parameters, true, null);
            if (Print(messages)) { rc = 1; return; }
            if (!tool.IsLicensed())
            {
                Console.Error.WriteLine(name + " is not licensed");
                rc = 1;
                return;
            }
            messages = new GPMessagesClass();
            tool.Execute(parameters, null, null, messages);
            rc = Print(messages) ? 1 : 0;
            Console.WriteLine(name + " done");
        }

        /// <summary>Prints the messages that say something; true if one of them is an error.</summary>
        private static bool Print(IGPMessages messages)
        {
            var error = false;
            for (var i = 0; i < messages.Count; i++)
            {
                var m = messages.GetMessage(i);
                if (m.Type == esriGPMessageType.esriGPMessageTypeEmpty) continue;
                error |= m.Type == esriGPMessageType.esriGPMessageTypeError;
                Console.WriteLine((m.Type == esriGPMessageType.esriGPMessageTypeError ? "ERROR " : m.Type == esriGPMessageType.esriGPMessageTypeWarning ? "WARNING " : "")
                    + (m.ErrorCode != 0 ? m.ErrorCode.ToString("000000") + ": " : "") + m.Description);
            }
            return error;
        }
    }
}
