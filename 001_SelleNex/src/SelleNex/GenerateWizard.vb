' Turns a delimited text file into a new feature class and adds it to the focus map of the running
' ArcMap document. The source file, the geometry type and the target location are chosen on the
' first page; ActivateButtons enables Next only once all three are set. Checking AttachCheckBox
' fills FieldGrid with one row per column of the file: GuessDelimiter picks the separator,
' Wizard_LD_FindAttribute_G reads the header and first data line, and BuildFieldMap turns them
' into field names and sample values. The grid is edited through an overlay list box and
' per-column key filters that share the pFG_* selection fields. On Finish,
' pFlexgrid_AttachClassScema turns the grid into a schema, and
' FeatureExporter.FC_CreateTextToFeatureClass is called with that schema, pNewFCLoc and
' pSpatialReference.
Imports System.IO
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports App.GraphicElements

Namespace SelleNex
''' <summary>
''' Windows Forms wizard whose page logic hangs off MainWizard events. Every result it produces
''' comes from FeatureExporter and LayerLookup; this form only gathers inputs.
''' </summary>
Public Class GenerateWizard
    Dim pAppRef As System.Object
    ''' <summary>
    ''' Filled by SharedState.FC_Location when the target button is clicked. Finish reads its
    ''' fullName, classReplace, locationPath, baseName and locationCategory, so the target must be
    ''' picked before Finish.
    ''' </summary>
    Dim pNewFCLoc As SharedState.ClassCreationInfo


    ''' <summary>
    ''' Stays Nothing until the reference button is used. Finish passes it to the exporter as it
    ''' stands, so a run without picking a reference hands Nothing through.
    ''' </summary>
    Dim pSpatialReference As ISpatialReference = Nothing

    ''' <summary>
    ''' Cell from the most recent FieldGrid click. The list-box click handlers write back into this
    ''' cell, and Flex_KeyPress picks its key filter from the column.
    ''' </summary>
    Dim pFG_Column As Integer
    Dim pFG_Row As Integer

    ''' <summary>
    ''' Name (column 0) and type (column 1) of the clicked row. A blank name blocks typing into
    ''' columns 2 and 3, and the type decides whether column 3 accepts input.
    ''' </summary>
    Dim pFG_RowName As String = String.Empty
    Dim pFG_RowType As String = String.Empty
    ''' <summary>
    ''' DoEvents runs before InitializeComponent so pending messages are handled before the form is
    ''' built. The combo gets eleven entries in a fixed order.
    ''' </summary>
    Public Sub New()
        '--------------------------------------------
        System.Windows.Forms.Application.DoEvents()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        TypeComboBox.Items.Add(StringTable.LookupString(9340))
        ' Finish passes the combo's text, not its index, to the exporter.
        ' cmbEdge_SelectedIndexChanged also matches entries by text, so an entry's string must
        ' stay identical in all these places.
        TypeComboBox.Items.Add(StringTable.LookupString(9173))
        TypeComboBox.Items.Add(StringTable.LookupString(16461))
        TypeComboBox.Items.Add(StringTable.LookupString(142529))
        TypeComboBox.Items.Add(StringTable.LookupString(125828))
        TypeComboBox.Items.Add(StringTable.LookupString(142431))
        TypeComboBox.Items.Add(StringTable.LookupString(142469))
        TypeComboBox.Items.Add(StringTable.LookupString(142503))
        TypeComboBox.Items.Add(StringTable.LookupString(142450))
        TypeComboBox.Items.Add(StringTable.LookupString(142486))
        TypeComboBox.Items.Add(StringTable.LookupString(142516))
        '------------------------------------------------
        'Set Help
        '-------------------------------------------------
        IntroPage.HelpText = StringTable.LookupString(289740)
        ' Both pages show the same help text.
        FieldsPage.HelpText = IntroPage.HelpText
    End Sub

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub GenerateWizard_KeyDown(ByVal sender As System.Object, ByVal ex As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case ex.KeyCode
            Case System.Windows.Forms.Keys.F1
                HtmlHelpNative.HTML_Help(Me.Handle.ToInt32, StringTable.LookupString(289322))
        End Select
    End Sub
    Private Sub GenerateWizard_HelpClick() Handles MainWizard.HelpClick
        HtmlHelpNative.HTML_Help(Me.Handle.ToInt32, StringTable.LookupString(289322))
    End Sub

    Private Sub Wizard1_CancelClick() Handles MainWizard.CancelClick
        ' Only an explicit Yes closes the form; any other answer leaves the wizard as it was.
        Dim ret As [MsgBoxResult] = MsgBox(StringTable.LookupString(248152), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, StringTable.LookupString(248237))

        If ret <> MsgBoxResult.Yes Then Exit Sub
        Me.Close()
    End Sub
    ''' <summary>
    ''' Leaving FieldsPage enables Finish on whatever page is current after the move.
    ''' </summary>
    Private Sub Wizard1_OnMoveNext(ByVal currentPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        If currentPage Is FieldsPage Then
            Call Wizard_Third()
        End If

    End Sub
    ''' <summary>
    ''' Runs the export and closes the wizard. The map and document are fetched before the Try so
    ''' the Finally block can release them.
    ''' </summary>
    Private Sub Wizard1_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = SharedState.MxApplication

        Dim pMxdoc As IMxDocument
        Dim pMap As IMap
        Dim errString As String
        Dim pNewFC As IFeatureClass
        pMxdoc = pApp.Document
        pMap = pMxdoc.FocusMap

        ' Any exception shows a message and leaves the wizard open; the Finally block still
        ' releases the COM references.
        Try
            '--------------------------------------------
            'Initial
            '--------------------------------------------
            Dim pTitle As String = Me.Text
            Dim pAttr As String = TypeComboBox.Text
            Dim pTextFile As String = txtSource.Text
            Dim pClassPath As String = pNewFCLoc.fullName
            '--------------------------------------------
            'Existing class is to be replaced
            '--------------------------------------------
            If pNewFCLoc.classReplace = True Then
                ' When replacement was chosen, the old class is deleted before anything is
                ' created. If the delete fails, a red message appears, the result path is cleared
                ' and the handler returns before the export.
                If Not SharedState.DeleteExistingClass(pNewFCLoc.locationPath, pNewFCLoc.baseName, pNewFCLoc.locationCategory) Then
                    MainWizard.labDescription.Text = StringTable.LookupString(248262) & pNewFCLoc.fullName & StringTable.LookupString(248297)
                    MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If
            Dim pClose As Boolean = CloseCheckBox.Checked
            ' The delimiter is guessed again from the file here rather than kept from the
            ' attribute step. It comes from the same function, so it matches as long as the file
            ' is unchanged.
            Dim pDelimiter As String = GuessDelimiter(txtSource.Text)
            Dim pOption As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Dim pField As Boolean = AttachCheckBox.Checked
            ' If the grid cannot be turned into a schema (a blank name, a non-numeric width or any
            ' other exception), an error is shown and the export continues without attributes
            ' instead of aborting.
            If pField = True Then
                pOption = pFlexgrid_AttachClassScema()
                If pOption Is Nothing Then
                    Dim pTabelle As String = StringTable.LookupString(289361)
                    Dim pInfoString As String = StringTable.LookupString(289468)

                    Call DialogHelper.ModErrorBox(pTabelle, pInfoString, False)
                    pField = False
                End If
            End If
            errString = String.Empty

            ' Created before the export so its label can be set from the outcome; it is shown
            ' modally only after the export returns.
            Dim statusForm As New ExportStatusForm()
            statusForm.Text = pTitle
            Call DialogHelper.ModErrorBox(StringTable.LookupString(200070), pTitle, True)
            '--------------------------------------------------------
            'Generate Feature Class and add to Actual Dataframe
            '--------------------------------------------------------
            pNewFC = FeatureExporter.FC_CreateTextToFeatureClass(pTextFile, pClassPath, pAttr, pClose, pField, pOption, pDelimiter, pSpatialReference)
            ' A non-null class counts as success and is added as a layer to the focus map; a null
            ' class counts as failure and shows a failure text.
            If pNewFC IsNot Nothing Then
                LayerLookup.LoadFeaturetoMap(pNewFC, pMap)
                statusForm.labInfo.Text = StringTable.LookupString(181610)
                Call DialogHelper.ModErrorBox(StringTable.LookupString(54129), pTitle, True)
                Call DialogHelper.ModErrorBox(StringTable.LookupString(54038), "", False)
            Else
                If errString = String.Empty Then
                    statusForm.labInfo.Text = StringTable.LookupString(248487)
                Else
                    statusForm.labInfo.Text = errString
                End If
                Call DialogHelper.ModErrorBox(StringTable.LookupString(54023), pTitle, True)
                Call DialogHelper.ModErrorBox(StringTable.LookupString(54038), "", False)
            End If

            ' Places the status dialog on the wizard's top-left corner under the same owner. After
            ' it is closed, the wizard closes whether the export succeeded or not.
            statusForm.StartPosition = FormStartPosition.Manual
            statusForm.Left = Me.Left
            statusForm.Top = Me.Top
            statusForm.Owner = Me.Owner
            Dim pntDlg As DialogResult = statusForm.ShowDialog()
            Me.Close()
            Me.Finalize()
        Catch ex As Exception
            MsgBox(StringTable.LookupString(258247) + ex.Message)
        Finally
            Call ArcMapHelper.ReleaseObject(pMxdoc)
            Call ArcMapHelper.ReleaseObject(pMap)
        End Try

    End Sub
    ''' <summary>
    ''' The target location can only be chosen after a source file exists.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click

        If txtSource.Text = vbNullString Then
            Dim ret As [MsgBoxResult] = MsgBox(StringTable.LookupString(289505), MsgBoxStyle.OkOnly, StringTable.LookupString(148))
            Exit Sub
        End If


        '------------------------------------------------------------
        ' Location of the new feature class
        '----------------------------------------------------------
        Dim pLocation As String = StringTable.LookupString(289564)

        ' On success the full name is shown. On cancel or failure the box is cleared, which makes
        ' ActivateButtons disable Next.
        If SharedState.FC_Location(pLocation, pNewFCLoc, Me) = True Then
            txtResult.Text = pNewFCLoc.fullName
        Else
            txtResult.Text = String.Empty
        End If

        Call ActivateButtons()
    End Sub

    ''' <summary>
    ''' Next is enabled only when the source path, a selected type and a result path are all
    ''' present. The checks run in that order, and the first one that fails sets Next to disabled
    ''' and returns.
    ''' </summary>
    Private Sub ActivateButtons()

        If txtSource.Text = vbNullString Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If TypeComboBox.SelectedIndex < 0 Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If txtResult.Text = vbNullString Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        MainWizard.CurrentPage.NextEnabled = True
    End Sub
    ''' <summary>
    ''' Sends each typed character through ArcMapHelper.GetNumericKey with False as its third
    ''' argument. A True result marks the key as handled, so the character is dropped.
    ''' </summary>
    Private Sub GenerateNameResult_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim txt As TextBox = eventSender
        Dim KeyChar As Char = eventArgs.KeyChar
        eventArgs.Handled = ArcMapHelper.GetNumericKey(txt, KeyChar, False)
    End Sub

    Private Sub lstOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Call Wizard_Third()

    End Sub

    ''' <summary>
    ''' Called after the fields page is left and after each overlay list choice. It only ever
    ''' enables Finish and never disables it.
    ''' </summary>
    Private Sub Wizard_Third()
        MainWizard.CurrentPage.FinishEnabled = True

    End Sub
    ''' <summary>
    ''' Handles a click on a grid cell. It records the clicked cell and its row's name and type,
    ''' hides both overlay lists, and shows OptionListBox over the cell only when column 1 of a
    ''' named row is clicked. Any exception is swallowed, so a failed click leaves the lists hidden.
    ''' </summary>
    Private Sub pFlexGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FieldGrid.CellClick
        Dim pRect As System.Drawing.Rectangle
        Try

            ' Row index -1 is the column header row, which has no cells to edit.
            If e.RowIndex = -1 Then Exit Sub

            ' These first values are placeholders. They are recomputed below once the cell's
            ' display rectangle is known.
            Dim pLeft As Integer = MainWizard.Left + FieldsPage.Left + FieldGrid.Left + pRect.Left
            Dim pTop As Integer = MainWizard.Top + FieldsPage.Top + FieldGrid.Top + pRect.Top
            Dim pSize As System.Drawing.Size = FieldGrid(e.ColumnIndex, e.RowIndex).Size

            Dim pLineWidth As Integer = pSize.Width
            '-------------------------------------------------------------------
            Dim pFG_Column_Text As String = String.Empty
            ' The same four type strings are tested in lstOptions_Click1, chkAtt_Click and
            ' pFlexgrid_AttachClassScema, so all of these places must stay in step.
            Dim typeNames As String() = New String(3) {StringTable.LookupString(68402), StringTable.LookupString(68437), StringTable.LookupString(68428), StringTable.LookupString(68415)}
            '-------------------------------------------------------------------
            pFG_Column = e.ColumnIndex
            pFG_Row = e.RowIndex
            '-------------------------------------------------------------------
            pFG_RowName = String.Empty
            pFG_RowType = String.Empty
            If FieldGrid(0, pFG_Row).Value IsNot Nothing Then
                pFG_RowName = FieldGrid(0, pFG_Row).Value.ToString
            End If


            If FieldGrid(1, pFG_Row).Value IsNot Nothing Then
                pFG_RowType = FieldGrid(1, pFG_Row).Value.ToString
            End If
            '------------------------------------------------------------------

            pFG_Column_Text = String.Empty
            ' The clicked cell's current text, used to preselect the list entry.
            If FieldGrid(pFG_Column, pFG_Row).Value IsNot Nothing Then
                pFG_Column_Text = FieldGrid(pFG_Column, pFG_Row).Value.ToString
            End If

            '-------------------------------------------------------------------
            OptionListBox.Visible = False
            FieldListBox.Visible = False
            '-------------------------------------------------------------------

            If Len(Trim(pFG_RowName)) = 0 Then
                ' A row whose name is blank after trimming gets no drop-down. Its columns 2 and 3
                ' are also locked by Flex_KeyPress.
                Exit Sub
            End If
            '-------------------------------------------------------------------

            If pFG_Row > -1 Then
                OptionListBox.Visible = False

                ' The list box's position is the sum of the wizard, page and grid offsets plus the
                ' cell's visible rectangle; True clips that rectangle to the part that is shown.
                pRect = FieldGrid.GetCellDisplayRectangle(pFG_Column, pFG_Row, True)
                pLeft = MainWizard.Left + FieldsPage.Left + FieldGrid.Left + pRect.Left
                pTop = MainWizard.Top + FieldsPage.Top + FieldGrid.Top + pRect.Top
                pSize = FieldGrid(pFG_Column, pFG_Row).Size


                pLineWidth = pSize.Width


                ' Only the type column gets a drop-down. Column 2 has an empty case, and all other
                ' columns are edited in place through Flex_KeyPress.
                Select Case pFG_Column
                    Case 1
                        '-------------------------------------------------------------------
                        With Me.OptionListBox
                            .DataSource = typeNames
                            ' Fifteen pixels per item, so the four type names give a 60-pixel list
                            ' with no scrolling.
                            Dim pHEIGHT As Integer = .Items.Count * 15 'Sets height of control.
                            .Location = New System.Drawing.Point(pLeft, pTop) 'Move to new location.
                            .Width = pLineWidth
                            .Height = pHEIGHT
                            .SelectedItem = pFG_Column_Text
                            .Visible = True
                        End With
                    Case 2
                End Select

            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Writes the chosen type into the remembered cell. For three of the four types it also clears
    ''' column 3, because only the fourth type keeps a value there (see Flex_KeyPress and
    ''' pFlexgrid_AttachClassScema).
    ''' </summary>
    Private Sub lstOptions_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionListBox.Click
        'Assign the list value to the cell.
        FieldGrid(pFG_Column, pFG_Row).Value = OptionListBox.Text

        If OptionListBox.Text = StringTable.LookupString(68402) Or OptionListBox.Text = StringTable.LookupString(68437) Or OptionListBox.Text = StringTable.LookupString(68428) Then
            FieldGrid(3, pFG_Row).Value = String.Empty
        End If
        OptionListBox.Visible = False
        Call Wizard_Third()

    End Sub
    ''' <summary>
    ''' Copies the chosen entry into the remembered cell, hides the list and enables Finish.
    ''' </summary>
    Private Sub lstFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FieldListBox.Click


        FieldGrid(pFG_Column, pFG_Row).Value = FieldListBox.Text
        FieldListBox.Visible = False
        Call Wizard_Third()

    End Sub

    ''' <summary>
    ''' The grid reuses one TextBox editing control across cells. Removing the handler before adding
    ''' it keeps exactly one Flex_KeyPress subscription, so the filter does not run twice per key.
    ''' Editors that are not TextBoxes get no filter.
    ''' </summary>
    Private Sub pFlexgrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles FieldGrid.EditingControlShowing
        'Otherwise our code doesn't work.
        If (TypeOf e.Control Is TextBox) Then

            'We remove the attached event before adding the event for the current cell edit.
            'this will avoid the double execution of the function.
            RemoveHandler DirectCast(e.Control, TextBox).KeyPress, New KeyPressEventHandler(AddressOf Flex_KeyPress)
            AddHandler DirectCast(e.Control, TextBox).KeyPress, New KeyPressEventHandler(AddressOf Flex_KeyPress)

        End If
    End Sub
    ''' <summary>
    ''' Chooses the filter from pFG_Column, which is the column of the most recent click, not from
    ''' the sender. Columns 0 and 1 use the field-name filter, columns 2 and 3 use GetKeyAscii, and
    ''' a blank row name suppresses every key in columns 2 and 3.
    ''' </summary>
    Private Sub Flex_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim txt As TextBox = sender
        Dim KeyChar As Char = e.KeyChar
        If pFG_Column = 0 Then
            'Value0
            e.Handled = ArcMapHelper.FieldNameKeyPress(txt, KeyChar)
        ElseIf pFG_Column = 2 Then
            'Value
            If Len(Trim(pFG_RowName)) = 0 Then
                e.Handled = True
                Exit Sub
            End If
            e.Handled = ArcMapHelper.GetKeyAscii(txt, KeyChar)
        ElseIf pFG_Column = 3 Then
            If Len(Trim(pFG_RowName)) = 0 Then
                e.Handled = True
                Exit Sub
            End If
            ' Column 3 takes input only for types 70659 or 68415. For any other type every key is
            ' marked as handled and dropped.
            If pFG_RowType = StringTable.LookupString(70659) Or pFG_RowType = StringTable.LookupString(68415) Then
                e.Handled = ArcMapHelper.GetKeyAscii(txt, KeyChar)
            Else
                e.Handled = True
            End If
        ElseIf pFG_Column = 1 Then
            'Value
            e.Handled = ArcMapHelper.FieldNameKeyPress(txt, KeyChar)
        End If

    End Sub

    ''' <summary>
    ''' An empty path (the picker returned nothing) only disables Preview; the controls already
    ''' shown stay visible.
    ''' </summary>
    Private Sub cmdSource_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSource.Click
        txtSource.Text = SharedState.PickTextFile(StringTable.LookupString(289597), Me)

        If txtSource.Text <> vbNullString Then
            PreviewButton.Enabled = True
            labS1.Visible = True

            ' Presets the combo text to its first entry each time a file is picked.
            TypeComboBox.Text = StringTable.LookupString(9340)
            ReferenceGroup.Visible = True
            TypeComboBox.Visible = True
            labS2.Visible = True
            txtResult.Visible = True

            cmdResultShape.Visible = True
        Else
            PreviewButton.Enabled = False
        End If
        Call ActivateButtons()
    End Sub
    ''' <summary>
    ''' Shows the close option only for entries 9173, 142469 and 142486. Finish reads
    ''' CloseCheckBox.Checked even while the box is hidden, so a tick left over from an earlier type
    ''' is still passed on.
    ''' </summary>
    Private Sub cmbEdge_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TypeComboBox.SelectedIndexChanged
        If TypeComboBox.Text = StringTable.LookupString(9173) Or TypeComboBox.Text = StringTable.LookupString(142469) Or TypeComboBox.Text = StringTable.LookupString(142486) Then
            CloseCheckBox.Visible = True
        Else
            CloseCheckBox.Visible = False
        End If

        Call ActivateButtons()
    End Sub
    ''' <summary>
    ''' Shows the file's head in a modal preview window and disposes it once closed.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PreviewButton.Click
        Dim pView As New PreviewForm

        pView.txtPreview.Text = ReadPreviewText(txtSource.Text)

        Dim pntDlg As DialogResult = pView.ShowDialog()
        pView.Dispose()
    End Sub

    ''' <summary>
    ''' Skips leading blank lines, then appends up to 26 lines (iterations 0 to 25), each followed
    ''' by the separator from entry 175461. A null line (end of file) is appended as an empty string
    ''' plus the separator before the loop exits. For example, a three-line file gives three lines
    ''' plus one trailing separator. A missing file shows a message and returns an empty string.
    ''' </summary>
    Private Function ReadPreviewText(ByVal pPath As String) As String
        Dim File_Data_1 As String
        Dim File_Data_2 As String = String.Empty
        Dim sFile As TextReader
        Dim iIn As Integer


        Try

            If My.Computer.FileSystem.FileExists(pPath) = True Then
                ' Check for an existing file
                sFile = New StreamReader(pPath) ' Open the File 

                File_Data_1 = sFile.ReadLine()

                ' The message appears only when the file ends after at least one blank line. An
                ' empty file skips this loop and yields a single separator.
                If Len(File_Data_1) = 0 Then
                    'Wait while if there is an Blank 
                    Do While Len(File_Data_1) = 0 And Not File_Data_1 Is Nothing

                        File_Data_1 = sFile.ReadLine() ' Read in a line 
                        If File_Data_1 Is Nothing Then
                            Dim ret As [MsgBoxResult] = MsgBox(StringTable.LookupString(289628), MsgBoxStyle.OkOnly)
                            ReadPreviewText = ""
                        End If

                    Loop
                Else
                    'Ist Ok
                End If


                For iIn = 0 To 25

                    File_Data_2 += File_Data_1 + StringTable.LookupString(175461)
                    If File_Data_1 Is Nothing Then
                        Exit For
                    End If
                    File_Data_1 = sFile.ReadLine()

                Next
            Else
                ' If not found
                Dim ret As [MsgBoxResult] = MsgBox(StringTable.LookupString(289683), MsgBoxStyle.OkOnly)
                ReadPreviewText = ""
            End If

            ReadPreviewText = File_Data_2
        Catch
            ReadPreviewText = String.Empty
        Finally
            ' sFile stays Nothing when the file is missing or the open fails, so the close is
            ' skipped in that case.
            If sFile IsNot Nothing Then sFile.Close()
        End Try

    End Function

    ''' <summary>
    ''' Asks for the spatial reference of the new class, starting from the map's own reference.
    ''' </summary>
    Private Sub cmdSRef_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReferenceButton.Click
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        'Mache eine Referenz
        pApp = SharedState.MxApplication

        Dim pMxdoc As IMxDocument
        Dim pMap As IMap
        pMxdoc = pApp.Document
        pMap = pMxdoc.FocusMap

        Dim pTempSpatialReference As ISpatialReference = pMap.SpatialReference
        Try


            ' A map without a reference is replaced by an unknown coordinate system, so the picker
            ' always gets an object whose precision flags can be read.
            If pTempSpatialReference Is Nothing Then ' Wenn nichts raus kommt 
                pTempSpatialReference = New UnknownCoordinateSystemClass


            End If

            ' The picker is seeded with the start reference's XY, Z and M precision flags.
            pSpatialReference = ArcMapHelper.PickSpatialReference(pTempSpatialReference, pTempSpatialReference.HasXYPrecision, pTempSpatialReference.HasZPrecision, pTempSpatialReference.HasMPrecision, Me.Handle.ToInt32)

            If Not pSpatialReference Is Nothing Then
                ReferenceLabel.Text = pSpatialReference.Name
            Else
                ' When the picker returns nothing, the map's reference (or the unknown one) is
                ' kept and the label stays unchanged. After this handler completes,
                ' pSpatialReference is set.
                pSpatialReference = pTempSpatialReference
            End If
            Call ActivateButtons()

        Catch ex As Exception
            MsgBox(StringTable.LookupString(258247) + ex.Message)
            Exit Sub
        Finally

            Call ArcMapHelper.ReleaseObject(pMxdoc)
            Call ArcMapHelper.ReleaseObject(pMap)

        End Try


    End Sub
    ''' <summary>
    ''' Returns one of three codes: 144104, 144115 or 217414. BuildFieldMap maps these to the split
    ''' strings 66437, 67101 and 119758. A missing file, a file with only blank lines, or any
    ''' exception returns 144104.
    ''' </summary>
    Private Function GuessDelimiter(ByVal pPath As String) As String
        Dim L2 As Integer
        Dim sMinfo As FileInfo = New FileInfo(pPath)
        Dim stringReader As StreamReader = Nothing
        Try
            '------------------------------------------------------------
            Dim line As String
            Dim oString() As String

            Dim i As Integer

            Dim L0 As Integer
            Dim L1 As Integer

            Dim M0 As Long
            Dim M1 As Long
            Dim M2 As Long
            '------------------------------------------------------------
            If sMinfo.Exists = True Then
                stringReader = sMinfo.OpenText()
                line = stringReader.ReadLine()

                ' Leading blank lines are skipped. If the file ends while still blank, the first
                ' code is returned without counting anything.
                If Len(line) = 0 Then
                    Do While Len(line) = 0 And Not stringReader.EndOfStream
                        line = stringReader.ReadLine()
                        If Len(line) = 0 And stringReader.EndOfStream = True Then
                            GuessDelimiter = StringTable.LookupString(144104)
                            Exit Function
                        End If 'Next Record
                    Loop
                End If
                '----------------------------------------------------------------
                ' Count the delimiters of the first lines
                L0 = 0
                L1 = 0

                ' Looks at up to 101 lines (i from 0 to 100), or fewer if the file ends first.
                For i = 0 To 100
                    If line Is Nothing Then
                        Exit For
                    End If
                    '------------------------------------------------------------------------------------------
                    'Entfernt die Leer 
                    'Teilt die Linie mit den drei Trennzeichen
                    line = ArcMapHelper.RemoveSpaces(line)
                    ' UBound of each split is the number of times that candidate occurs in the
                    ' line. For example, a line with two of the second candidate and none of the
                    ' others gives M0=0, M1=2, M2=0.
                    oString = Split(line, StringTable.LookupString(66437))
                    M0 = UBound(oString)
                    oString = Split(line, StringTable.LookupString(67101))
                    M1 = UBound(oString)
                    oString = Split(line, StringTable.LookupString(119758))
                    M2 = UBound(oString)

                    ' Lines containing no candidate at all take no part in the vote.
                    If M0 = 0 And M1 = 0 And M2 = 0 Then

                    Else
                        ' When the locale's decimal separator equals the first candidate, its
                        ' count is zeroed, so decimal numbers cannot make it win.
                        If ArcMapHelper.GetDecimalSeparator() = StringTable.LookupString(66437) Then
                            M0 = 0
                        End If
                        'Check for the Bigger Value
                        If M0 > M1 Then
                            If M0 > M2 Then
                                L0 = L0 + 1
                            Else
                                L2 = L2 + 1
                            End If
                        ElseIf M1 > M2 Then
                            L1 = L1 + 1
                        Else
                            L2 = L2 + 1
                        End If
                    End If

                    line = stringReader.ReadLine()

                Next i
            Else
                '' If not found
                GuessDelimiter = StringTable.LookupString(144104)
                Exit Function
            End If

            ' The first two candidates win only with a strict majority over the following ones.
            ' Every tie, including no votes at all, returns the third code.
            If L0 > L1 Then
                If L0 > L2 Then
                    GuessDelimiter = StringTable.LookupString(144104)
                Else
                    GuessDelimiter = StringTable.LookupString(217414)
                End If
            Else
                If L1 > L2 Then
                    GuessDelimiter = StringTable.LookupString(144115)

                Else

                    GuessDelimiter = StringTable.LookupString(217414)
                End If
            End If
        Catch
            GuessDelimiter = StringTable.LookupString(144104)
        Finally
            If stringReader IsNot Nothing Then stringReader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns the first non-blank line with spaces removed as the header. Through pWert it hands
    ''' back the line right after the header, not skipping blank lines, also with spaces removed. A
    ''' missing file, an all-blank file or an exception returns an empty string and leaves pWert as
    ''' passed in.
    ''' </summary>
    Private Function Wizard_LD_FindAttribute_G(ByVal pPath As String, ByRef pWert As String) As String
        Dim pLD_FileInfo As FileInfo = New FileInfo(pPath)
        Dim sFile As StreamReader = Nothing

        Try
            Dim File_Data_1 As String

            If pLD_FileInfo.Exists = True Then
                sFile = pLD_FileInfo.OpenText ' Check for an existing file

                '--------------------------------
                'Gehe zur Zeile die Headers Informationen trägt.
                '--------------------------------
                File_Data_1 = sFile.ReadLine()
                If Len(File_Data_1) = 0 Then
                    'Wait while if there is an Blank 
                    Do While Len(File_Data_1) = 0 And Not sFile.EndOfStream
                        File_Data_1 = sFile.ReadLine() ' Read in a line 
                    Loop
                    If Len(File_Data_1) = 0 Then
                        Wizard_LD_FindAttribute_G = String.Empty
                        Exit Function
                    End If
                End If

                '--------------------------------
                'Gehe  die erste Zeile
                '--------------------------------
                pWert = sFile.ReadLine()
                '----------------------
                'Entfernt die Leer 
                '----------------------

                File_Data_1 = ArcMapHelper.RemoveSpaces(File_Data_1)
                pWert = ArcMapHelper.RemoveSpaces(pWert)

                Wizard_LD_FindAttribute_G = File_Data_1
                Exit Function
            End If
            Wizard_LD_FindAttribute_G = String.Empty
        Catch
            Wizard_LD_FindAttribute_G = String.Empty
        Finally
            If sFile IsNot Nothing Then sFile.Close()
        End Try
    End Function


    ''' <summary>
    ''' On checking, rebuilds FieldGrid from the file's header and first data line and shows it. If
    ''' BuildFieldMap fails, the checkbox is unticked and nothing is shown. Unchecking only hides
    ''' the grid; its rows stay in place, and Finish then ignores them because it reads the
    ''' checkbox.
    ''' </summary>
    Private Sub chkAtt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AttachCheckBox.Click
        Dim pDecimal As String
        Dim pString As String
        Dim pValue2 As String
        Dim pSecondLine As String = String.Empty
        pDecimal = ArcMapHelper.GetDecimalSeparator()
        Dim pFields As Dictionary(Of String, String)
        Dim pKey As String
        Dim pDelimiter As String
        Dim pHeader As String
        Dim pCounter As Integer
        If AttachCheckBox.Checked = True Then

            pDelimiter = GuessDelimiter(txtSource.Text)
            pHeader = Wizard_LD_FindAttribute_G(txtSource.Text, pSecondLine)
            pFields = BuildFieldMap(pHeader, pSecondLine, pDelimiter)
            If pFields IsNot Nothing Then
                ' Rows are added in the dictionary's enumeration order. pCounter runs alongside as
                ' the row index, which only holds because the grid was cleared first.
                FieldGrid.Rows.Clear()
                pCounter = 0
                For Each pKey In pFields.Keys
                    FieldGrid.Rows.Add()
                    pString = pKey
                    pValue2 = pFields(pKey)
                    ' Entry 289712 is the marker BuildFieldMap stores when the header and data
                    ' line have different column counts. Such columns default to the first type.
                    If pValue2 = StringTable.LookupString(289712) Then
                        ' pFG_RowType is used as scratch here. After filling, it holds the
                        ' last row's type until the next cell click, and Flex_KeyPress reads it.
                        pFG_RowType = StringTable.LookupString(68402)
                        FieldGrid(2, pCounter).Value = StringTable.LookupString(258320)
                    ElseIf IsNumeric(pValue2) Then
                        If InStr(pValue2, pDecimal) > 0 Then
                            pFG_RowType = StringTable.LookupString(68415)
                            FieldGrid(3, pCounter).Value = 2
                            FieldGrid(2, pCounter).Value = StringTable.LookupString(258320)
                        ElseIf Len(pValue2) > 5 Then
                            pFG_RowType = StringTable.LookupString(68428)
                            FieldGrid(2, pCounter).Value = StringTable.LookupString(258320)
                        Else
                            pFG_RowType = StringTable.LookupString(68437)
                            FieldGrid(2, pCounter).Value = StringTable.LookupString(177188)
                        End If
                    Else
                        pFG_RowType = StringTable.LookupString(68402)
                        FieldGrid(2, pCounter).Value = StringTable.LookupString(258320)
                    End If
                    'Field name
                    FieldGrid(0, pCounter).Value = pString
                    'Field type
                    FieldGrid(1, pCounter).Value = pFG_RowType
                    pCounter = pCounter + 1
                Next
            Else
                AttachCheckBox.Checked = False
                Exit Sub
            End If

            labFields.Visible = True

            FieldGrid.Visible = True

        Else
            labFields.Visible = False

            FieldGrid.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Maps each header column to a unique, shortened field name. The value is the sample from the
    ''' first data line, or marker 289712 when the two lines split into different column counts.
    ''' Returns Nothing on any exception.
    ''' </summary>
    Friend Function BuildFieldMap(ByVal pHeader As String, ByVal pFirstLine As String, ByVal pDelimiter As String) As Dictionary(Of String, String)
        Dim columnCountsMatch As Boolean
        Dim i As Integer
        Dim la As Long
        Dim fieldMap As New Dictionary(Of String, String)

        Try
            Dim oString() As String
            Dim oString1() As String
            Dim pField As String, pFieldClass As String
            '---------------------------------
            ' Check delimiter 
            '-------------------------------
            If pDelimiter = StringTable.LookupString(144104) Then
                ' The delimiter code is turned back into the split string here. Any code other
                ' than the first two falls through to the third split string.
                oString = Split(pHeader, StringTable.LookupString(66437))
                oString1 = Split(pFirstLine, StringTable.LookupString(66437))
            ElseIf pDelimiter = StringTable.LookupString(144115) Then
                oString = Split(pHeader, StringTable.LookupString(67101))
                oString1 = Split(pFirstLine, StringTable.LookupString(67101))
            Else
                oString = Split(pHeader, StringTable.LookupString(119758))
                oString1 = Split(pFirstLine, StringTable.LookupString(119758))
            End If

            If UBound(oString) <> UBound(oString1) Then
                columnCountsMatch = False
            Else
                columnCountsMatch = True
            End If

            ' Header names have their spaces stripped before they are shortened and checked for
            ' uniqueness.
            For i = 0 To UBound(oString)
                pFieldClass = oString(i)
                pFieldClass = ArcMapHelper.RemoveSpaces(pFieldClass)
                ' Names over ten characters keep their first ten, with 67168 replaced by 67104.
                ' For example, ABCDEFGHIJKL becomes ABCDEFGHIJ, and a later column with the same
                ' first ten characters becomes ABCDEFGH1.
                If Len(pFieldClass) > 10 Then
                    pField = Microsoft.VisualBasic.Left(pFieldClass, 10)
                    If InStr(pField, StringTable.LookupString(67168)) <> 0 Then pField = Replace(pField, StringTable.LookupString(67168), StringTable.LookupString(67104))

                    If fieldMap.ContainsKey(pField) Then
                        'Attribute name should be unique. If it has already been used, add a numeric suffix.
                        la = 1
                        Do While fieldMap.ContainsKey(pField)
                            ' Each suffixed name is the first eight characters plus a counter. The
                            ' loop stops once the counter passes 98; if that last candidate still
                            ' exists, the Add below throws and the whole map comes back as
                            ' Nothing.
                            pField = Replace(Microsoft.VisualBasic.Left(pFieldClass, 8), StringTable.LookupString(67168), StringTable.LookupString(67104)) & la
                            la = la + 1
                            If la > 98 Then Exit Do
                        Loop
                    End If
                Else
                    ' Three reserved names, compared in upper case, are renamed before truncation:
                    ' entries 213652 and 66499 both become 143798, and 213641 becomes 289723.
                    If UCase(pFieldClass) = StringTable.LookupString(213652) Then
                        pFieldClass = StringTable.LookupString(143798)
                    ElseIf UCase(pFieldClass) = StringTable.LookupString(66499) Then
                        pFieldClass = StringTable.LookupString(143798)
                    ElseIf UCase(pFieldClass) = StringTable.LookupString(213641) Then
                        pFieldClass = StringTable.LookupString(289723)
                    End If

                    ' Names of ten characters or fewer are cut to eight, leaving room for a
                    ' suffix. For example, a second column named STATION becomes STATION1.
                    If Len(pFieldClass) > 8 Then pFieldClass = Microsoft.VisualBasic.Left(pFieldClass, 8)
                    pField = pFieldClass
                    If InStr(pField, StringTable.LookupString(67168)) <> 0 Then pField = Replace(pField, StringTable.LookupString(67168), StringTable.LookupString(67104))

                    If fieldMap.ContainsKey(pField) Then
                        'Attribute name should be unique. If it has already been used, add a numeric suffix.
                        la = 1
                        Do While fieldMap.ContainsKey(pField)
                            pField = Replace(pFieldClass, StringTable.LookupString(67168), StringTable.LookupString(67104)) & la
                            la = la + 1
                            If la > 98 Then Exit Do
                        Loop
                    End If
                End If
                If columnCountsMatch = True Then
                    ' The data value is indexed by header position. This is only done when the
                    ' counts match, so i is always in range for oString1.
                    fieldMap.Add(pField, oString1(i))
                Else
                    fieldMap.Add(pField, StringTable.LookupString(289712))
                End If


            Next

            BuildFieldMap = fieldMap
        Catch
            BuildFieldMap = Nothing
        Finally
            ' Clears only the local variable. The dictionary was already assigned as the result,
            ' so the caller still receives it.
            fieldMap = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns every grid row into a name-to-format entry of the form type, separator, width,
    ''' separator, decimals, all joined by entry 66437. A row with a null or blank name shows a
    ''' message and returns Nothing; Finish treats that as "no attributes".
    ''' </summary>
    Private Function pFlexgrid_AttachClassScema() As Dictionary(Of String, String)
        '*********************************************
        'Attaches a Format to the New Columns
        '**********************************************
        Dim pMessage As String = String.Empty
        Dim pKey As Integer
        Dim pString As String,
            pType As String,
            pValue1 As String,
            pValue2 As String
        Dim pNewFC As New Dictionary(Of String, String)

        Try
            pMessage = String.Empty
            For pKey = 0 To FieldGrid.RowCount - 1

                If FieldGrid.Rows(pKey).Cells(0).Value Is Nothing Then
                    Dim ret As [MsgBoxResult] = MsgBox(StringTable.LookupString(213682), MsgBoxStyle.OkOnly, StringTable.LookupString(148))
                    Return Nothing
                End If

                pValue1 = FieldGrid.Rows(pKey).Cells(0).Value.ToString

                If Len(Trim(pValue1)) > 0 Then
                    ' A null type cell throws here. The Catch then returns Nothing, and the whole
                    ' schema is dropped.
                    pType = FieldGrid.Rows(pKey).Cells(1).Value.ToString

                    ' A missing or empty width or decimals cell is replaced by the default from
                    ' entry 74181.
                    If FieldGrid.Rows(pKey).Cells(2).Value IsNot Nothing Then
                        If Len(FieldGrid.Rows(pKey).Cells(2).Value) = 0 Then
                            pValue2 = StringTable.LookupString(74181)
                        Else
                            pValue2 = FieldGrid.Rows(pKey).Cells(2).Value.ToString
                        End If
                    Else
                        pValue2 = StringTable.LookupString(74181)
                    End If

                    If FieldGrid.Rows(pKey).Cells(3).Value IsNot Nothing Then
                        If Len(FieldGrid.Rows(pKey).Cells(3).Value) = 0 Then
                            pString = StringTable.LookupString(74181)
                        Else
                            pString = FieldGrid.Rows(pKey).Cells(3).Value.ToString
                        End If
                    Else
                        pString = StringTable.LookupString(74181)
                    End If
                    '-----------------------------------------------------------------

                    Select Case (pType)
                        Case StringTable.LookupString(68402), StringTable.LookupString(68428), StringTable.LookupString(68437)
                            ' CInt throws on a non-numeric width, which also ends in Nothing. A
                            ' width of zero or less is replaced by entry 258320.
                            If CInt(pValue2) <= 0 Then pValue2 = StringTable.LookupString(258320)
                        Case StringTable.LookupString(68415)
                            If CInt(pValue2) <= 0 Then pValue2 = StringTable.LookupString(258320)
                            ' Decimals must stay below the width. For example, width 10 with
                            ' decimals 12 gives 12 > 9, so the decimals are reset to the default.
                            If CInt(pString) > CInt(pValue2) - 1 Then
                                pString = StringTable.LookupString(74181)
                            End If
                        ' An unknown type shows a message, but the row is still added with that
                        ' type.
                        Case Else
                            pMessage = StringTable.LookupString(70372) & pValue1 & StringTable.LookupString(258325)
                            Call DialogHelper.ModErrorBox(StringTable.LookupString(62918) & pMessage, StringTable.LookupString(49300), False)
                    End Select 'Check for the Key and Type

                    '-----------------------------------------------
                    'Check and send to the dictionary
                    '-------------------------------------------------
                    Dim elems() As String = New String(4) {pType, StringTable.LookupString(66437), pValue2, StringTable.LookupString(66437), pString}


                    Dim elemString As String = String.Concat(elems)
                    ' For duplicate names the first row is kept, and each later duplicate only
                    ' produces a message.
                    If Not pNewFC.ContainsKey(pValue1) Then
                        pNewFC.Add(pValue1, elemString)
                    Else
                        pMessage = StringTable.LookupString(70372) & pValue1 & StringTable.LookupString(258378)
                        Call DialogHelper.ModErrorBox(StringTable.LookupString(62918) & pMessage, StringTable.LookupString(49300), False)
                    End If
                    '-----------------------------------------------

                Else
                    Dim ret As [MsgBoxResult] = MsgBox(StringTable.LookupString(213682), MsgBoxStyle.OkOnly, StringTable.LookupString(148))
                    Return Nothing
                End If

            Next 'Check for each valid Field

            Return pNewFC

        Catch
            Return Nothing
        End Try
    End Function



End Class
End Namespace
