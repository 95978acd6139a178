Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The generate wizard, opened as the toolbar control's menu opens it. Its separators and type
''' names are hidden strings, so the text files are written with the same lookups.
''' </summary>
Public Class GenerateWizardTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named with a Guid without hyphens;
    ''' Dispose deletes that folder with everything in it.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gen" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly map As New MapClass()
    ''' <summary>What each modal form showed while Finish ran: the status label, or a message's texts.</summary>
    Private ReadOnly shown As New List(Of String)

    Public Sub New()
        ' The host application is built around this instance's map, so layers added by Finish can
        ' be checked through map.
        SharedState.MxApplication = New ApplicationClass(map, New EditorClass())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Notes and closes the modal form on top.</summary>
    Private Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
        ' LastOrDefault takes the most recently opened visible modal form, and forms that need
        ' Invoke are skipped; a status form adds its label text to shown, and any other form adds
        ' all its private string fields.
        Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso Not x.InvokeRequired)
        If f Is Nothing Then Return
        If TypeOf f Is ExportStatusForm Then
            shown.Add(DirectCast(f, ExportStatusForm).labInfo.Text)
        Else
            shown.AddRange(f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(f))))
        End If
        f.Close()
    End Sub

    ''' <summary>Writes the lines joined by separator SID sep.</summary>
    Private Function TextFile(ByVal sep As Integer, ParamArray rows()() As String) As String
        ' The separator SID is part of the file name, so each separator in a loop writes its own
        ' file.
        Dim p As String = Path.Combine(folder, "in" & sep & ".txt")
        File.WriteAllLines(p, rows.Select(Function(r) String.Join(StringTable.LookupString(sep), r)))
        Return p
    End Function

    ''' <summary>
    ''' Opens the wizard from the control's menu, sets the source and the new class as their file
    ''' dialogs give them (Mono's file dialogs write a shared file that repeated runs corrupt), picks
    ''' the type and goes to the fields; with attach, fills the field grid and types the lengths.
    ''' </summary>
    Private Function Fill(ByVal source As String, ByVal typeSid As Integer, ByVal attach As Boolean, Optional ByVal result As String = "out") As GenerateWizard
        ' The wizard is opened non-modally through the control's own menu item, so it is then
        ' found as the last open GenerateWizard.
        Dim item = SharedState.CommandForm.mnuWizards.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Convert Textfile to Feature Class")
        item.PerformClick()
        Dim w = Application.OpenForms.OfType(Of GenerateWizard)().Last()
        w.txtSource.Text = source
        Dim target As New SharedState.ClassCreationInfo With {.fullName = Path.Combine(folder, result & ".shp"), .locationPath = folder, .baseName = result, .className = result, .classValid = True}
        ' pNewFCLoc is private, so the target shapefile description is set through reflection,
        ' bypassing the save dialog.
        GetType(GenerateWizard).GetField("pNewFCLoc", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(w, target)
        w.txtResult.Text = target.fullName
        w.TypeComboBox.Text = StringTable.LookupString(typeSid)
        w.MainWizard.btnNext.PerformClick()
        If attach Then
            ' OnClick is protected, so it is invoked through reflection to toggle the attach box
            ' and fill the grid; each row's third cell then receives the length 12.
            GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w.AttachCheckBox, {EventArgs.Empty})
            For Each row As DataGridViewRow In w.FieldGrid.Rows
                row.Cells(2).Value = "12"
            Next
        End If
        Return w
    End Function

    Private Sub Finish(ByVal w As GenerateWizard)
        ' The idle handler is attached only while Finish runs, so each modal form Finish opens is
        ' recorded in shown and closed.
        AddHandler Application.Idle, AddressOf OnIdle
        Try
            w.MainWizard.btnFinish.PerformClick()
        Finally
            RemoveHandler Application.Idle, AddressOf OnIdle
        End Try
    End Sub

    Private Function ReadBack(ByVal name As String) As IFeatureClass
        ' A fresh shapefile workspace over the folder is opened, so the checks read what Finish
        ' wrote to disk.
        Dim ws = DirectCast(New ShapefileWorkspaceFactory().OpenFromFile(folder, 0), IFeatureWorkspace)
        Return ws.OpenFeatureClass(name)
    End Function

    <Fact>
    Public Sub FinishTurnsPointFilesOfEitherSeparatorIntoPointsWithTheirFields()
        For Each sep In {66437, 119758}
            ' Each pass writes its own source file and creates its own class, named pt followed by
            ' the separator SID.
            Dim w = Fill(TextFile(sep, {"X", "Y", "NAME"}, {"1.5", "2.5", "a"}, {"3.5", "-4", "b"}), 16461, True, "pt" & sep)
            Finish(w)
            Dim fc = ReadBack("pt" & sep)
            Dim features = fc.Search(Nothing, False)
            Dim f1 = features.NextFeature(), f2 = features.NextFeature()
            Dim p1 = DirectCast(f1.Shape, IPoint), p2 = DirectCast(f2.Shape, IPoint)
            Assert.Equal({1.5, 2.5, 3.5, -4}, {p1.X, p1.Y, p2.X, p2.Y})
            Assert.Equal({"a", "b"}, {CStr(f1.Value(fc.FindField("NAME"))), CStr(f2.Value(fc.FindField("NAME")))})
            ' The attached Y column keeps its numeric value, -4.0, and not just its text.
            Assert.Equal(-4.0, CDbl(f2.Value(fc.FindField("Y"))))
            Assert.Null(features.NextFeature())
            ' Layer(0) is the newest layer, because on the second pass it must carry that pass's
            ' name while the first layer is still in the map.
            Assert.Equal("pt" & sep, map.Layer(0).Name)
            Assert.Contains(StringTable.LookupString(181610), shown)
        Next
    End Sub

    <Fact>
    Public Sub FinishTurnsALineFileIntoOneLineARun()
        ' Consecutive rows with ID 1 give one line of three points and rows with ID 2 a line of
        ' two points; their last X values are 2 and 6.
        Dim w = Fill(TextFile(66437, {"X", "Y", "ID"}, {"0", "0", "1"}, {"1", "1", "1"}, {"2", "0", "1"}, {"5", "5", "2"}, {"6", "6", "2"}), 9340, False)
        Finish(w)
        Dim features = ReadBack("out").Search(Nothing, False)
        Dim lines = {features.NextFeature(), features.NextFeature()}.Select(Function(f) DirectCast(f.Shape, IPointCollection)).ToArray()
        Assert.Equal({3, 2}, lines.Select(Function(l) l.PointCount))
        Assert.Equal({2.0, 6.0}, lines.Select(Function(l) l.Point(l.PointCount - 1).X))
        Assert.Null(features.NextFeature())
    End Sub

    <Fact>
    Public Sub AWholeNumberColumnTakesTheTypedWidth()
        Dim w = Fill(TextFile(66437, {"X", "Y", "N"}, {"1.5", "2.5", "5"}, {"3.5", "4.5", "12000"}), 16461, True)
        ' After Fill typed 12 into every row, the length cell of the N row (column 2, row 2) is
        ' set to 8; 12000 has five digits, so it still reads back whole.
        w.FieldGrid(2, 2).Value = "8"
        Finish(w)
        Dim fc = ReadBack("out")
        Dim features = fc.Search(Nothing, False)
        features.NextFeature()
        Assert.Equal(12000, CInt(features.NextFeature().Value(fc.FindField("N"))))
    End Sub

    <Fact>
    Public Sub FinishWithASourceWithoutDataGivesTheWizardsFailureMessage()
        ' A file with only a header makes Finish show message 248487, and neither the shapefile
        ' nor a layer is created.
        Dim w = Fill(TextFile(66437, {"X", "Y"}), 16461, False)
        Finish(w)
        Assert.Contains(StringTable.LookupString(248487), shown)
        Assert.False(File.Exists(Path.Combine(folder, "out.shp")))
        Assert.Equal(0, map.LayerCount)
    End Sub

    <Fact>
    Public Sub TheDelimiterOfAOneLineFileIsGuessedFromThatLine()
        Dim w = Fill(TextFile(66437, {"A", "B", "C"}), 16461, True)
        ' The grid's first column lists A, B and C, so the separator was found from the header
        ' line alone.
        Assert.Equal({"A", "B", "C"}, w.FieldGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
        w.Close()
    End Sub

    <Fact>
    Public Sub NumberedDuplicateFieldNamesKeepTheReplacement()
        Dim header = String.Join(StringTable.LookupString(66437), {"AB" & StringTable.LookupString(67168), "AB" & StringTable.LookupString(67168)})
        ' Both header fields get the replacement string 67104 in place of 67168, and the duplicate
        ' additionally has 1 appended, keeping the two keys distinct.
        Dim names = New GenerateWizard().BuildFieldMap(header, "", StringTable.LookupString(144104)).Keys
        Assert.Equal({"AB" & StringTable.LookupString(67104), "AB" & StringTable.LookupString(67104) & "1"}, names)
    End Sub

    <Fact>
    Public Sub AClickAfterTheGridIsRefilledWithFewerRowsShowsTheTypeList()
        Dim w = Fill(TextFile(66437, {"X", "Y", "NAME"}, {"1.5", "2.5", "a"}), 16461, True)
        Dim cellClick = GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim controlClick = GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' The type list over the last row; picking its type hides it.
        cellClick.Invoke(w.FieldGrid, {New DataGridViewCellEventArgs(1, 2)})
        controlClick.Invoke(w.OptionListBox, {EventArgs.Empty})
        Assert.False(w.OptionListBox.Visible)
        ' The new source has two columns and the other separator; toggling attach off and on again
        ' refills the grid with two rows.
        w.txtSource.Text = TextFile(119758, {"X", "Y"}, {"1.5", "2.5"})
        For Each i In {1, 2}
            controlClick.Invoke(w.AttachCheckBox, {EventArgs.Empty})
        Next
        Assert.Equal(2, w.FieldGrid.Rows.Count)
        cellClick.Invoke(w.FieldGrid, {New DataGridViewCellEventArgs(1, 0)})
        ' A click on the type cell of row 0 shows the list again, even though the list was last
        ' used on row 2, which no longer exists.
        Assert.True(w.OptionListBox.Visible)
        ' The wizard was opened non-modally and never finished, so it is closed here.
        w.Close()
    End Sub

End Class
