' Drives the KML import wizard end to end through its real dialogs. RunWizard opens it from the
' toolbar form's menu and presses its input and workspace buttons. OnIdle is hooked to
' Application.Idle only while that runs; it fills the open-file and folder dialogs the presses
' show, and records and closes every other modal dialog. The tests then read the written
' shapefiles with NetTopologySuite and check fields, geometry, the layer count of the shared map
' and the recorded dialog texts. Dispose removes the input folder and the folder the wizard
' unpacks a KMZ into.
Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

''' <summary>
''' The KML import wizard, opened from the toolbar control's menu (the code behind the control's
''' check). Where the parser compares element names with hidden strings, the files below use the
''' stand-in's "s" tokens; a plain Placemark is not recognised.
''' </summary>
Public Class ImportWizardTests
    Implements IDisposable

    ' The folder dialog shows the user's own folders, so the files are made there.
    Private ReadOnly folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "imp" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' One map serves the whole test, and each Finish with the load box checked adds its layers to
    ''' it, which the LayerCount asserts count.
    ''' </summary>
    Private ReadOnly map As New MapClass
    ''' <summary>
    ''' Holds the texts of each dialog that OnIdle closed, one joined string per dialog, for the
    ''' asserts to search.
    ''' </summary>
    Private ReadOnly dialogs As New List(Of String)
    ''' <summary>
    ''' Idle can fire on other UI threads, and OnIdle acts only on this one.
    ''' </summary>
    Private ReadOnly testThread As Thread = Thread.CurrentThread
    ''' <summary>
    ''' When this is Nothing, OnIdle closes the open-file dialog without an answer, as a cancel
    ''' would.
    ''' </summary>
    Private inputAnswer As String
    Private workspaceAnswer As String

    Private Const Sites As String =
        "<Placemark><name>plain</name><Point><coordinates>9,9</coordinates></Point></Placemark>" &
        "<s120262><name>A</name><s291317>first</s291317><Point><coordinates>" & vbLf & "  7.5,46.5,420" & vbLf & "</coordinates></Point>" &
        "<ExtendedData><Data name=""pop""><value>12</value></Data></ExtendedData></s120262>" &
        "<s120262><name>B</name><Point><coordinates>8,47</coordinates></Point>" &
        "<ExtendedData><Data name=""pop""><value>30</value></Data></ExtendedData></s120262>" &
        "<s120262><name>R</name><LineString><coordinates>7,46,1 7.1,46.1,2 7.2,46,3</coordinates></LineString></s120262>" &
        "<s120262><name>P</name><Polygon><s120539><s292171>7,46,5 7.1,46,5 7.1,46.1,5 7,46,5</s292171></s120539></Polygon></s120262>"

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' The wizard reaches the host through SharedState.MxApplication, so each test gets a new
        ' application over its own map and editor.
        SharedState.MxApplication = New ApplicationClass(map, New EditorClass())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
        ' The KMZ test names its archive after this folder, so the folder unpacked from it can be
        ' found and removed here.
        Dim unpacked = Path.Combine(LicenseStore.GetWorkFolder(), Path.GetFileName(folder))
        If Directory.Exists(unpacked) Then Directory.Delete(unpacked, True)
    End Sub

    Private Function WriteKml(ByVal name As String, ByVal placemarks As String) As String
        Dim file = Path.Combine(folder, name)
        ' The output classes are named after the document name sites, not after the file: two.kml
        ' also writes sites.shp.
        IO.File.WriteAllText(file, "<kml><Document><name>sites</name>" & placemarks & "</Document></kml>")
        Return file
    End Function

    Private Function NewWorkspace(ByVal name As String) As String
        ' Returns the full path so it can be set directly as the folder dialog's selection.
        Return Directory.CreateDirectory(Path.Combine(folder, name)).FullName
    End Function

    Private Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
        ' Flattens the whole control tree depth-first, since the wanted controls need not be
        ' direct children of the form.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    ''' <summary>
    ''' Answers the open dialog with inputAnswer (Nothing cancels) and the folder dialog with
    ''' workspaceAnswer; notes every other dialog's texts and closes it.
    ''' </summary>
    Private Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
        If Thread.CurrentThread IsNot testThread Then Return
        ' Only visible modal forms owned by this thread are handled. Copying them to a list first
        ' lets Close run while the loop iterates.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible AndAlso Not x.InvokeRequired).ToList()
            Dim all = Descendants(f).ToList()
            ' An editable drop-down combo box marks the open-file dialog's file-name box.
            Dim fileName = all.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            ' The folder dialog is recognised by the type name of its tree view, and its
            ' SelectedPath is set by reflection.
            Dim tree = all.FirstOrDefault(Function(c) c.GetType().Name = "FolderBrowserTreeView")
            If fileName IsNot Nothing AndAlso inputAnswer IsNot Nothing Then
                fileName.Text = inputAnswer
                ' Pressing the dialog's accept button submits the typed answer the way a user's OK
                ' would.
                f.AcceptButton.PerformClick()
            ElseIf tree IsNot Nothing Then
                tree.GetType().GetProperty("SelectedPath").SetValue(tree, workspaceAnswer)
                f.AcceptButton.PerformClick()
            Else
                ' A message box keeps its prompt in a field of its own.
                dialogs.Add(String.Join("|", f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
                    .Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(f))) _
                    .Concat(all.Select(Function(c) c.Text))))
                ' Closing a dialog without an answer counts as a cancel for the code that showed
                ' it.
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the wizard from the control's menu and picks the input file and the workspace as the
    ''' user would; with finish, asks for the map and clicks Finish.
    ''' </summary>
    Private Function RunWizard(ByVal infile As String, ByVal workspace As String, ByVal finish As Boolean) As ImportFromGoogleWizard
        ' The answers are set before Idle is hooked, so the first dialog already sees them.
        inputAnswer = infile
        workspaceAnswer = workspace
        AddHandler Application.Idle, AddressOf OnIdle
        Try
            ' Clicking the menu item runs the same handler as a user's click. Single fails the
            ' test if the item is missing or appears twice.
            SharedState.CommandForm.mnuWizards.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Import Google KML data").PerformClick()
            ' Last picks the wizard just opened, should an earlier one still be open.
            Dim wizard = Application.OpenForms.OfType(Of ImportFromGoogleWizard)().Last()
            ' Each press shows its dialog modally. OnIdle answers the dialog while the press is
            ' still running, and control returns here once the dialog closes.
            wizard.cmdInput.PerformClick()
            wizard.cmdResultShape.PerformClick()
            If finish Then
                ' With this box checked, the wizard adds its outputs to the map, which the
                ' LayerCount asserts rely on.
                wizard.LoadCheckBox.Checked = True
                wizard.Wizard.btnFinish.PerformClick()
            End If
            Return wizard
        Finally
            ' The handler is removed in Finally so that a failed step leaves no handler answering
            ' later dialogs.
            RemoveHandler Application.Idle, AddressOf OnIdle
        End Try
    End Function

    <Fact>
    Public Sub FinishImportsTheKmlAndTheKmzIntoShapefilesAndAddsThemToTheMap()
        Dim kml = WriteKml("sites.kml", Sites)
        ' The wizard unpacks a KMZ into the work folder, under the KMZ's name, and leaves it there.
        Dim kmz = Path.Combine(folder, Path.GetFileName(folder) & ".kmz")
        Using zip = ZipFile.Open(kmz, ZipArchiveMode.Create)
            ' The archive holds the same KML as doc.kml, so both inputs must give the same
            ' results.
            zip.CreateEntryFromFile(kml, "doc.kml")
        End Using
        For Each infile In {kml, kmz}
            ' Each input gets its own workspace, named kml and kmz, so the second run's shapefiles
            ' do not collide with the first run's.
            Dim ws = NewWorkspace(Path.GetExtension(infile).Substring(1))
            RunWizard(infile, ws, True)
            ' The success text came up in a message box, which OnIdle recorded.
            Assert.Contains(dialogs, Function(d) d.Contains("Process done..."))

            ' One class per geometry kind; the plain Placemark is not among them.
            Dim points = Shapefile.ReadAllFeatures(Path.Combine(ws, "sites.shp"))
            Assert.Equal({"A", "B"}, points.Select(Function(f) CStr(f.Attributes(StringTable.GetString(292259)))).ToArray())
            ' Features keep the file's order. B has no description element, so its description
            ' field is empty.
            Assert.Equal({"first", ""}, points.Select(Function(f) CStr(f.Attributes(StringTable.GetString(292274)))).ToArray())
            Assert.Equal({"12", "30"}, points.Select(Function(f) CStr(f.Attributes("pop"))).ToArray())
            ' A's coordinates carry a height of 420 despite the line breaks and spaces around
            ' them. B gives only two values, so its Z is 0.
            Assert.Equal({420.0, 0.0}, points.Select(Function(f) CType(f.Geometry, Point).Z).ToArray())
            Dim line = Shapefile.ReadAllFeatures(Path.Combine(ws, "sites1.shp")).Single().Geometry
            ' The line keeps each vertex's third value as its Z.
            Assert.Equal({1.0, 2.0, 3.0}, line.Coordinates.Select(Function(c) c.Z).ToArray())
            Dim polygon = Shapefile.ReadAllFeatures(Path.Combine(ws, "sites2.shp")).Single().Geometry
            ' The triangle (7,46), (7.1,46), (7.1,46.1) has an area of 0.1 × 0.1 / 2 = 0.005 in
            ' the coordinates' own units.
            Assert.Equal(0.005, polygon.Area, 9)
        Next
        ' Each of the two runs adds three classes to the map.
        Assert.Equal(6, map.LayerCount)
    End Sub

    <Fact>
    Public Sub AFileGeodatabaseGivesEachClassOfTheSameNameTheFirstFreeName()
        ' The point class takes the name sites, and the line class, finding that name taken, takes
        ' sites1.
        Dim ws = NewWorkspace("out.gdb")
        RunWizard(WriteKml("two.kml", "<s120262><name>A</name><Point><coordinates>8,47</coordinates></Point></s120262>" &
            "<s120262><name>R</name><LineString><coordinates>7,46 7.1,46.1</coordinates></LineString></s120262>"), ws, True)
        Assert.Single(Shapefile.ReadAllFeatures(Path.Combine(ws, "sites.shp")))
        Assert.Single(Shapefile.ReadAllFeatures(Path.Combine(ws, "sites1.shp")))
        Assert.Equal(2, map.LayerCount)
    End Sub

    <Fact>
    Public Sub WithoutAnInputFileFinishStaysOffAndTheLoaderRefusesAnEmptyPath()
        ' Nothing as the input answer cancels the open-file dialog, so txtIn stays empty and
        ' Finish stays disabled.
        Dim wizard = RunWizard(Nothing, NewWorkspace("ws"), False)
        Assert.Equal(String.Empty, wizard.txtIn.Text)
        Assert.False(wizard.Wizard.btnFinish.Enabled)
        ' The handler is hooked again because LoadKmlSource reports the empty path in a message
        ' box, which must be closed before the call can return.
        AddHandler Application.Idle, AddressOf OnIdle
        Try
            ' An empty path makes the loader return False.
            Assert.False(wizard.LoadKmlSource(String.Empty, folder, StringTable.GetString(172193), False, map))
        Finally
            RemoveHandler Application.Idle, AddressOf OnIdle
            wizard.Close()
        End Try
        Assert.Contains(dialogs, Function(d) d.Contains("File format is not correct."))
    End Sub

    <Fact>
    Public Sub TheTrialStopsTheImportAtItsCount()
        ' Sixty point placemarks with x from 1 to 60.
        Dim placemarks = String.Concat(Enumerable.Range(1, 60).Select(Function(i) "<s120262><Point><coordinates>" & i & ",1</coordinates></Point></s120262>"))
        Dim ws = NewWorkspace("ws")
        RunWizard(WriteKml("many.kml", placemarks), ws, True)
        ' Each placemark counts twice (read and written), so the 51st passes 100.
        Assert.Equal(51, Shapefile.ReadAllFeatures(Path.Combine(ws, "sites.shp")).Length)
        ' The trial message is shown once, not once for each placemark beyond the limit.
        Assert.Single(dialogs, Function(d) d.Contains(StringTable.GetString(291588)))
    End Sub

    <Fact>
    Public Sub APlacemarkOfAnUnknownSchemaIsImportedWithTheOthers()
        Dim ws = NewWorkspace("ws")
        ' The SchemaData refers to a schema the file never defines, yet A still imports alongside
        ' B.
        RunWizard(WriteKml("schema.kml", "<s120262><name>A</name><Point><coordinates>8,47</coordinates></Point>" &
            "<ExtendedData><SchemaData s120344=""#nowhere""><SimpleData name=""pop"">1</SimpleData></SchemaData></ExtendedData></s120262>" &
            "<s120262><name>B</name><Point><coordinates>9,47</coordinates></Point></s120262>"), ws, True)
        Assert.Equal({"A", "B"}, Shapefile.ReadAllFeatures(Path.Combine(ws, "sites.shp")).Select(Function(f) CStr(f.Attributes(StringTable.GetString(292259)))).ToArray())
        Assert.Contains(dialogs, Function(d) d.Contains("Process done..."))
    End Sub

    <Fact>
    Public Sub AnErrorThatEndsALevelIsReportedAndTheImportIsNotDone()
        ' The file declares two Schema elements with the same name, which ends the run with an
        ' error box instead of the done message.
        RunWizard(WriteKml("twice.kml", "<Schema name=""S""/><Schema name=""S""/>" &
            "<s120262><name>A</name><Point><coordinates>8,47</coordinates></Point></s120262>"), NewWorkspace("ws"), True)
        Assert.DoesNotContain(dialogs, Function(d) d.Contains("Process done..."))
        Assert.Contains(dialogs, Function(d) d.Contains("Error due to importing"))
    End Sub

End Class
