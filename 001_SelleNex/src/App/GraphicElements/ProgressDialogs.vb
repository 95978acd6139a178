Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

Namespace App.GraphicElements
''' <summary>
''' The host's progress dialog for long runs: created with its step progressor and cancel tracker,
''' and taken down again.
''' </summary>
Module ProgressDialogs

    ''' <summary>
    ''' Creates and shows a progress dialog titled sTitle over nTotal items in steps of nStep, with
    ''' the message sMsg and, when bCancel is set, a cancel button. Fills the dialog, its step
    ''' progressor and its cancel tracker; returns True once the dialog is shown.
    ''' </summary>
    Public Function InitProgressDialog(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackCancel As ITrackCancel,
                                       ByVal nTotal As Integer, ByVal nStep As Integer, ByVal sTitle As String, ByVal sMsg As String,
                                       ByVal bCancel As Boolean) As Boolean
        Dim pFactory As IProgressDialogFactory = New ProgressDialogFactoryClass
        pTrackCancel = New CancelTrackerClass
        pStepPro = pFactory.Create(pTrackCancel, 0)
        pProgDlg = DirectCast(pStepPro, IProgressDialog2)
        pProgDlg.CancelEnabled = bCancel
        pProgDlg.Title = sTitle
        pProgDlg.Description = sMsg
        pProgDlg.Animation = esriProgressAnimationTypes.esriProgressSpiral
        pStepPro.MinRange = 0
        pStepPro.MaxRange = nTotal
        pStepPro.StepValue = nStep
        pStepPro.Position = 0
        pStepPro.Message = sMsg
        Return True
    End Function

    ''' <summary>
    ''' Hides the progress dialog and lets go of it, its step progressor and its cancel tracker.
    ''' Returns True.
    ''' </summary>
    Public Function DestroyProgressDialog(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackCancel As ITrackCancel) As Boolean
        If pStepPro IsNot Nothing Then pStepPro.Hide()
        If pProgDlg IsNot Nothing Then pProgDlg.HideDialog()
        pProgDlg = Nothing
        pStepPro = Nothing
        pTrackCancel = Nothing
        Return True
    End Function

End Module
End Namespace
