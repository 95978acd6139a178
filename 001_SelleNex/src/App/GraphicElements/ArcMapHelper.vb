Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework

Namespace App.GraphicElements
''' <summary>
''' Helpers for the host: its editor, its install, and placing the plug-in's forms.
''' </summary>
Partial Module ArcMapHelper

    ''' <summary>
    ''' Fills CheckValues.gv_ControlCheck from the stored licence. There is none, so the values are
    ''' cleared.
    ''' </summary>
    Public Sub InitControlCheck()
        Array.Clear(CheckValues.gv_ControlCheck, 0, CheckValues.gv_ControlCheck.Length)
    End Sub

    ''' <summary>
    ''' Gives the position that centres a form of the given size in the screen's working area.
    ''' Returns False, leaving left and top as they are, when the form does not fit in it.
    ''' </summary>
    Public Function SetFormPosition(ByRef left As Integer, ByRef top As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Dim workArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        If width > workArea.Width OrElse height > workArea.Height Then Return False
        left = workArea.Left + (workArea.Width - width) \ 2
        top = workArea.Top + (workArea.Height - height) \ 2
        Return True
    End Function

    ''' <summary>
    ''' The host's editor extension; Nothing while no application is hooked.
    ''' </summary>
    Public Function gf_AccessEditor() As IEditor
        Dim pMxApp As IApplication = SharedState.MxApplication
        If pMxApp Is Nothing Then Return Nothing
        Return TryCast(pMxApp.FindExtensionByName("ESRI Object Editor"), IEditor)
    End Function

    ''' <summary>
    ''' The installed host's version.
    ''' </summary>
    Public Function GetHostVersion() As String
        Return GetType(IApplication).Assembly.GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' The installed host's folder.
    ''' </summary>
    Public Function GetHostFolder() As String
        Return IO.Path.GetDirectoryName(GetType(IApplication).Assembly.Location)
    End Function

    ''' <summary>
    ''' Releases a host object that the caller no longer uses (a COM object's reference count; other
    ''' objects are left to the garbage collector).
    ''' </summary>
    Public Sub ReleaseObject(ByVal o As Object)
        If o IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(o) Then
            Runtime.InteropServices.Marshal.ReleaseComObject(o)
        End If
    End Sub

    Public Sub ReleaseVariant(ByVal o As Object)
        ReleaseObject(o)
    End Sub

    Public Sub releaseComObject(ByVal o As Object)
        ReleaseObject(o)
    End Sub

    ''' <summary>The line break of the plug-in's messages.</summary>
    Public Function GetNewLine() As String
        Return Environment.NewLine
    End Function

    Public Function gsVbNewLine() As String
        Return GetNewLine()
    End Function

End Module
End Namespace
