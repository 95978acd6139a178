Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports App.GraphicElements

Namespace SelleNex
''' <summary>
''' A two-page wizard. Page one collects the output name, description, file, feature scope and the
''' number of decimal places. Page two edits one LayersTable row per layer. Settings the grid
''' does not show live in layers under the layer name, so a row and its entry are always matched by
''' that name.
''' </summary>
Public Class ExportToGoogleWizard
    Dim state As SharedState.WorkspaceInfo
    ''' <summary>
    ''' Layer settings keyed by layer name. getAllLayers adds one ArcMapHelper.LayerExportOptions
    ''' for each listed layer, exportLayers replaces each entry with a filled copy, and the grid
    ''' handlers look entries up by the name in column 0. Collection keys must be unique, so each
    ''' name appears once.
    ''' </summary>
    Dim layers As New Collection
    ''' <summary>
    ''' WGS 1984 geographic reference built in the constructor. getAllLayers compares each layer's
    ''' reference against it, and it is the target handed to WriteKMLFeatures for every feature.
    ''' </summary>
    Dim outSpatRef As ISpatialReference2
    ''' <summary>
    ''' Twelve pairs filled in the constructor. Their keys are the same strings as the SymbolList
    ''' item texts, and the table is passed unchanged to WriteKMLSchema for every layer.
    ''' </summary>
    Dim pExcludeDic As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' Column and row of the last clicked cell, set by pFlexGrid_CellClick. The list click
    ''' handlers, pFlexGridSetZValue and ZValueCheck4Text write to or test this cell, so they act on
    ''' whatever cell was clicked last.
    ''' </summary>
    Dim initTabColumn As Integer
    Dim initTabRow As Integer
    ''' <summary>
    ''' Shared with the progress dialog created in exportLayers. writeLayercs polls its Continue
    ''' once per feature, so the dialog's cancel button can stop a layer.
    ''' </summary>
    Dim m_pTrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel = New ESRI.ArcGIS.Display.CancelTracker
    ''' <summary>
    ''' Created in exportLayers before any layer is written. writeLayercs casts it to
    ''' IStepProgressor, so writeLayercs must not run before exportLayers has set it.
    ''' </summary>
    Dim m_progressDlg As IProgressDialog2
    Dim bContinue As Boolean = True
    ''' <summary>
    ''' Set from ConfigReader.cGetLangType in the constructor. While it is False, writeLayercs stops
    ''' each layer after its 101st feature.
    ''' </summary>
    Dim bEZFrom As Boolean
    ''' <summary>
    ''' Set once the feature-limit message has been shown. Later layers in the same wizard are cut
    ''' at the same limit without a further message.
    ''' </summary>
    Dim bExceedLimit As Boolean = False
    Dim intMaxFeature As Integer = 0

    '-------------------------------------------------------
    '  Form
    '-------------------------------------------------------

    Public Sub New()

        'code to load configurations
        System.Windows.Forms.Application.DoEvents()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim layerOK As Collection
        ' The output reference is WGS 1984 with a false origin of (-180, -90) and 1,000,000 units
        ' per degree. That gives a coordinate grid step of 0.000001 degree across the whole
        ' longitude and latitude range.
        Dim geoCoordinateSystem As IGeographicCoordinateSystem
        Dim pSRFact As SpatialReferenceEnvironment = New SpatialReferenceEnvironment
        geoCoordinateSystem = pSRFact.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
        outSpatRef = geoCoordinateSystem
        outSpatRef.SetFalseOriginAndUnits(-180, -90, 1000000)

        layerOK = New Collection
        ' getAllLayers fills the layers collection and the grid's data table as side effects. It
        ' returns Nothing for an empty map, an invalid layer or an exception, and an empty
        ' collection when no visible feature layer is found. Both cases show the same message and
        ' close the form before the rest of the setup runs.
        layerOK = getAllLayers(StringTable.VMsg(155539))
        If layerOK Is Nothing Then
            Dim msgRes As MsgBoxResult = MsgBox(StringTable.VMsg(248718), vbOKOnly, StringTable.VMsg(248777))
            Me.Close()
            Return
        End If

        If layerOK.Count = 0 Then
            MsgBox(StringTable.VMsg(248718), vbOKOnly, StringTable.VMsg(248777))
            Me.Close()
            Return
        End If

        '^! Fill translation table
        pExcludeDic.Add(StringTable.VMsg(120744), StringTable.VMsg(120761))
        ' Dictionary.Add throws on a repeated key, so all twelve key strings must differ for the
        ' constructor to finish.
        pExcludeDic.Add(StringTable.VMsg(120888), StringTable.VMsg(120905))
        pExcludeDic.Add(StringTable.VMsg(121032), StringTable.VMsg(121047))
        pExcludeDic.Add(StringTable.VMsg(121166), StringTable.VMsg(121177))
        pExcludeDic.Add(StringTable.VMsg(60892), StringTable.VMsg(121282))
        pExcludeDic.Add(StringTable.VMsg(9173), StringTable.VMsg(121389))
        pExcludeDic.Add(StringTable.VMsg(60905), StringTable.VMsg(121498))
        pExcludeDic.Add(StringTable.VMsg(121609), StringTable.VMsg(121618))
        pExcludeDic.Add(StringTable.VMsg(121721), StringTable.VMsg(121734))
        pExcludeDic.Add(StringTable.VMsg(121847), StringTable.VMsg(121856))
        pExcludeDic.Add(StringTable.VMsg(121963), StringTable.VMsg(121970))
        pExcludeDic.Add(StringTable.VMsg(122085), StringTable.VMsg(122100))

        '^ Format listview for symbols
        SymbolList.SmallImageList = SymbolImages

        ' Each item text uses the same string id as one pExcludeDic key, in the same order, so a
        ' symbol picked in the grid is always a key of that table. The second argument, 0 to 11,
        ' is the item's image index in SymbolImages.
        Dim SimpleMarkerSymbols As New ListViewItem(StringTable.VMsg(120744), 0)
        Dim SimpleLineSymbols As New ListViewItem(StringTable.VMsg(120888), 1)
        Dim SimpleFillSymbols As New ListViewItem(StringTable.VMsg(121032), 2)
        Dim PictureMarkerSymbols As New ListViewItem(StringTable.VMsg(121166), 3)
        Dim PictureLineSymbols As New ListViewItem(StringTable.VMsg(60892), 4)
        Dim PictureFillSymbols As New ListViewItem(StringTable.VMsg(9173), 5)
        Dim MIL2525bSymbols As New ListViewItem(StringTable.VMsg(60905), 6)
        Dim SIDCSymbols As New ListViewItem(StringTable.VMsg(121609), 7)
        Dim MineralsAndRocksSymbols As New ListViewItem(StringTable.VMsg(121721), 8)
        Dim GeoGasSymbols As New ListViewItem(StringTable.VMsg(121847), 9)
        Dim ArcWatchPictureLineSymbols As New ListViewItem(StringTable.VMsg(121963), 10)
        Dim ArcWatchPictureFillSymbols As New ListViewItem(StringTable.VMsg(122085), 11)

        ' A width of -2 sizes the single column to its header text.
        SymbolList.Columns.Add(StringTable.VMsg(287492), -2, HorizontalAlignment.Left)

        SymbolList.Items.AddRange(New ListViewItem() {SimpleMarkerSymbols, _
                                                      SimpleLineSymbols, _
                                                      SimpleFillSymbols, _
                                                      PictureMarkerSymbols, _
                                                      PictureLineSymbols, _
                                                      PictureFillSymbols, _
                                                      MIL2525bSymbols, _
                                                      SIDCSymbols, _
                                                      MineralsAndRocksSymbols, _
                                                      GeoGasSymbols, _
                                                      ArcWatchPictureLineSymbols, _
                                                      ArcWatchPictureFillSymbols})

        ' With more than five rows, three columns are narrowed. Otherwise the grid shrinks to 20
        ' pixels per row plus 22, so three rows give a height of 82 pixels.
        If LayerGrid.RowCount > 5 Then
            LayerGrid.Columns(0).Width = 85
            LayerGrid.Columns(1).Width = 85
            LayerGrid.Columns(4).Width = 75
        Else
            LayerGrid.Height = LayerGrid.RowCount * 20 + 22
        End If

        LayerGrid.Refresh()

        'get language information to determine fieldnames for 
        bEZFrom = ConfigReader.cGetLangType()

        ResultPage.HelpText = StringTable.VMsg(287515)
        HelpLabel.Text = StringTable.VMsg(282737)

    End Sub
    ''' <summary>
    ''' F1 anywhere on the form opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub ExportToGoogleWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.F1 Then
            HtmlHelpNative.showHTMLHelpTopicID(Handle.ToInt32, StringTable.VMsg(281718))
        End If
    End Sub
    Private Sub ExportToGoogleWizard_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MainWizard.Load
        'reset the wizard width to 680
        MainWizard.Width = 680

        'reset the width of the help panel to 380
        MainWizard.pnlHelp.Width = 380

        'reset the width of the control in the panel:
        MainWizard.labTitle.Width = 360
        MainWizard.labDescription.Width = 360
    End Sub

    'Help button code
    '----------------------------

    Private Sub HelpBtn_Click() Handles MainWizard.HelpClick
        HtmlHelpNative.showHTMLHelpTopicID(Handle.ToInt32, StringTable.VMsg(281718))
    End Sub

    'Cancel button code
    '-------------------------------

    Private Sub CancelBtn_Click() Handles MainWizard.CancelClick
        ' Only a Yes answer closes the form; any other answer keeps the wizard open with its
        ' settings.
        Dim msgRes As MsgBoxResult = MsgBox(StringTable.VMsg(248152), vbQuestion + vbYesNo, StringTable.VMsg(248237))
        If msgRes <> MsgBoxResult.Yes Then Exit Sub
        Me.Close()
    End Sub

    'Wizard Page Events
    '-------------------------------

    Private Sub pgWizard_OnMoveNext(ByVal pagNext As ETwizard.WizardPage) Handles MainWizard.OnMoveNext

        ' Only a move onto the layer page has work to do: Finish is enabled, the help panel
        ' shrinks to 50 pixels and the grid is shown at the top of the page. Moving back restores
        ' the panel to 250 pixels.
        If pagNext Is LayerPage Then
            updateWizardPage2()
            MainWizard.pnlHelp.Height = 50
            LayerPage.HelpText = ""
            LayerPage.Width = 670

            LayerGrid.Top = 10
            LayerGrid.Visible = True
            Exit Sub
        End If
    End Sub

    Private Sub pgWizard_OnMoveBack(ByVal pagBack As ETwizard.WizardPage) Handles MainWizard.OnMoveBack
        MainWizard.pnlHelp.Height = 250
    End Sub

    'Finish button code
    '--------------------------------

    Private Sub FinishBtn_Click() Handles MainWizard.FinishClick
        ' The document and map are fetched only so that the Finally block can release them; the
        ' export itself opens layers by name.
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = SharedState.MxApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Dim pMap As ESRI.ArcGIS.Carto.IMap = pMxDoc.FocusMap

        Try
            Dim wizTitle As String = Me.Text
            Dim strOutputName As String = NameBox.Text
            Dim strOutputDesc As String = DescriptionBox.Text
            Dim strOutputFile As String = txtResult.Text
            Dim strFeatureScope As String = String.Empty

            ' The feature scope chosen on page one.
            ' exportLayers compares it against the same four VMsg values to decide which features
            ' to read.
            If AllOption.Checked = True Then
                strFeatureScope = StringTable.VMsg(125441)
            ElseIf DefaultOption.Checked = True Then
                strFeatureScope = StringTable.VMsg(281749)
            ElseIf SelectedOption.Checked = True Then
                strFeatureScope = StringTable.VMsg(281756)
            ElseIf VisibleOption.Checked = True Then
                strFeatureScope = StringTable.VMsg(281763)
            End If
            Dim intDecimalPlaces As Integer
            ' validateWP1 keeps Next disabled while this box is empty, and its KeyPress handler
            ' filters keys, but CInt still throws on text it cannot convert. The bare Catch below
            ' then ends the click with no message, and the wizard stays open.
            intDecimalPlaces = CInt(Me.PrecisionBox.Text)

            Dim pKml As ExportStatusForm
            Dim err As String = String.Empty

            pKml = New ExportStatusForm
            pKml.Text = wizTitle
            Dim c0 As String
            Dim c1 As String
            Dim c2 As Boolean = True
            c1 = StringTable.VMsg(200070)
            ' A first notice is shown before the export runs; the two notices after it depend on
            ' the result.
            DialogHelper.showMsgBox(c1, wizTitle, c2)

            ' exportLayers gets the grid's table and the layers field by reference and updates the
            ' entries in that collection. It returns False after an exception, whose message it
            ' shows itself, and also after an invalid layer.
            If exportLayers(strOutputName, strOutputDesc, strOutputFile, strFeatureScope, intDecimalPlaces, LayersTable, layers) Then
                pKml.labInfo.Text = StringTable.VMsg(181610)
                c1 = StringTable.VMsg(54129)
                c2 = True
                DialogHelper.showMsgBox(c1, wizTitle, c2)
                c1 = StringTable.VMsg(54038)
                c0 = ""
                c2 = False
                DialogHelper.showMsgBox(c1, c0, c2)

            Else
                pKml.labInfo.Text = StringTable.VMsg(248487)
                c0 = StringTable.VMsg(54023)
                c2 = True
                DialogHelper.showMsgBox(c0, wizTitle, c2)
                c0 = StringTable.VMsg(54038)
                c1 = ""
                c2 = False
                DialogHelper.showMsgBox(c0, c1, c2)
            End If

            ' The result form opens modally at the wizard's position and with the wizard's owner;
            ' the wizard closes only after the result form is dismissed.
            pKml.StartPosition = FormStartPosition.Manual
            pKml.Left = Me.Left
            pKml.Top = Me.Top
            pKml.Owner = Me.Owner

            Dim msgres As DialogResult = pKml.ShowDialog
            Me.Close()
            Me.Finalize()
            Exit Sub

        Catch
            ' Any exception in this block, such as a failed precision conversion, exits without a
            ' message; Finally still releases the document and map.
            Exit Sub
        Finally
            ArcMapHelper.releaseObject(pMxDoc)
            ArcMapHelper.releaseObject(pMap)
        End Try


    End Sub

    ' Form button code
    '------------------------------
    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NameBox.TextChanged
        validateWP1()
    End Sub
    Private Sub txtDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DescriptionBox.TextChanged
        validateWP1()
    End Sub

    Private Sub cmdMatrix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click

        ' Cancelling the save dialog leaves the current path as it was. An OK with an empty name
        ' clears the path, which keeps Next disabled through validateWP1.
        FileSaveDialog.Filter = StringTable.VMsg(281770)
        FileSaveDialog.Title = StringTable.VMsg(281889)
        If FileSaveDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Not FileSaveDialog.FileName = String.Empty Then
                Me.txtResult.Text = FileSaveDialog.FileName
            Else
                Me.txtResult.Text = String.Empty
            End If
        End If

        validateWP1()
    End Sub
    Private Sub txtLabelScale_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles PrecisionBox.KeyPress
        Dim txtBox As TextBox = CType(eventSender, TextBox)
        Dim keyChr As Char = eventArgs.KeyChar
        ' ArcMapHelper.GetKeyAscii decides whether the typed key is rejected; its result goes
        ' straight into Handled.
        eventArgs.Handled = ArcMapHelper.GetKeyAscii(txtBox, keyChr)
    End Sub

    Private Sub txtLabelScale_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrecisionBox.TextChanged
        validateWP1()
    End Sub
    ''' <summary>
    ''' Enables Next only when name, description, output path and precision all hold text, checked
    ''' in that order. A box holding only spaces counts as filled.
    ''' </summary>
    Private Sub validateWP1()
        If Me.NameBox.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If Me.DescriptionBox.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If Me.txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If Me.PrecisionBox.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        MainWizard.CurrentPage.NextEnabled = True
    End Sub

    ''' <summary>
    ''' Reached from OnMoveNext when the layer page is entered; it enables Finish on
    ''' MainWizard.CurrentPage.
    ''' </summary>
    Private Sub updateWizardPage2()
        'set finish enabled status to true
        Me.MainWizard.CurrentPage.FinishEnabled = True
    End Sub

    ''' <summary>
    ''' Lists the visible feature layers of the focus map. For each one it builds a
    ''' LayerExportOptions entry in layers and a default row in LayerDataSet.Tables(0), and it
    ''' returns a collection of the names added. It returns Nothing for an empty map, an invalid
    ''' layer or any exception.
    ''' </summary>
    Private Function getAllLayers(ByVal strVisibility As String) As Collection

        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = SharedState.MxApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Dim pMap As ESRI.ArcGIS.Carto.IMap = pMxDoc.FocusMap


        Dim layerDictionary As Collection = New Collection

        Try

            ' An empty map returns Nothing rather than an empty collection; the constructor
            ' handles both the same way.
            If pMap.LayerCount = 0 Then
                getAllLayers = Nothing
                Exit Function
            End If

            '^ get all FeatureLayer in the current map
            Dim CLID As New UID
            CLID.Value = StringTable.VMsg(171776)

            Dim iEnumLayers As IEnumLayer
            Dim iFeatureLayer As IFeatureLayer
            ' The UID limits the enumeration to one layer class, and True makes it descend into
            ' group layers, so nested layers are listed too.
            iEnumLayers = pMap.Layers(CLID, True)
            iEnumLayers.Reset()
            iFeatureLayer = iEnumLayers.Next

            Dim pKmlLayer As ArcMapHelper.LayerExportOptions
            Dim pField As IField
            Dim pFields As IFields
            Dim pGeoDataset As IGeoDataset
            Dim iCount As Integer
            Dim iDirection As Integer
            Dim pGeometryDef As ESRI.ArcGIS.Geodatabase.IGeometryDef

            Dim sNameField As String

            Do While Not iFeatureLayer Is Nothing
                ' An invalid layer ends the whole walk after a message. Rows and entries already
                ' added for earlier layers stay in place even though Nothing is returned.
                If iFeatureLayer.Valid = False Then
                    Dim resMsg As MsgBoxResult = MsgBox(StringTable.VMsg(174081) & iFeatureLayer.Name & StringTable.VMsg(174166), vbOKOnly, StringTable.VMsg(148))
                    Return Nothing
                End If

                ' Only proceed if we're dealing with a feature layer
                If TypeOf iFeatureLayer Is IFeatureLayer Then
                    ' Hidden layers get neither a row nor an entry, so they cannot be exported.
                    If iFeatureLayer.Visible = True Then
                        pKmlLayer = New ArcMapHelper.LayerExportOptions
                        pKmlLayer.layerName = iFeatureLayer.Name

                        ' Only point, multipoint, polyline and polygon classes set layerType. The
                        ' multipoint string, and any unset value, match none of the symbol
                        ' branches in fc_styleDictionary, so no symbol entries are built for such
                        ' layers.
                        Select Case iFeatureLayer.FeatureClass.ShapeType
                            Case esriGeometryType.esriGeometryPoint
                                pKmlLayer.layerType = StringTable.VMsg(16461)
                            Case esriGeometryType.esriGeometryMultipoint
                                pKmlLayer.layerType = StringTable.VMsg(54210)
                            Case esriGeometryType.esriGeometryPolyline
                                pKmlLayer.layerType = StringTable.VMsg(9340)
                            Case esriGeometryType.esriGeometryPolygon
                                pKmlLayer.layerType = StringTable.VMsg(9173)
                        End Select


                        '^! Check Spatial Reference
                        pGeoDataset = iFeatureLayer.FeatureClass
                        Dim pSpatRef As ISpatialReference2
                        pSpatRef = pGeoDataset.SpatialReference
                        pKmlLayer.spatialReference = pSpatRef

                        ' A layer with no spatial reference, or with an unknown coordinate system,
                        ' ends the loop instead of being skipped. That layer and every layer after
                        ' it are left out, and the names gathered so far are returned.
                        If pSpatRef Is Nothing Then
                            Exit Do
                        End If
                        If TypeOf pSpatRef Is IUnknownCoordinateSystem Then
                            Exit Do
                        End If
                        ' Three cases. An equal factory code needs no transformation. References
                        ' that ArcMapHelper.ProjectionsEqual finds different get transformation
                        ' parameters, with the direction returned through iDirection. References
                        ' with different codes but equal projections again need none. Each case
                        ' stores its own projectionType string.
                        If pSpatRef.FactoryCode = outSpatRef.FactoryCode Then
                            pKmlLayer.transParam = Nothing
                            pKmlLayer.projectionType = StringTable.VMsg(120183)
                        ElseIf Not ArcMapHelper.ProjectionsEqual(pSpatRef, outSpatRef) Then
                            pKmlLayer.transParam = ArcMapHelper.ProjectionParameters(pSpatRef, outSpatRef, iDirection)
                            pKmlLayer.projectionType = StringTable.VMsg(120247)
                            pKmlLayer.transDirection = iDirection
                        Else
                            pKmlLayer.transParam = Nothing
                            pKmlLayer.projectionType = StringTable.VMsg(119957)
                        End If

                        Dim ptableRow As DataRow
                        ' Row defaults are the layer name, a name field picked by
                        ' getDatasetNameField and transparency 0. exportLayers later reads these
                        ' cells back for the layers lookup, layerNameField and layerTransparency.
                        ptableRow = LayerDataSet.Tables(0).NewRow
                        'Layer, cname, transp, ZFrom, ZValue(Z or M), ZUnits, Altitude, Extrude, Symbol, cScale, Label
                        '^! Fill out information of layer
                        ptableRow.Item(StringTable.VMsg(279655)) = iFeatureLayer.Name
                        ptableRow.Item(StringTable.VMsg(279666)) = getDatasetNameField(iFeatureLayer.FeatureClass)
                        ptableRow.Item(StringTable.VMsg(279677)) = 0

                        sNameField = iFeatureLayer.FeatureClass.ShapeFieldName
                        pFields = iFeatureLayer.FeatureClass.Fields

                        ' The shape field's GeometryDef tells whether the class stores Z values.
                        ' With Z, the cells read later as layerZFrom and layerZValue both get
                        ' VMsg(55209), and settingAltitude gets VMsg(215250); without Z all three
                        ' get VMsg(174643). Extrude starts False either way.
                        iCount = pFields.FindField(sNameField)
                        pField = pFields.Field(iCount)
                        pGeometryDef = pField.GeometryDef
                        If pGeometryDef.HasZ Then
                            pKmlLayer.hasZ = True
                            ptableRow.Item(StringTable.VMsg(279701)) = StringTable.VMsg(55209)
                            ptableRow.Item(StringTable.VMsg(279712)) = StringTable.VMsg(55209)
                            ptableRow.Item(StringTable.VMsg(279738)) = StringTable.VMsg(215250)
                            ptableRow.Item(StringTable.VMsg(279755)) = False
                        Else
                            pKmlLayer.hasZ = False
                            ptableRow.Item(StringTable.VMsg(279701)) = StringTable.VMsg(174643)
                            ptableRow.Item(StringTable.VMsg(279712)) = StringTable.VMsg(174643)
                            ptableRow.Item(StringTable.VMsg(279738)) = StringTable.VMsg(174643)
                            ptableRow.Item(StringTable.VMsg(279755)) = False
                        End If

                        pKmlLayer.layerFields = New List(Of String)
                        pKmlLayer.numFields = New List(Of String)

                        ' Every field except blob and geometry is offered as a name field. Those
                        ' whose esriFieldType value lies below esriFieldTypeString (small integer,
                        ' integer, single and double) are also offered as numeric height sources.
                        For iCount = 0 To pFields.FieldCount - 1
                            pField = pFields.Field(iCount)
                            If pField.Type <> esriFieldType.esriFieldTypeBlob And pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                                pKmlLayer.layerFields.Add(pField.Name)
                                If pField.Type < esriFieldType.esriFieldTypeString Then
                                    pKmlLayer.numFields.Add(pField.Name)
                                End If
                            End If
                        Next

                        ' Units default to VMsg(55437) and label scale to 0.8, the same 0.8 that
                        ' pFlexGrid_CellClick writes into an empty or non-numeric column 10.
                        ptableRow.Item(StringTable.VMsg(279725)) = StringTable.VMsg(55437)
                        ptableRow.Item(StringTable.VMsg(279783)) = 0.8

                        ' Labels start on for every layer. Point layers start with the first
                        ' SymbolList text and all other layers with VMsg(121847), the value that
                        ' column 8 writes into the symbol cell when its label check reads False.
                        If iFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                            ptableRow.Item(StringTable.VMsg(279770)) = StringTable.VMsg(120744)
                            ptableRow.Item(StringTable.VMsg(9149)) = True
                        Else
                            ptableRow.Item(StringTable.VMsg(279770)) = StringTable.VMsg(121847)
                            ptableRow.Item(StringTable.VMsg(9149)) = True
                        End If

                        ' Layers sharing a name are listed once, because Collection keys must be
                        ' unique. The first layer found gets the row and the entry, and later ones
                        ' are skipped.
                        If Not layers.Contains(iFeatureLayer.Name) Then
                            layerDictionary.Add(iFeatureLayer.Name, iFeatureLayer.Name)
                            LayerDataSet.Tables(0).Rows.Add(ptableRow)
                            layers.Add(pKmlLayer, pKmlLayer.layerName)
                        End If

                    End If
                End If
                iFeatureLayer = iEnumLayers.Next
            Loop

            getAllLayers = layerDictionary

        Catch
            ' Any failure returns Nothing, which the constructor treats like an empty map.
            getAllLayers = Nothing

        Finally
            ArcMapHelper.releaseObject(pMxDoc)

        End Try

    End Function

    ''' <summary>
    ''' Writes the whole output file and returns True, or shows the exception message and returns
    ''' False. Each row name in outTable must be a key in layers and openable through
    ''' LayerLookup.openLayer. The rows are read three times, so the output holds all layer schemas,
    ''' then all styles, then the feature folders, in row order.
    ''' </summary>
    Private Function exportLayers(ByVal outputName As String, ByVal outputDesc As String, ByVal outputFile As String, ByVal strScope As String, ByVal intDecimalPlaces As Integer, ByRef outTable As DataTable, ByRef layers As Collection) As Boolean

        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = SharedState.MxApplication
        Dim pLayer As IFeatureLayer
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Dim pMap As ESRI.ArcGIS.Carto.IMap = pMxDoc.FocusMap


        Dim startTime As Double
        Dim endTime As Double

        ' The start time comes from the seconds-since-midnight timer and is used only for the
        ' elapsed time printed at the end.
        startTime = Microsoft.VisualBasic.DateAndTime.Timer

        Dim tmpNoExtension As String = String.Empty
        Dim writer As System.Xml.XmlTextWriter = Nothing

        Try
            Dim tmpStr As String
            Dim pFtrSel As IFeatureSelection
            Dim pSelectionSet As ISelectionSet
            Dim pActiveView As IActiveView
            Dim pFeatureCount As Integer

            ' The last three characters of the path, upper-cased, select the zipped form; for
            ' "roads.abc" the test string is "ABC". A matching path is first written to a
            ' temporary file, which is zipped after the XML is closed.
            Dim tmpCheck As String = UCase(Strings.Right(outputFile, 3))
            '^! This is a KMZ file

            If tmpCheck = StringTable.VMsg(216485) Then
                Dim kmlTempFolder As String = LicenseStore.GetTempPath()
                Dim finfo1 As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(outputFile)

                ' The temporary folder is the temp path plus VMsg(66581) plus the file name
                ' without its last four characters, so "roads.abc" gives "roads". If that folder
                ' exists, a counter is appended: with "roads" and "roads1" present, "roads2" is
                ' created and used.
                tmpNoExtension = kmlTempFolder & StringTable.VMsg(66581) & Strings.Left(finfo1.Name, Len(finfo1.Name) - 4)
                Dim tmpNum As Integer = 1

                If My.Computer.FileSystem.DirectoryExists(tmpNoExtension) Then
                    Dim tmpstr1 As String = tmpNoExtension & tmpNum.ToString
                    Do While My.Computer.FileSystem.DirectoryExists(tmpstr1)
                        tmpNum += 1
                        tmpstr1 = tmpNoExtension & tmpNum.ToString
                    Loop
                    My.Computer.FileSystem.CreateDirectory(tmpstr1)
                    tmpNoExtension = tmpstr1
                Else
                    My.Computer.FileSystem.CreateDirectory(tmpNoExtension)
                End If
                tmpStr = tmpNoExtension & StringTable.VMsg(216492)
            Else
                tmpStr = outputFile
            End If

            ' CheckTime 10 sets how often the tracker checks for cancel. The dialog is built on
            ' the same tracker, so its cancel button reaches the Continue calls in writeLayercs.
            m_pTrackCancel.CheckTime = 10
            Dim pProgressDialogFactory As IProgressDialogFactory = New ProgressDialogFactoryClass
            m_progressDlg = pProgressDialogFactory.Create(m_pTrackCancel, 0)
            Dim sProgMsg As String

            'set up the generic stuff for the progress dialog
            sProgMsg = StringTable.VMsg(281928)
            With m_progressDlg
                .CancelEnabled = True
                .Title = sProgMsg
                .Description = StringTable.VMsg(282003)
                .Animation = esriProgressAnimationTypes.esriProgressSpiral
            End With

            ' The writer overwrites any existing file at tmpStr and indents elements.
            ' Encoding.UTF8 also writes a byte order mark at the start.
            writer = New System.Xml.XmlTextWriter(tmpStr, System.Text.Encoding.UTF8)
            writer.Formatting = System.Xml.Formatting.Indented
            writer.WriteStartDocument()

            ' Opens the root element with one attribute, then a document-level element holding the
            ' output name, a flag, and the description with VMsg(282036) appended. Both elements
            ' stay open until the two WriteEndElement calls after the feature pass.
            writer.WriteStartElement(StringTable.VMsg(216590))
            writer.WriteAttributeString(StringTable.VMsg(216597), StringTable.VMsg(216608))

            writer.WriteStartElement(StringTable.VMsg(216669))
            writer.WriteElementString(StringTable.VMsg(120174), outputName)
            writer.WriteElementString(StringTable.VMsg(216713), StringTable.VMsg(53377))
            writer.WriteElementString(StringTable.VMsg(216722), outputDesc & StringTable.VMsg(282036))

            m_progressDlg.Description = StringTable.VMsg(282093)

            '^ Write layer information into Google property file
            Dim sNameField As String
            ' First pass: each row's cells are copied into the layer's entry. The CType
            ' conversions throw for a cell that cannot convert, such as an empty transparency, and
            ' the Catch then ends the export with False.
            For Each tmyrow As DataRow In outTable.Rows
                sNameField = tmyrow.Item(StringTable.VMsg(279655)).ToString
                pLayer = LayerLookup.openLayer(sNameField)
                Dim tmpCS As ArcMapHelper.LayerExportOptions = CType(layers.Item(sNameField), ArcMapHelper.LayerExportOptions)
                With tmpCS
                    .layerFC = pLayer.FeatureClass
                    .layerNameField = CType(tmyrow.Item(StringTable.VMsg(279666)), String)
                    .layerTransparency = CType(tmyrow.Item(StringTable.VMsg(279677)), Integer)
                    .layerZFrom = CType(tmyrow.Item(StringTable.VMsg(279701)), String)
                    .layerZValue = CType(tmyrow.Item(StringTable.VMsg(279712)), String)
                    .layerZUnits = CType(tmyrow.Item(StringTable.VMsg(279725)), String)
                    .settingAltitude = CType(tmyrow.Item(StringTable.VMsg(279738)), String)
                    .bExtrude = CType(tmyrow.Item(StringTable.VMsg(279755)), Boolean)
                    .bLabel = CType(tmyrow.Item(StringTable.VMsg(9149)), Boolean)
                    .labelSymbol = CType(tmyrow.Item(StringTable.VMsg(279770)), String)
                    .labelScale = CType(tmyrow.Item(StringTable.VMsg(279783)), Double)

                    'Check for nothing layerFC
                    If Not pLayer.Valid Then
                        ' An invalid layer returns the default False after its message. Finally
                        ' still hides the dialog, closes the writer and removes any temporary
                        ' folder.
                        Dim resMsg As MsgBoxResult = MsgBox(StringTable.VMsg(174081) & pLayer.Name & StringTable.VMsg(174166), vbOKOnly, StringTable.VMsg(148))
                        Exit Function
                    End If

                    If TypeOf pLayer Is IFeatureLayer Then
                        ' The style dictionary depends on the layer type set in getAllLayers and
                        ' on the transparency just read from the grid. It drives both the style
                        ' pass and the grouping of features into sub-folders.
                        .styleDictionary = fc_styleDictionary(pLayer, .layerType, .layerTransparency)
                        ArcMapHelper.WriteKMLSchema(tmpCS, writer, pExcludeDic)
                    End If

                    ' The updated entry replaces the old one under the same key, so the later
                    ' passes read the values set here. The layers parameter receives the field by
                    ' reference from FinishBtn_Click, so both names reach the same collection.
                    layers.Remove(sNameField)
                    Me.layers.Add(tmpCS, sNameField)

                End With
            Next

            m_progressDlg.Description = StringTable.VMsg(282132)

            ' Second pass: all styles are written after every schema and before any feature, and
            ' the output keeps that order.
            For Each tmyrow As DataRow In outTable.Rows
                sNameField = tmyrow.Item(StringTable.VMsg(279655)).ToString
                pLayer = LayerLookup.openLayer(sNameField)
                Dim tmpCS As ArcMapHelper.LayerExportOptions = CType(layers.Item(sNameField), ArcMapHelper.LayerExportOptions)
                ArcMapHelper.WriteKMLStyle(tmpCS, writer)
            Next


            For Each tmyrow As DataRow In outTable.Rows
                '^ Create search cursor from layer
                sNameField = tmyrow.Item(StringTable.VMsg(279655)).ToString
                pLayer = LayerLookup.openLayer(sNameField)
                Dim tmpCS As ArcMapHelper.LayerExportOptions = CType(layers.Item(sNameField), ArcMapHelper.LayerExportOptions)
                m_progressDlg.Description = StringTable.VMsg(282187) & sNameField

                Dim pQueryFilter As IQueryFilter = Nothing

                ' The scope string decides both the count and where features come from. The
                ' definition scope turns the layer's definition expression into the query filter,
                ' and the selected scope uses the existing selection. The visible scope replaces
                ' the layer's selection with the features that intersect the active view's extent,
                ' so the map selection changes as a side effect. Any other scope reads every
                ' feature.
                If strScope = StringTable.VMsg(281749) Then
                    '^ Export the features of the layer definition query
                    Dim qDef As String = CType(pLayer, IFeatureLayerDefinition).DefinitionExpression
                    pQueryFilter = New QueryFilter
                    pQueryFilter.WhereClause = qDef
                    pSelectionSet = Nothing
                    pFeatureCount = tmpCS.layerFC.FeatureCount(pQueryFilter)

                ElseIf strScope = StringTable.VMsg(281756) Then
                    '^ Export the selection from the selected layer
                    pFtrSel = CType(pLayer, IFeatureSelection)
                    pSelectionSet = pFtrSel.SelectionSet
                    pFeatureCount = pSelectionSet.Count

                ElseIf strScope = StringTable.VMsg(281763) Then
                    '^! Export features spatially within current view extent
                    pFtrSel = CType(pLayer, IFeatureSelection)
                    'get the selection set from the current extent
                    pActiveView = pMap
                    Dim pEnv As IEnvelope = pActiveView.Extent
                    Dim sFilt As SpatialFilter
                    sFilt = New SpatialFilter
                    sFilt.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                    sFilt.Geometry = pEnv

                    pFtrSel.SelectFeatures(sFilt, esriSelectionResultEnum.esriSelectionResultNew, False)
                    pFtrSel.SelectionChanged()
                    pSelectionSet = pFtrSel.SelectionSet
                    pFeatureCount = pSelectionSet.Count

                Else
                    '^ Export all features
                    pQueryFilter = Nothing
                    pSelectionSet = Nothing
                    pFeatureCount = tmpCS.layerFC.FeatureCount(Nothing)
                End If

                ' A layer with nothing to export shows a message and is skipped, so no folder is
                ' written for it.
                If pFeatureCount = 0 Then
                    DialogHelper.showMsgBox(StringTable.VMsg(282220), StringTable.VMsg(282287), False)
                    Continue For
                End If

                '^ Sort features by ZValue if a sort field was selected for the layer
                Dim pListCursor As IFeatureCursor = Nothing
                ' Part [0] of the header entry is the renderer tag. A simple renderer's header is
                ' VMsg(119957) alone, so its features are read unsorted: from the selection set
                ' for the selected and visible scopes, otherwise from the class with the filter.
                Dim LayerType As String = Split(tmpCS.styleDictionary.Item(StringTable.VMsg(119914)), StringTable.VMsg(63047), -1)(0)

                If LayerType = StringTable.VMsg(119957) Then
                    If strScope = StringTable.VMsg(281756) Or strScope = StringTable.VMsg(281763) Then
                        Dim pSortCursor As ESRI.ArcGIS.Geodatabase.ICursor = Nothing
                        pSelectionSet.Search(pQueryFilter, False, pSortCursor)
                        pListCursor = pSortCursor
                    Else
                        pListCursor = tmpCS.layerFC.Search(pQueryFilter, False)
                    End If
                Else
                    ' Other renderers are sorted by the field in part [1], so features of the same
                    ' class come out together and writeLayercs opens one sub-folder per run.
                    ' Unique-value layers sort ascending; class-break layers use part [3], the 1
                    ' or 0 stored from SortClassesAscending.
                    Dim ZValue As String = Split(tmpCS.styleDictionary.Item(StringTable.VMsg(119914)), StringTable.VMsg(63047), -1)(1)

                    Dim sortField As Integer
                    If LayerType = StringTable.VMsg(119933) Then
                        sortField = 1
                    Else
                        sortField = CType(Split(tmpCS.styleDictionary.Item(StringTable.VMsg(119914)), StringTable.VMsg(63047), -1)(3), Integer)
                    End If

                    pListCursor = sortLayer(tmpCS.layerFC, ZValue, sortField, strScope, pSelectionSet, pQueryFilter)

                End If

                '^ Set Altitude mode or not
                Dim zFromValue As Double = 0.0
                ' Both flags start as VMsg(74181) and switch to VMsg(53377) only in the cases
                ' below. zFromValue stays 0.0 unless a fixed height was chosen.
                Dim strAltitudeMode As String = String.Empty
                Dim strExtrudeFlag As String = StringTable.VMsg(74181)
                Dim strGroundFlag As String = StringTable.VMsg(74181)

                If tmpCS.layerZFrom = StringTable.VMsg(282318) Then
                    ' A fixed height comes from the typed column 4 text. Text that does not
                    ' convert to Double throws and ends the export through the Catch.
                    zFromValue = CType(tmpCS.layerZValue, Double)
                End If
                ' With a height source, each of the two grid Altitude values gets its own altitude
                ' string, and the Extrude check is passed through strExtrudeFlag. Any other
                ' Altitude value, or no height source, gets VMsg(216850) and sets strGroundFlag
                ' instead.
                If tmpCS.layerZFrom <> StringTable.VMsg(174643) Then
                    If tmpCS.settingAltitude = StringTable.VMsg(215250) Then
                        strAltitudeMode = StringTable.VMsg(216800)
                        If tmpCS.bExtrude = True Then
                            strExtrudeFlag = StringTable.VMsg(53377)
                        End If
                    ElseIf tmpCS.settingAltitude = StringTable.VMsg(215267) Then
                        strAltitudeMode = StringTable.VMsg(216817)
                        If tmpCS.bExtrude = True Then
                            strExtrudeFlag = StringTable.VMsg(53377)
                        End If
                    Else
                        strAltitudeMode = StringTable.VMsg(216850)
                        strGroundFlag = StringTable.VMsg(53377)
                    End If
                Else
                    strAltitudeMode = StringTable.VMsg(216850)
                    strGroundFlag = StringTable.VMsg(53377)
                End If

                Dim pCS2 As New Collection
                writeLayercs(tmpCS, pListCursor, pFeatureCount, writer, intDecimalPlaces, zFromValue, strAltitudeMode, strExtrudeFlag, strGroundFlag, pCS2)

            Next tmyrow

            ' The dialog is hidden here and again in Finally, which also covers the exception
            ' path.
            m_progressDlg.HideDialog()

            endTime = Microsoft.VisualBasic.DateAndTime.Timer
            ' The elapsed seconds go only to the debug output.
            Debug.Print(StringTable.VMsg(282329))
            Debug.Print(StringTable.VMsg(282358) & (endTime - startTime).ToString)

            ' These two calls close the document-level element and the root opened before the
            ' schema pass. Flush and Close then finish the file so that it can be zipped.
            writer.WriteEndElement()
            ' close out the document node
            writer.WriteEndElement()
            writer.Flush()
            writer.Close()

            ' --updates, check for KMZ file & zip kml

            If tmpCheck = StringTable.VMsg(216485) Then
                ' The archive holds only the single XML file. After the archive is closed, the
                ' temporary folder is deleted with its contents.
                Dim zipFunction As IZipArchive = New ZipArchive
                zipFunction.CreateArchive(outputFile)
                zipFunction.AddFile(tmpStr)
                zipFunction.CloseArchive()
                My.Computer.FileSystem.DeleteDirectory(tmpNoExtension, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            Return True

        Catch ex As Exception
            ' Any exception, including a missing layers key or a failed cell conversion, shows its
            ' message and returns False.
            DialogHelper.showMsgBox(StringTable.VMsg(54023) & ex.Message, Me.Name, True)
            Return False

        Finally
            'Reset status bar back to original state
            m_progressDlg.HideDialog()
            If writer IsNot Nothing Then writer.Close()
            ' The temporary folder is removed here as well, so a failed zipped export leaves no
            ' folder behind.
            If tmpNoExtension <> String.Empty AndAlso My.Computer.FileSystem.DirectoryExists(tmpNoExtension) Then My.Computer.FileSystem.DeleteDirectory(tmpNoExtension, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)

        End Try

    End Function

    ''' <summary>
    ''' Builds the style dictionary for one layer from its renderer. The VMsg(119914) key holds a
    ''' header that readers split by position: part [0] is the renderer tag and [1] the field, and
    ''' class-break headers add [2] the normalisation field and [3] the sort order. Every other key
    ''' is a class value or label mapped to fill color, outline color and size or width, joined by
    ''' VMsg(63047); class-break entries also carry sort order, lower bound and upper bound. Returns
    ''' Nothing after a message on any exception.
    ''' </summary>
    Private Function fc_styleDictionary(ByVal pFtrLayer As IFeatureLayer, ByVal fc_type As String, ByVal lyr_trans As Double) As Dictionary(Of String, String)

        Dim pGeoFeatureLayer As IGeoFeatureLayer
        Dim pFeatureRenderer As IFeatureRenderer
        Dim pLegendInfo As ILegendInfo
        Dim styleDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim seenLabels As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Try
            pGeoFeatureLayer = CType(pFtrLayer, IGeoFeatureLayer)
            pFeatureRenderer = pGeoFeatureLayer.Renderer
            pLegendInfo = CType(pFeatureRenderer, ILegendInfo)

            '^ UniqueValueRenderer
            If TypeOf pFeatureRenderer Is IUniqueValueRenderer Then

                Dim pUniqueValueRender As IUniqueValueRenderer
                pUniqueValueRender = CType(pFeatureRenderer, IUniqueValueRenderer)
                '^! Only single field is supported currently

                If pUniqueValueRender.FieldCount > 1 Then
                    ' A renderer on more than one field yields an empty dictionary after a
                    ' message, with no header key for the later passes to find.
                    pUniqueValueRender = Nothing
                    DialogHelper.showMsgBox(StringTable.VMsg(282391), StringTable.VMsg(282462), False)
                    GoTo cleanup
                End If

                '=====================================================================
                '-- updates, changes to store the attribute field in the style dictionary

                Dim attField As String = pUniqueValueRender.Field(0)
                styleDictionary.Add(StringTable.VMsg(119914), StringTable.VMsg(282505) & attField)

                '=====================================================================
                ' retrieve the overall layer symbol and add it to the styleDictionary

                Dim defLab As String = pUniqueValueRender.DefaultLabel
                Dim defSymbol As ISymbol = pUniqueValueRender.DefaultSymbol

                Dim markerDef As IMarkerSymbol
                Dim lineDef As ILineSymbol
                Dim fillDef As IFillSymbol

                Dim defColor As String
                defLab = StringTable.VMsg(282520)

                If fc_type = StringTable.VMsg(16461) Then
                    markerDef = CType(defSymbol, IMarkerSymbol)
                    defColor = ArcMapHelper.HexColor(markerDef.Color, lyr_trans)
                    ' Marker size is divided by 12 and converted with the current culture, so a
                    ' size of 18 gives "1.5". Markers repeat their color in the outline slot,
                    ' lines repeat theirs, and fills take the outline from the fill's Outline
                    ' symbol.
                    Dim defSize As String = CStr(markerDef.Size / 12)
                    styleDictionary.Add(defLab, defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defSize)

                ElseIf fc_type = StringTable.VMsg(9340) Then
                    lineDef = CType(defSymbol, ILineSymbol)
                    defColor = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                    Dim defWidth As String = lineDef.Width.ToString
                    styleDictionary.Add(defLab, defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defWidth)

                ElseIf fc_type = StringTable.VMsg(9173) Then
                    fillDef = CType(defSymbol, IFillSymbol)
                    defColor = ArcMapHelper.HexColor(fillDef.Color, lyr_trans)
                    lineDef = fillDef.Outline
                    Dim defOutlColor As String = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                    Dim defWidth As String = lineDef.Width.ToString

                    styleDictionary.Add(defLab, defColor & StringTable.VMsg(63047) & defOutlColor & StringTable.VMsg(63047) & defWidth)
                End If

                Dim i As Integer
                Dim curLayerValue As String
                Dim curSymbol As ISymbol
                ' Each unique value becomes its own key with the same layout. A value equal to an
                ' existing key, such as the default key text, makes Add throw, and the whole
                ' method then returns Nothing.
                For i = 0 To pUniqueValueRender.ValueCount - 1
                    curLayerValue = pUniqueValueRender.Value(i)
                    curSymbol = pUniqueValueRender.Symbol(curLayerValue)

                    If fc_type = StringTable.VMsg(16461) Then
                        markerDef = CType(curSymbol, IMarkerSymbol)
                        defColor = ArcMapHelper.HexColor(markerDef.Color, lyr_trans)
                        Dim defSize As String = CStr(markerDef.Size / 12)
                        styleDictionary.Add(curLayerValue, defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defSize)

                    ElseIf fc_type = StringTable.VMsg(9340) Then
                        lineDef = CType(curSymbol, ILineSymbol)
                        defColor = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                        Dim defWidth As String = lineDef.Width.ToString
                        styleDictionary.Add(curLayerValue, defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defWidth)

                    ElseIf fc_type = StringTable.VMsg(9173) Then
                        fillDef = CType(curSymbol, IFillSymbol)
                        defColor = ArcMapHelper.HexColor(fillDef.Color, lyr_trans)
                        lineDef = fillDef.Outline
                        Dim defOutlColor As String = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                        Dim defWidth As String = lineDef.Width.ToString

                        styleDictionary.Add(curLayerValue, defColor & StringTable.VMsg(63047) & defOutlColor & StringTable.VMsg(63047) & defWidth)


                    End If
                Next i

                '================================
            ElseIf TypeOf pFeatureRenderer Is IClassBreaksRenderer Then

                Dim pClassBreaksRender As IClassBreaksRenderer
                pClassBreaksRender = CType(pFeatureRenderer, IClassBreaksRenderer)

                '=====================================================================
                '-- updates, changes to store the attribute field in the style dictionary
                Dim sNormField As String = pClassBreaksRender.NormField
                ' An empty or blank normalisation field is stored as VMsg(282553), the marker
                ' getLabelString uses to skip normalising.
                If Len(Trim(sNormField)) = 0 Then
                    sNormField = StringTable.VMsg(282553)
                End If

                Dim attField As String = pClassBreaksRender.Field
                ' Lower bounds come from the previous kept break, starting at MinimumBreak. With
                ' MinimumBreak 0 and breaks 10, 20 and 30, the classes get ranges 0 to 10, 10 to
                ' 20 and 20 to 30, stored after the three style parts as [3] sort order, [4] lower
                ' bound and [5] upper bound.
                Dim lastBreakVal As Double = pClassBreaksRender.MinimumBreak

                Dim orderFlag As Boolean = pClassBreaksRender.SortClassesAscending
                Dim sortOrder As Integer
                If orderFlag Then
                    sortOrder = 1
                Else
                    sortOrder = 0
                End If

                styleDictionary.Add(StringTable.VMsg(119914), StringTable.VMsg(282568) & attField & StringTable.VMsg(63047) & sNormField & StringTable.VMsg(63047) & CType(sortOrder, String))

                Dim i As Integer
                Dim curLayerValue As Double
                Dim curSymbol As ISymbol
                Dim curLabel, propList As String
                Dim defColor As String
                Dim markerDef As IMarkerSymbol
                Dim lineDef As ILineSymbol
                Dim fillDef As IFillSymbol

                For i = 0 To pClassBreaksRender.BreakCount - 1
                    curLayerValue = pClassBreaksRender.Break(i)
                    curLabel = Replace(pClassBreaksRender.Label(i), StringTable.VMsg(63047), "")    'replace the comma with blank

                    'Graduated Symbols may have the same lables
                    If Not seenLabels.ContainsKey(curLabel) Then

                        ' A repeated label keeps only its first class and does not advance
                        ' lastBreakVal, so the next new label's range starts at the last kept
                        ' upper bound. Labels A at 10, A at 20 and B at 30, starting from 0, give
                        ' A 0 to 10 and B 10 to 30.
                        seenLabels.Add(curLabel, StringTable.VMsg(53377))

                        ' propList starts with the sort order and bounds; the style parts are put
                        ' in front of it below.
                        propList = sortOrder & StringTable.VMsg(63047) & lastBreakVal & StringTable.VMsg(63047) & curLayerValue

                        curSymbol = pClassBreaksRender.Symbol(i)

                        If fc_type = StringTable.VMsg(16461) Then
                            markerDef = CType(curSymbol, IMarkerSymbol)
                            defColor = ArcMapHelper.HexColor(markerDef.Color, lyr_trans)
                            Dim defSize As String = CStr(markerDef.Size / 12)
                            propList = defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defSize & StringTable.VMsg(63047) & propList

                        ElseIf fc_type = StringTable.VMsg(9340) Then
                            lineDef = CType(curSymbol, ILineSymbol)
                            defColor = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                            Dim defWidth As String = lineDef.Width.ToString
                            propList = defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defWidth & StringTable.VMsg(63047) & propList

                        ElseIf fc_type = StringTable.VMsg(9173) Then
                            fillDef = CType(curSymbol, IFillSymbol)
                            defColor = ArcMapHelper.HexColor(fillDef.Color, lyr_trans)
                            lineDef = fillDef.Outline

                            Dim defOutlColor As String = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                            Dim defWidth As String = lineDef.Width.ToString

                            propList = defColor & StringTable.VMsg(63047) & defOutlColor & StringTable.VMsg(63047) & defWidth & StringTable.VMsg(63047) & propList

                        End If

                        styleDictionary.Add(curLabel, propList)

                        lastBreakVal = curLayerValue
                    End If
                Next i
                '================================
            ElseIf TypeOf pFeatureRenderer Is ISimpleRenderer Then

                Dim pSimpleRender As ISimpleRenderer
                Dim curSymbol As ISymbol
                Dim defLab As String
                Dim markerDef As IMarkerSymbol
                Dim lineDef As ILineSymbol
                Dim fillDef As IFillSymbol

                pSimpleRender = CType(pFeatureRenderer, ISimpleRenderer)

                curSymbol = pSimpleRender.Symbol

                ' A simple renderer's header holds only its tag, and its single symbol entry uses
                ' the same string as its key.
                styleDictionary.Add(StringTable.VMsg(119914), StringTable.VMsg(119957))
                defLab = StringTable.VMsg(119957)

                If fc_type = StringTable.VMsg(16461) Then
                    markerDef = CType(curSymbol, IMarkerSymbol)
                    Dim defColor As String = ArcMapHelper.HexColor(markerDef.Color, lyr_trans)
                    Dim defSize As String = CStr(markerDef.Size / 12)
                    styleDictionary.Add(defLab, defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defSize)

                ElseIf fc_type = StringTable.VMsg(9340) Then
                    lineDef = CType(curSymbol, ILineSymbol)
                    Dim defColor As String = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                    Dim defWidth As String = lineDef.Width.ToString

                    styleDictionary.Add(defLab, defColor & StringTable.VMsg(63047) & defColor & StringTable.VMsg(63047) & defWidth)

                ElseIf fc_type = StringTable.VMsg(9173) Then
                    fillDef = CType(curSymbol, IFillSymbol)
                    Dim defColor As String = ArcMapHelper.HexColor(fillDef.Color, lyr_trans)
                    lineDef = fillDef.Outline
                    Dim defOutlColor As String = ArcMapHelper.HexColor(lineDef.Color, lyr_trans)
                    Dim defWidth As String = lineDef.Width.ToString
                    styleDictionary.Add(defLab, defColor & StringTable.VMsg(63047) & defOutlColor & StringTable.VMsg(63047) & defWidth)
                End If


            Else
                ' Any other renderer leaves the dictionary empty, without the header key.
                pFeatureRenderer = Nothing
            End If

cleanup:
            fc_styleDictionary = styleDictionary

        Catch
            ' Any failure, such as a symbol that does not cast to the interface its layer type
            ' expects, shows a message and returns Nothing.
            DialogHelper.showMsgBox(StringTable.VMsg(62918) & Err.Description & _
                          ArcMapHelper.getDebugString(), StringTable.VMsg(282581), False)
            fc_styleDictionary = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds the class of one feature and returns the layer name, VMsg(66581) and that class key,
    ''' which writeLayercs splits to name sub-folders. An empty string means no class. That happens
    ''' when the renderer field is missing, the value or normaliser is null, the normaliser is zero,
    ''' no range fits, or the tag is neither unique-value nor class-break.
    ''' </summary>
    Private Function getLabelString(ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal labelName As String, ByVal styleDictionary As Dictionary(Of String, String)) As String

        Dim foundSym As String = String.Empty
        Dim strLabel As String = String.Empty

        Try
            Dim labelSymbol As String = styleDictionary.Item(StringTable.VMsg(119914))
            Dim rendererTag As String = Split(labelSymbol, StringTable.VMsg(63047), -1)(0)
            Dim labelValue As String = Split(labelSymbol, StringTable.VMsg(63047), -1)(1)

            Dim featureFields As IFields = pFeature.Fields
            Dim labelIndex As Integer = featureFields.FindField(labelValue)

            If labelIndex = -1 Then
                getLabelString = String.Empty
                GoTo ExitSub
            End If

            If rendererTag = StringTable.VMsg(119933) Then
                ' Unique values match by text: the field value's ToString is compared with each
                ' symbol key. A null value has empty text, so it falls to the default key
                ' VMsg(282520) unless an empty key exists.
                Dim tmpDValue As Object = pFeature.Value(labelIndex).ToString
                Dim bFound As Boolean = False

                For Each fKey As String In styleDictionary.Keys
                    If Not fKey = StringTable.VMsg(119914) Then
                        If CType(tmpDValue, String) = fKey Then
                            bFound = True
                            foundSym = fKey
                            Exit For
                        End If
                    End If
                Next

                If bFound = False Then
                    foundSym = StringTable.VMsg(282520)
                End If

                strLabel = labelName & StringTable.VMsg(66581) & foundSym

            ElseIf rendererTag = StringTable.VMsg(119946) Then
                If pFeature.Value(labelIndex) Is Nothing OrElse IsDBNull(pFeature.Value(labelIndex)) Then
                    getLabelString = String.Empty
                    GoTo ExitSub
                End If

                Dim fieldValue As Double = CDbl(pFeature.Value(labelIndex))
                Dim normValue As String = Split(labelSymbol, StringTable.VMsg(63047), -1)(2)
                Dim bUseNorm As Boolean
                Dim normField As Integer

                If normValue = StringTable.VMsg(282553) Then
                    bUseNorm = False
                Else
                    normField = featureFields.FindField(normValue)

                    If normField = -1 Then
                        bUseNorm = False
                    Else
                        bUseNorm = True
                    End If
                End If

                ' ikey counts every key visited, the header included. The class tests rely on the
                ' dictionary returning keys in the order fc_styleDictionary added them.
                Dim ikey As Long = 0
                For Each fKey As String In styleDictionary.Keys
                    If Not fKey = StringTable.VMsg(119914) Then
                        Dim tmpdic2 As String = styleDictionary.Item(fKey)

                        Dim tmpMin As Double = CType(Split(tmpdic2, StringTable.VMsg(63047), -1)(4), Double) 'min
                        Dim tmpMax As Double = CType(Split(tmpdic2, StringTable.VMsg(63047), -1)(5), Double) 'max

                        If bUseNorm = True Then
                            ' A null or zero normaliser gives no label instead of a division.
                            If pFeature.Value(normField) Is Nothing OrElse IsDBNull(pFeature.Value(normField)) Then
                                getLabelString = String.Empty
                                GoTo ExitSub
                            End If
                            Dim normVal As Double = CDbl(pFeature.Value(normField))
                            If normVal = 0 Then
                                getLabelString = String.Empty
                                GoTo ExitSub
                            End If
                            ' Normalised values are bounded only inside the range. The first class
                            ' takes anything up to its upper bound, and the last class anything
                            ' from its lower bound. With classes 0 to 10, 10 to 20 and 20 to 30, a
                            ' ratio of -5 falls in the first class, 35 in the last, and exactly 10
                            ' in the first because the first is tested first.
                            Dim tmpVal As Double = fieldValue / normVal
                            ' The header key comes first, so the first class has index 1.
                            If ikey = 1 Then
                                If tmpVal <= tmpMax Then
                                    foundSym = fKey
                                    strLabel = labelName & StringTable.VMsg(66581) & foundSym
                                    Exit For
                                End If
                            ElseIf ikey = styleDictionary.Count - 1 Then
                                If tmpVal >= tmpMin Then
                                    foundSym = fKey
                                    strLabel = labelName & StringTable.VMsg(66581) & foundSym
                                    Exit For
                                End If
                            Else
                                If tmpVal >= tmpMin And tmpVal <= tmpMax Then
                                    foundSym = fKey
                                    strLabel = labelName & StringTable.VMsg(66581) & foundSym
                                    Exit For
                                End If

                            End If
                        Else 'handle numeric fields using min and max
                            ' Raw values must fit a range with both bounds inclusive. With the
                            ' same classes, 35 gives no label and 10 goes to the first class
                            ' tested.
                            If fieldValue >= tmpMin And fieldValue <= tmpMax Then
                                foundSym = fKey
                                strLabel = labelName & StringTable.VMsg(66581) & foundSym
                                Exit For
                            End If
                        End If

                    End If
                    ikey += 1

                Next
            Else
                ' Any other tag returns an empty label; writeLayercs never calls this method for
                ' the simple-renderer tag.
                strLabel = String.Empty
            End If

            getLabelString = strLabel

        Catch
            DialogHelper.showMsgBox(StringTable.VMsg(62918) & Err.Description & _
                          ArcMapHelper.getDebugString(), StringTable.VMsg(282626), False)
            getLabelString = String.Empty

        End Try

' The GoTo paths jump here with the result already set.
ExitSub:
    End Function
    ''' <summary>
    ''' Picks the default name field: a field named VMsg(213508), else one named VMsg(9149), else
    ''' the first field whose type is numeric or string (esriFieldType up to esriFieldTypeString).
    ''' Returns an empty string when none fits, or after a message on failure.
    ''' </summary>
    Private Function getDatasetNameField(ByVal ipFeatureClass As IFeatureClass) As String

        Dim sname As String = String.Empty
        Dim flds As IFields
        Dim i As Integer
        Dim fld As IField

        Try
            If ipFeatureClass.FindField(StringTable.VMsg(213508)) <> -1 Then
                getDatasetNameField = StringTable.VMsg(213508)
                Exit Function
            ElseIf ipFeatureClass.FindField(StringTable.VMsg(9149)) <> -1 Then
                getDatasetNameField = StringTable.VMsg(9149)
                Exit Function
            Else
                flds = ipFeatureClass.Fields
                For i = 0 To flds.FieldCount - 1
                    fld = flds.Field(i)
                    If fld.Type <= esriFieldType.esriFieldTypeString Then
                        sname = fld.Name
                        Exit For
                    End If
                Next i
                getDatasetNameField = sname
            End If

        Catch
            DialogHelper.showMsgBox(StringTable.VMsg(62918) & Err.Description & _
                          ArcMapHelper.getDebugString(), StringTable.VMsg(282661), False)
            getDatasetNameField = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns a cursor over the features in sortFieldName order, or Nothing after a message if the
    ''' sort fails. The selected and visible scopes sort the given selection set and any other scope
    ''' sorts the whole class; the query filter narrows either. An ascending value of 1 sorts
    ''' ascending, and any other value sorts descending.
    ''' </summary>
    Private Function sortLayer(ByVal inFC As IFeatureClass, ByVal sortFieldName As String, _
                              ByVal ascending As Integer, ByVal strScope As String, _
                              ByVal ipFeatureSelection As ISelectionSet, _
                              ByVal ipQueryFilter As IQueryFilter) As IFeatureCursor

        Dim gpSortTool As ITableSort
        Dim sortCursor As IFeatureCursor
        Dim ipTable As ITable

        Try

            '^! Convert to a table 

            ipTable = CType(inFC, ITable)

            gpSortTool = New TableSort

            With gpSortTool
                If strScope = StringTable.VMsg(281756) Or strScope = StringTable.VMsg(281763) Then
                    .SelectionSet = ipFeatureSelection
                Else
                    .Table = ipTable
                End If
                .QueryFilter = ipQueryFilter

                If ascending = 1 Then
                    .Ascending(sortFieldName) = True
                Else
                    .Ascending(sortFieldName) = False
                End If
                .Fields = sortFieldName
            End With


            ' Sort runs with no progress tracker. Rows then returns the sorted rows as a cursor,
            ' which exportLayers hands to writeLayercs.
            gpSortTool.Sort(Nothing)
            sortCursor = CType(gpSortTool.Rows, IFeatureCursor)

            sortLayer = sortCursor

        Catch
            DialogHelper.showMsgBox(StringTable.VMsg(62918) & Err.Description & _
                          ArcMapHelper.getDebugString(), StringTable.VMsg(282704), False)
            sortLayer = Nothing
        End Try

    End Function

    '-------------------------------------------------------
    '   Form Event for CheckboxColumn
    '-------------------------------------------------------
    Private Sub pFlexGrid_CellMouseUp(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles LayerGrid.CellMouseUp
    End Sub

    Private Sub pFlexGrid_CellContent_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LayerGrid.CellContentClick
    End Sub

    Private Sub pFlexGrid_CellLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LayerGrid.CellLeave
    End Sub

    ''' <summary>
    ''' Records the clicked cell for the list handlers and opens the editor that suits its column.
    ''' Columns 1, 3, 4, 5 and 6 get a pop-up list, columns 4 and 7 are locked or unlocked, and
    ''' columns 8 and 9 follow the label and symbol rules. Any exception, such as an empty cell
    ''' value, is swallowed.
    ''' </summary>
    Private Sub pFlexGrid_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LayerGrid.CellClick
        Dim i As Integer

        Try
            '^! Capture the initial Tab column and row
            initTabColumn = e.ColumnIndex
            initTabRow = e.RowIndex

            '^! Force the grid column to be int type
            For i = 0 To LayerGrid.RowCount - 1
                ' The numeric cleanup runs over every row on each click, header clicks included.
                ' Columns 2 and 4 fall back to 0 and column 10 to 0.8 when the cell is empty or
                ' not numeric.
                If Not LayerGrid.Rows(i).Cells(2).Value Is Nothing Then
                    If Not IsNumeric(LayerGrid.Rows(i).Cells(2).Value) Then
                        LayerGrid.Rows(i).Cells(2).Value = 0
                    End If
                Else
                    LayerGrid.Rows(i).Cells(2).Value = 0
                End If

                If Not LayerGrid.Rows(i).Cells(4).Value Is Nothing Then
                    If Not IsNumeric(LayerGrid.Rows(i).Cells(4).Value) Then
                        LayerGrid.Rows(i).Cells(4).Value = 0
                    End If
                Else
                    LayerGrid.Rows(i).Cells(4).Value = 0
                End If

                If Not LayerGrid.Rows(i).Cells(10).Value Is Nothing Then
                    If Not IsNumeric(LayerGrid.Rows(i).Cells(10).Value) Then
                        LayerGrid.Rows(i).Cells(10).Value = 0.8
                    End If
                Else
                    LayerGrid.Rows(i).Cells(10).Value = 0.8
                End If

            Next i

            ' A header row has index -1, so such clicks only hide the option list.
            If initTabRow < 0 Then
                OptionList.Visible = False
                Exit Sub
            End If

            Dim sLayer As String
            ' The clicked cell's own text preselects the matching list entry.
            sLayer = LayerGrid.Item(initTabColumn, initTabRow).Value.ToString
            OptionList.Visible = False
            SymbolList.Visible = False

            '-------------------------------------------

            Dim cellRectangle As System.Drawing.Rectangle
            cellRectangle = Me.LayerGrid.GetCellDisplayRectangle(initTabColumn, initTabRow, True)

            Dim width As Integer
            Dim height As Integer
            Dim listLeft As Integer
            Dim listTop As Integer
            Dim layerName As String
            Dim cellSize As System.Drawing.Size

            layerName = LayerGrid.Item(0, initTabRow).Value.ToString

            ' The list is placed by adding the Left and Top of the wizard, the page, the grid and
            ' the cell's display rectangle; Left values of 0, 10, 5 and 120 give an x of 135.
            listLeft = MainWizard.Left + LayerPage.Left + LayerGrid.Left + cellRectangle.Left
            listTop = MainWizard.Top + LayerPage.Top + LayerGrid.Top + cellRectangle.Top
            cellSize = LayerGrid.Item(initTabColumn, initTabRow).Size
            width = cellSize.Width

            '---------------------------------------------------
            '^!Convert the available Vertical Source list to array
            Dim ZFromNo() As String = {StringTable.VMsg(55209), StringTable.VMsg(120384), _
                                       StringTable.VMsg(282318), StringTable.VMsg(174643)}

            Dim ZFromNoZM() As String = {StringTable.VMsg(120384), _
                                         StringTable.VMsg(282318), StringTable.VMsg(174643)}

            ' The vertical source choices; column 3 removes the first one for layers without Z.
            Dim strFieldList As New List(Of String)
            strFieldList.Add(StringTable.VMsg(55209))
            strFieldList.Add(StringTable.VMsg(120384))
            strFieldList.Add(StringTable.VMsg(282318))
            strFieldList.Add(StringTable.VMsg(174643))

            Dim strUnitFieldList() As String = {StringTable.VMsg(55437), StringTable.VMsg(53798)}
            Dim strAltFieldList() As String = {StringTable.VMsg(215250), StringTable.VMsg(215267)}
            Dim pKMLLayer As ArcMapHelper.LayerExportOptions

            ' The layer name in column 0 selects the entry whose field lists feed the pop-ups.
            pKMLLayer = CType(layers.Item(layerName), ArcMapHelper.LayerExportOptions)

            If initTabColumn = 1 Then
                ' 'Layer Field
                OptionList.DataSource = pKMLLayer.layerFields

                ' Lists longer than five items are 80 pixels high and scroll; shorter ones get 15
                ' pixels per item, so three items give 45. The list is 40 pixels wider than the
                ' cell.
                If OptionList.Items.Count > 5 Then
                    height = 80
                Else
                    height = OptionList.Items.Count * 15
                End If
                OptionList.Location = New System.Drawing.Point(listLeft, listTop)
                OptionList.Width = width + 40
                OptionList.Height = height
                OptionList.SelectedItem = sLayer
                OptionList.Visible = True
                OptionList.BringToFront()

            ElseIf initTabColumn = 3 Then
                ' 'Vertical Source. ZFrom
                If pKMLLayer.hasZ = False Then
                    ' Layers without Z lose the VMsg(55209) choice, matching the Z test in
                    ' getAllLayers.
                    Dim strResult As Boolean = strFieldList.Remove(StringTable.VMsg(55209))
                End If

                If pKMLLayer.numFields.Count < 1 Then
                    Dim strResult As Boolean = strFieldList.Remove(StringTable.VMsg(9513))
                End If

                OptionList.DataSource = strFieldList

                If OptionList.Items.Count > 5 Then
                    height = 80
                Else
                    height = OptionList.Items.Count * 15
                End If
                OptionList.Location = New System.Drawing.Point(listLeft, listTop)
                OptionList.Width = width + 40
                OptionList.Height = height
                OptionList.SelectedItem = sLayer
                OptionList.Visible = True
                OptionList.BringToFront()

            ElseIf initTabColumn = 4 Then
                'ZFrom. 
                Dim zFName As String = LayerGrid.Item(3, initTabRow).Value.ToString

                ' Column 4 follows the source in column 3. VMsg(55209) and VMsg(174643) copy that
                ' text and lock the cell, VMsg(120384) offers the numeric fields, and VMsg(282318)
                ' unlocks the cell for a typed height that exportLayers converts to Double.
                If zFName = StringTable.VMsg(55209) Then
                    LayerGrid.Item(initTabColumn, initTabRow).Value = StringTable.VMsg(55209)
                    LayerGrid.Item(initTabColumn, initTabRow).ReadOnly = True

                ElseIf zFName = StringTable.VMsg(120384) Then
                    OptionList.DataSource = pKMLLayer.numFields

                    If OptionList.Items.Count > 5 Then
                        height = 80
                    Else
                        ' With one item or none, the list is 30 pixels high so it stays visible.
                        If OptionList.Items.Count > 1 Then
                            height = OptionList.Items.Count * 15
                        Else
                            height = 30
                        End If
                    End If

                    OptionList.Location = New System.Drawing.Point(listLeft, listTop)

                    OptionList.Width = width + 40
                    OptionList.Height = height

                    ' Only a value that is one of this layer's numeric fields is preselected.
                    If OptionList.Items.Contains(sLayer) Then
                        OptionList.SelectedItem = sLayer
                    End If

                    OptionList.Visible = True
                    OptionList.BringToFront()

                ElseIf zFName = StringTable.VMsg(282318) Then
                    LayerGrid.Item(initTabColumn, initTabRow).Selected = True
                    LayerGrid.Item(initTabColumn, initTabRow).ReadOnly = False
                ElseIf zFName = StringTable.VMsg(174643) Then
                    LayerGrid.Item(initTabColumn, initTabRow).Value = StringTable.VMsg(174643)
                    LayerGrid.Item(initTabColumn, initTabRow).ReadOnly = True
                End If

            ElseIf initTabColumn = 5 Then
                ' 'Unit
                OptionList.DataSource = strUnitFieldList

                If OptionList.Items.Count > 5 Then
                    height = 80
                Else
                    height = OptionList.Items.Count * 15
                End If
                OptionList.Location = New System.Drawing.Point(listLeft, listTop)
                OptionList.Width = width + 40
                OptionList.Height = height
                OptionList.SelectedItem = sLayer
                OptionList.Visible = True
                OptionList.BringToFront()

            ElseIf initTabColumn = 6 Then
                ' 'Altitude
                Dim zFName As String = LayerGrid.Item(3, initTabRow).Value.ToString

                ' Altitude choices are offered only when a vertical source is set. With
                ' VMsg(174643) as source, the altitude is forced to the same value, which
                ' exportLayers maps to the VMsg(216850) mode.
                If zFName = StringTable.VMsg(55209) Or _
                    zFName = StringTable.VMsg(120384) Or _
                    zFName = StringTable.VMsg(282318) Then

                    OptionList.DataSource = strAltFieldList

                    If OptionList.Items.Count > 5 Then
                        height = 80
                    Else
                        height = OptionList.Items.Count * 15
                    End If

                    OptionList.Location = New System.Drawing.Point(listLeft, listTop)
                    OptionList.Width = width + 40
                    OptionList.Height = height
                    OptionList.SelectedItem = sLayer
                    OptionList.Visible = True
                    OptionList.BringToFront()

                Else
                    LayerGrid.Item(initTabColumn, initTabRow).Value = StringTable.VMsg(174643)
                End If

            ElseIf initTabColumn = 7 Then
                'Extrude  
                Dim strExtrude As String = LayerGrid.Item(3, initTabRow).Value.ToString

                ' Extrude is locked off when there is no vertical source; exportLayers sets its
                ' extrude flag only for the two altitude choices.
                If strExtrude = StringTable.VMsg(174643) Then
                    LayerGrid.Item(initTabColumn, initTabRow).Value = False
                    LayerGrid.Item(initTabColumn, initTabRow).ReadOnly = True
                Else
                    LayerGrid.Item(initTabColumn, initTabRow).ReadOnly = False
                End If

            ElseIf initTabColumn = 8 Then
                ' 'Label
                If pKMLLayer.layerType = StringTable.VMsg(16461) Then
                    ' Point layers always keep their label on. For other layers, the check's
                    ' edited state sets the symbol cell: VMsg(174643) when checked and
                    ' VMsg(121847) when not.
                    LayerGrid.Item(initTabColumn, initTabRow).Value = True
                    LayerGrid.Item(initTabColumn, initTabRow).ReadOnly = True
                Else
                    Dim bDisplay As Boolean = CBool(LayerGrid.Item(initTabColumn, initTabRow).EditedFormattedValue)

                    If bDisplay = True Then
                        LayerGrid.Item(9, initTabRow).Value = StringTable.VMsg(174643)
                    Else
                        LayerGrid.Item(9, initTabRow).Value = StringTable.VMsg(121847)
                    End If
                End If

            ElseIf initTabColumn = 9 Then
                ' 'Symbol
                Dim bDisplay As Boolean = CBool(LayerGrid.Item(8, initTabRow).Value) 'Show label

                ' The symbol list opens for point layers always, and for other layers only when
                ' their label check is on.
                If Not pKMLLayer.layerType = StringTable.VMsg(16461) And bDisplay = False Then
                    Exit Sub
                End If

                SymbolList.Location = New System.Drawing.Point(listLeft, listTop)
                SymbolList.Width = width + 40
                SymbolList.Height = 80

                SymbolList.Visible = True
                SymbolList.BringToFront()

            End If

        Catch
        End Try

    End Sub

    '-------------------------------------------------------
    '   Form Event for ComboBoxColumn
    '-------------------------------------------------------
    Private Sub lstOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptionList.Click

        Try
            ' The chosen text goes into the cell recorded by pFlexGrid_CellClick. For a column 3
            ' choice, the dependent cells of the same row are then brought into line. Errors are
            ' swallowed.
            LayerGrid.Item(initTabColumn, initTabRow).Value = OptionList.Text
            OptionList.Visible = False

            Dim curLayerName As String = LayerGrid.Item(0, initTabRow).Value.ToString
            Dim pKMLLayer As ArcMapHelper.LayerExportOptions
            pKMLLayer = CType(layers.Item(curLayerName), ArcMapHelper.LayerExportOptions)

            If initTabColumn = 3 Then
                ' A Z-value source copies its text into column 4. Like the other height sources,
                ' it also moves an altitude of VMsg(174643) to VMsg(215250), so exportLayers gets
                ' a height mode.
                If OptionList.Text = StringTable.VMsg(55209) Then
                    pFlexGridSetZValue(StringTable.VMsg(55209))

                    If LayerGrid.Item(6, initTabRow).Value.ToString = StringTable.VMsg(174643) Then
                        '-> ZAltitude mode
                        LayerGrid.Item(6, initTabRow).Value = StringTable.VMsg(215250)
                    End If

                ElseIf OptionList.Text = StringTable.VMsg(120384) Then
                    'Numeric  
                    Dim zValueField As String = LayerGrid.Item(4, initTabRow).Value.ToString

                    'Remove ZValue if the selected ZFrom value is not a proper field,
                    'because layer is changed, same field name in new layer may be numeric
                    'in previous one, may be text in current layer
                    If pKMLLayer.numFields.Contains(zValueField) = False Then
                        LayerGrid.Item(4, initTabRow).Value = String.Empty
                    End If
                    If LayerGrid.Item(6, initTabRow).Value.ToString = StringTable.VMsg(174643) Then
                        '-> ZAltitude mode
                        LayerGrid.Item(6, initTabRow).Value = StringTable.VMsg(215250)
                    End If
                ElseIf OptionList.Text = StringTable.VMsg(282318) Then
                    ' A fixed height needs a number in column 4; anything else is replaced by
                    ' VMsg(74181).
                    If IsNumeric(LayerGrid.Item(4, initTabRow).Value) = False Then
                        LayerGrid.Item(4, initTabRow).Value = StringTable.VMsg(74181)
                    End If
                    If LayerGrid.Item(6, initTabRow).Value.ToString = StringTable.VMsg(174643) Then
                        LayerGrid.Item(6, initTabRow).Value = StringTable.VMsg(215250) '-> ZAltitude mode
                    End If
                ElseIf OptionList.Text = StringTable.VMsg(174643) Then
                    ' No source sets both the height value and the altitude to VMsg(174643) and
                    ' turns extrude off. exportLayers writes that state with the VMsg(216850)
                    ' mode.
                    LayerGrid.Item(4, initTabRow).Value = StringTable.VMsg(174643)
                    LayerGrid.Item(6, initTabRow).Value = StringTable.VMsg(174643)
                    LayerGrid.Item(7, initTabRow).Value = False
                End If
            End If

        Catch
        End Try

    End Sub

    Private Sub pFlexGridSetZValue(ByVal zValue As String)
        ' Writes to column 4 of the row recorded by the last cell click.
        LayerGrid.Item(4, initTabRow).Value = zValue
    End Sub

    Private Sub lstSymbols_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SymbolList.Click

        ' The chosen item text is one of the pExcludeDic keys and becomes the value of the clicked
        ' cell.
        Dim SelectedItem As ListViewItem = SymbolList.SelectedItems(0)
        LayerGrid.Item(initTabColumn, initTabRow).Value = SelectedItem.Text
        SymbolList.Visible = False

    End Sub


    Private Sub pFlexGrid_CellMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LayerGrid.CellMouseEnter

        ' Each grid column shows its own help text while the pointer is over it. Other columns
        ' clear the label, and leaving a cell restores the layer-name text.
        Select Case e.ColumnIndex
            Case 0 'layer name
                HelpLabel.Text = StringTable.VMsg(282737)

            Case 1 'feature attr (name)
                HelpLabel.Text = StringTable.VMsg(283047)

            Case 2
                HelpLabel.Text = StringTable.VMsg(283279)

            Case 3
                HelpLabel.Text = StringTable.VMsg(283559)

            Case 4
                HelpLabel.Text = StringTable.VMsg(284205)

            Case 5
                HelpLabel.Text = StringTable.VMsg(284709)

            Case 6
                HelpLabel.Text = StringTable.VMsg(285075)

            Case 7
                HelpLabel.Text = StringTable.VMsg(285635)

            Case 8
                HelpLabel.Text = StringTable.VMsg(285897)

            Case 9
                HelpLabel.Text = StringTable.VMsg(286231)

            Case 10
                HelpLabel.Text = StringTable.VMsg(286631)

            Case Else
                HelpLabel.Text = String.Empty

        End Select
    End Sub

    Private Sub pFlexGrid_CellMouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LayerGrid.CellMouseLeave
        HelpLabel.Text = StringTable.VMsg(282737)
    End Sub

    Private Sub pFlexGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerGrid.Click
        OptionList.Visible = False
        SymbolList.Visible = False
    End Sub

    'Check if the entered new value is valid or not. If not, replace it with oldvalue
    Private Sub pFlexGrid_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles LayerGrid.EditingControlShowing

        If Not TypeOf e.Control Is TextBox Then Exit Sub

        ' The grid reuses its editing TextBox between cells, so the handler is removed before it
        ' is added again; otherwise each edit would add another subscription and the check would
        ' run several times. RemoveHandler matches the delegate by target and method.
        RemoveHandler CType(e.Control, TextBox).KeyPress, New KeyPressEventHandler(AddressOf ZValueCheck4Text)
        AddHandler CType(e.Control, TextBox).KeyPress, New KeyPressEventHandler(AddressOf ZValueCheck4Text)

    End Sub

    Private Sub ZValueCheck4Text(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        Dim textBoxTemp As TextBox = CType(sender, TextBox)
        Dim keyChr As Char = e.KeyChar

        ' The check depends on the column of the last clicked cell. Column 2 takes the keys
        ' GetKeyAscii allows and refuses a key whose text, appended to the box, exceeds 100: "10"
        ' then "5" gives 105 and is refused, while "9" then "9" gives 99 and is kept.
        If initTabColumn = 2 Then

            e.Handled = ArcMapHelper.GetKeyAscii(textBoxTemp, keyChr)

            If IsNumeric(textBoxTemp.Text & CStr(keyChr)) Then
                If CInt(textBoxTemp.Text & CStr(keyChr)) > 100 Then
                    e.Handled = True
                End If
            End If
        ElseIf initTabColumn = 4 Or initTabColumn = 10 Then
            ' Columns 4 and 10 use ArcMapHelper.GetNumericKey with False; other columns accept any
            ' key.
            e.Handled = ArcMapHelper.GetNumericKey(textBoxTemp, keyChr, False)
        End If
    End Sub

    '-------------------------------------------------------
    '-------------------------------------------------------
    'write out layer information for a single layer
    Private Sub writeLayercs(ByRef curStruct As ArcMapHelper.LayerExportOptions, ByRef pCursor As IFeatureCursor, _
                            ByVal totFeatures As Integer, _
                           ByRef writer As System.Xml.XmlTextWriter, _
                           ByVal intDecimalPlaces As Integer, _
                           ByVal zFromValue As Double, _
                           ByVal strAltitudeMode As String, _
                           ByVal strExtrudeFlag As String, _
                           ByVal strGroundFlag As String, _
                           ByRef pLabelDictionary As Collection)

        ' Writes one layer folder holding its features in cursor order. For a non-simple renderer,
        ' each run of features with the same class key gets its own sub-folder named by that key,
        ' which is why exportLayers sorts the cursor by the renderer field. Exceptions are
        ' swallowed.
        Try
            Dim lastSymVal As String
            Dim numFeatures As Integer
            numFeatures = 0

            ' The layer folder carries the layer name and the flag VMsg(74181) in the same element
            ' that carries VMsg(53377) at document level.
            writer.WriteStartElement(StringTable.VMsg(172180))
            writer.WriteElementString(StringTable.VMsg(120174), curStruct.layerName)
            writer.WriteElementString(StringTable.VMsg(216713), StringTable.VMsg(74181))

            '================================================================================

            Dim pUpdateFeature As ESRI.ArcGIS.Geodatabase.IFeature
            Dim pStepProg As IStepProgressor
            ' The progress range is the feature count passed in from exportLayers, stepped once
            ' per feature.
            pStepProg = CType(m_progressDlg, IStepProgressor)
            With pStepProg
                .MinRange = 0
                .MaxRange = totFeatures
                .StepValue = 1
            End With

            pUpdateFeature = pCursor.NextFeature
            ' The simple-renderer tag VMsg(119957) labels every feature with the layer name and
            ' writes no sub-folders.
            Dim symChange As String = Split(curStruct.styleDictionary.Item(StringTable.VMsg(119914)), StringTable.VMsg(63047), -1)(0)
            lastSymVal = String.Empty

            Do While Not pUpdateFeature Is Nothing
                pStepProg.Message = CType(numFeatures, String) & StringTable.VMsg(64900) & CType(totFeatures, String) & StringTable.VMsg(216877)
                ' Cancel is polled before the feature is written. Once it returns False the loop
                ' ends, and the folders are still closed below, so the XML stays well formed.
                bContinue = m_pTrackCancel.Continue
                pStepProg.Step()

                If Not bContinue Then Exit Do

                Dim pLabelValue As String = String.Empty
                If symChange = StringTable.VMsg(119957) Then
                    pLabelValue = curStruct.layerName
                Else
                    pLabelValue = getLabelString(pUpdateFeature, curStruct.layerName, curStruct.styleDictionary)
                    Dim currSymVal As String = lastSymVal
                    ' Part [1] of the label, after VMsg(66581), is the class key; an empty label
                    ' keeps the current key.
                    If pLabelValue <> String.Empty Then currSymVal = Split(pLabelValue, StringTable.VMsg(66581), -1)(1)

                    ' A new sub-folder opens whenever the symbol key changes. An empty lastSymVal
                    ' means none is open yet, so the first change closes nothing. A feature
                    ' without a symbol key stays in the folder that is open.
                    If Not currSymVal = lastSymVal Then
                        If Not lastSymVal = String.Empty Then
                            writer.WriteEndElement()
                        End If
                        lastSymVal = currSymVal
                        writer.WriteStartElement(StringTable.VMsg(172180))
                        writer.WriteElementString(StringTable.VMsg(120174), lastSymVal)
                        writer.WriteElementString(StringTable.VMsg(216713), StringTable.VMsg(74181))
                    End If
                End If

                ' Each feature is written with the layer entry, the precision, the height
                ' settings, its class label and outSpatRef as the target reference.
                ArcMapHelper.WriteKMLFeatures(pUpdateFeature, curStruct, writer, intDecimalPlaces, zFromValue, _
                                                    strAltitudeMode, strExtrudeFlag, strGroundFlag, pLabelValue, outSpatRef)

                numFeatures += 1

                If Not bEZFrom Then
                    ' The limit counts features already written: the 101st feature is written,
                    ' numFeatures becomes 101, and the loop ends.
                    If numFeatures > 100 Then
                        If Not bExceedLimit Then
                            Dim msg As String = StringTable.VMsg(287147)
                            Dim title As String = StringTable.VMsg(287459)
                            Dim showPrompt As Boolean = False

                            Dim resBack As Boolean = DialogHelper.showMsgBox(msg, title, showPrompt)
                            bExceedLimit = True
                        End If
                        Exit Do
                    End If
                End If

                pUpdateFeature = pCursor.NextFeature
            Loop

            pStepProg.Hide()
            ' Closes the last symbol sub-folder, if one was opened, then the layer folder.
            If Not lastSymVal = String.Empty Then
                writer.WriteEndElement()
            End If
            writer.WriteEndElement()
            '------------------------------------------------------
        Catch
        End Try
    End Sub
    Private Structure LabelData
        Public labelName As String
        Public attDictionary As Dictionary(Of String, String) 'layerSymbols
        Public labelCoords As String

    End Structure
End Class
End Namespace
