Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase

Public Class CommandTests

    ''' <summary>
    ''' Runs click, which opens a modal form; look reads the form while it is shown, then the form
    ''' is closed. Gives what look read.
    ''' </summary>
    Private Shared Function WhileShown(Of T)(ByVal click As Action, ByVal look As Func(Of Form, T)) As T
        ' The form opened by click blocks click until it closes, so result is filled from an
        ' Application.Idle handler that runs inside the modal loop; if click opens no modal form,
        ' result stays at the default of T.
        Dim result As T
        Dim failure As Exception = Nothing
        Dim onIdle As EventHandler =
            Sub(s, e)
                ' Idle can fire before the form is visible; returning here waits for a later Idle
                ' instead of closing nothing.
                Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Modal AndAlso x.Visible)
                If f Is Nothing Then Return
                ' The exception from look is held in failure, so the form is still closed and
                ' click can return before the error is rethrown to the test.
                Try
                    result = look(f)
                Catch ex As Exception
                    failure = ex
                End Try
                f.Close()
            End Sub
        AddHandler Application.Idle, onIdle
        Try
            click()
        Finally
            ' Removing the handler in Finally keeps it from closing forms opened by later tests.
            RemoveHandler Application.Idle, onIdle
        End Try
        If failure IsNot Nothing Then Throw failure
        Return result
    End Function

    ''' <summary>The host's application with an empty map; its editor edits a folder when asked.</summary>
    Private Shared Function HostApp(ByVal editing As Boolean) As ApplicationClass
        Dim editor As New EditorClass()
        ' Only with editing does the editor start a session, on a shapefile workspace over the
        ' temp folder; the check command's refusal depends on that open session.
        If editing Then editor.StartEditing(New ShapefileWorkspace(IO.Path.GetTempPath()))
        Return New ApplicationClass(New MapClass(), editor)
    End Function

    <Fact>
    Public Sub WithoutLicenceTheCommandsStayDisabledAndTheControlGivesNoWindow()
        Dim about As New CYVOVOAbout()
        about.OnCreate(HostApp(False))
        Assert.False(about.Enabled)
        Dim check As New CYVOVOAlternative()
        check.OnCreate(HostApp(False))
        Assert.False(check.Enabled)
        ' Without a licence both commands stay disabled after OnCreate, and the control reports no
        ' window handle (0).
        Assert.Equal(0, New CYVOVOCommand().hWnd)
    End Sub

    <Fact>
    Public Sub AboutShowsThisCopyAsUnregistered()
        Dim about As New CYVOVOAbout()
        Dim look As Func(Of Form, String) =
            Function(f)
                Dim d = DirectCast(f, InfoDialog)
                Return String.Join("|", d.lblMVP.Text, d.TextBox1.Text, d.lblWarning.Visible, d.TextBox1.Visible)
            End Function
        ' String.Join turns the two Visible flags into "True"; the registration label shows string
        ' 282 and the text box is empty.
        Assert.Equal(StringTable.GetString(282) & "||True|True", WhileShown(AddressOf about.OnClick, look))
        ' As an add-in it reads the stored registration instead; there is none, so the licence check refuses.
        RuntimeFlags.gv_AddinInUse = True
        Try
            ' In add-in mode the registration label shows string 257 and both the warning and the
            ' text box are hidden; the flag is reset in Finally so other tests see the default
            ' mode.
            Assert.Equal(StringTable.GetString(257) & "||False|False", WhileShown(AddressOf about.OnClick, look))
        Finally
            RuntimeFlags.gv_AddinInUse = False
        End Try
    End Sub

    <Fact>
    Public Sub CheckCommandRefusesDuringAnEditSessionAndOpensItsDialogOtherwise()
        Dim check As New CYVOVOAlternative()
        ' The message box keeps its prompt in a field of its own.
        Dim texts As Func(Of Form, String()) =
            Function(f) f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic) _
                .Where(Function(fi) fi.FieldType Is GetType(String)) _
                .Select(Function(fi) CStr(fi.GetValue(f))).ToArray()
        ' During an edit session the command opens a message box instead of its dialog, and the
        ' prompt is found among that box's string fields.
        SharedState.MxApplication = HostApp(True)
        Assert.Contains(gc_notAvailableDuringEdit, WhileShown(AddressOf check.OnClick, texts))
        SharedState.MxApplication = HostApp(False)
        ' Outside an edit session the modal form is the EditDialog itself, so look returns the
        ' form unchanged.
        Assert.IsType(Of EditDialog)(WhileShown(AddressOf check.OnClick, Function(f) f))
    End Sub

    <Fact>
    Public Sub LogViewerShowsTheLogsLines()
        ' The Guid makes the line unique, so a line left in the log by an earlier run cannot
        ' satisfy the check.
        Dim line As String = "log viewer test " & Guid.NewGuid().ToString()
        Dim section As String = "tests"
        Dim appendLF As Boolean = False
        Assert.True(BriveLia.tCommon.ET_WriteLogEntry(line, section, appendLF))
        Dim viewlog As New CYVOVOViewlog()
        Dim lines = WhileShown(AddressOf viewlog.OnClick, Function(f) DirectCast(f, btnSaveToFile).txtLog.Lines)
        ' Only the end of the line is compared, so whatever the log writer puts before the
        ' bracketed section is not checked.
        Assert.Contains(lines, Function(l) l.EndsWith("[tests] " & line))
    End Sub

    <Fact>
    Public Sub ControlFormHoldsTheDropDownButtonAndItsMenu()
        Dim form = SharedState.CommandForm
        ' FromHandle on the button's handle, then FindForm, must give back the shared CommandForm,
        ' so the button sits on that very form.
        Assert.Same(form, Control.FromHandle(form.btnDropDown.Handle).FindForm())
        Assert.NotNull(form.mnuWizards)
    End Sub

End Class
