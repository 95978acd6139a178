// Stand-in for the host's progress and cancel parts (ESRI.ArcGIS.esriSystem's ITrackCancel and
// IStepProgressor, ESRI.ArcGIS.Display's cancel tracker, ESRI.ArcGIS.Framework's progress dialog
// and its factory): the dialog is not drawn here (no host window); it holds its title,
// description, range, position and message, and the cancel tracker says whether to go on until
// it is cancelled. Types are partial so that each part of the stand-in adds the members its
// callers use.
namespace ESRI.ArcGIS.esriSystem
{
    public partial interface ITrackCancel
    {
        /// <summary>How often (ms) a long operation checks for a cancel.</summary>
        int CheckTime { get; set; }
        bool Continue();
        void Cancel();
    }

    public partial interface IStepProgressor
    {
        int MinRange { get; set; }
        int MaxRange { get; set; }
        int StepValue { get; set; }
        int Position { get; set; }
        string Message { get; set; }
        void Step();
        void Hide();
    }
}

namespace ESRI.ArcGIS.Display
{
    public partial class CancelTrackerClass : ESRI.ArcGIS.esriSystem.ITrackCancel
    {
        private bool _cancelled;
        public int CheckTime { get; set; }
        public bool Continue() => !_cancelled;
        public void Cancel() => _cancelled = true;
    }

    public partial class CancelTracker : CancelTrackerClass { }
}

namespace ESRI.ArcGIS.Framework
{
    public enum esriProgressAnimationTypes
    {
        esriProgressSpiral = 0, esriProgressGlobe = 1
    }

    public partial interface IProgressDialog2
    {
        bool CancelEnabled { get; set; }
        string Title { get; set; }
        string Description { get; set; }
        esriProgressAnimationTypes Animation { get; set; }
        void HideDialog();
    }

    public partial interface IProgressDialogFactory
    {
        /// <summary>A progress dialog whose cancel goes to the tracker; as IStepProgressor and IProgressDialog2.</summary>
        ESRI.ArcGIS.esriSystem.IStepProgressor Create(ESRI.ArcGIS.esriSystem.ITrackCancel trackCancel, int hWnd);
    }

    public partial class ProgressDialogFactoryClass : IProgressDialogFactory
    {
        public ESRI.ArcGIS.esriSystem.IStepProgressor Create(ESRI.ArcGIS.esriSystem.ITrackCancel trackCancel, int hWnd) =>
            new ProgressDialog(trackCancel);
    }

    public partial class ProgressDialogFactory : ProgressDialogFactoryClass { }

    /// <summary>A progress dialog's state, with the cancel tracker its cancel button would cancel.</summary>
    public partial class ProgressDialog : IProgressDialog2, ESRI.ArcGIS.esriSystem.IStepProgressor
    {
        internal readonly ESRI.ArcGIS.esriSystem.ITrackCancel TrackCancel;

        internal ProgressDialog(ESRI.ArcGIS.esriSystem.ITrackCancel trackCancel) { TrackCancel = trackCancel; }

        public bool CancelEnabled { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public esriProgressAnimationTypes Animation { get; set; }
        internal bool Visible { get; private set; } = true;
        public int MinRange { get; set; }
        public int MaxRange { get; set; } = 100;
        public int StepValue { get; set; } = 1;
        public string Message { get; set; }
        public int Position { get; set; }

        public void Step() => Position += StepValue;
        public void Hide() => Visible = false;
        public void HideDialog() => Visible = false;
    }
}
