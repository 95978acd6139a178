// Stand-in for the host's application framework, as the plug-in's toolbar commands see it:
// the application object and its document (ESRI.ArcGIS.Framework, ESRI.ArcGIS.ArcMapUI), the
// editor extension (ESRI.ArcGIS.Editor), the command base class and command category
// (ESRI.ArcGIS.ADF.BaseClasses, ESRI.ArcGIS.ADF.CATIDs) and the toolbar control interface
// (ESRI.ArcGIS.SystemUI). Only the members the plug-in calls, plus what the host program
// (MapHost) needs to run a command.
using System.Collections.Generic;
using System.Drawing;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Framework
{
    /// <summary>A document of the application.</summary>
    public interface IDocument { }

    /// <summary>An extension of the application, found by its name.</summary>
    public interface IExtension
    {
        string Name { get; }
    }

    public partial interface IApplication
    {
        IDocument Document { get; }
        IExtension FindExtensionByName(string extensionName);
    }
}

namespace ESRI.ArcGIS.ArcMapUI
{
    public partial interface IMxDocument
    {
        IMap FocusMap { get; }
    }

    public interface IMxApplication { }

    /// <summary>A map document showing one map.</summary>
    public partial class MxDocumentClass : IMxDocument, IDocument
    {
        public MxDocumentClass(IMap map) { FocusMap = map; }
        public IMap FocusMap { get; }
    }

    /// <summary>The map application: one document and its extensions (the editor).</summary>
    public partial class ApplicationClass : IApplication, IMxApplication
    {
        private readonly List<IExtension> _extensions = new List<IExtension>();

        public ApplicationClass(IMap map, IEditor editor)
        {
            Document = new MxDocumentClass(map);
            _extensions.Add((IExtension)editor);
        }

        public IDocument Document { get; }

        public IExtension FindExtensionByName(string extensionName) =>
            _extensions.Find(e => e.Name == extensionName);
    }
}

namespace ESRI.ArcGIS.Editor
{
    public enum esriEditState
    {
        esriStateNotEditing = 0, esriStateEditing = 1, esriStateEditingUnfocused = 2
    }

    public partial interface IEditor
    {
        esriEditState EditState { get; }
        IWorkspace EditWorkspace { get; }
        void StartEditing(IWorkspace workspace);
    }

    /// <summary>The editor extension: not editing until an edit session is started on a workspace.</summary>
    public partial class EditorClass : IEditor, IExtension
    {
        public string Name => "ESRI Object Editor";
        public esriEditState EditState { get; private set; } = esriEditState.esriStateNotEditing;
        public IWorkspace EditWorkspace { get; private set; }

        public void StartEditing(IWorkspace workspace)
        {
            EditWorkspace = workspace;
            EditState = esriEditState.esriStateEditing;
        }
    }
}

namespace ESRI.ArcGIS.SystemUI
{
    public enum esriCmdBarType
    {
        esriCmdBarTypeToolbar = 0, esriCmdBarTypeMenu = 1, esriCmdBarTypeShortcutMenu = 2
    }

    public interface ICompletionNotify { }

    /// <summary>A control placed on a toolbar: the host shows the window whose handle hWnd gives.</summary>
    public interface IToolControl
    {
        int hWnd { get; }
        bool OnDrop(esriCmdBarType barType);
        void OnFocus(ICompletionNotify complete);
    }
}

namespace ESRI.ArcGIS.ADF.BaseClasses
{
    /// <summary>Base of a toolbar command: the host calls OnCreate with its application, then
    /// OnClick when the command is Enabled.</summary>
    public abstract class BaseCommand
    {
        protected string m_category;
        protected string m_caption;
        protected string m_message;
        protected string m_toolTip;
        protected string m_name;
        protected Bitmap m_bitmap;
        protected bool m_enabled = true;

        public virtual bool Enabled => m_enabled;
        public abstract void OnCreate(object hook);
        public virtual void OnClick() { }
    }
}

namespace ESRI.ArcGIS.ADF.CATIDs
{
    /// <summary>The host's command category, where COM registration lists a command class.</summary>
    public static class MxCommands
    {
        public static void Register(string regKey) =>
            throw new System.PlatformNotSupportedException("COM registration is not run here: " + regKey);

        public static void Unregister(string regKey) =>
            throw new System.PlatformNotSupportedException("COM registration is not run here: " + regKey);
    }
}
