' Imports the placemarks of a KML file, or of every .kml entry in a KMZ archive, into new ArcGIS
' feature classes chosen from a wizard form. The Finish handler calls LoadKmlSource, which loads
' each file into an XmlDocument and passes the first child of its root element to
' DoProccessChildNodes. That method walks the children in document order. It records names and
' schemas in form-level dictionaries, recurses into nested levels and builds geometry for each
' placemark through the geometry helpers and parseCoords. Placemarks are grouped by level name,
' geometry label and schema into feature classes. getAutoImportDataset creates each class once and
' caches it in kmlDataSets, and setFcComplete inserts one feature per geometry. The dictionaries
' are shared across files and levels, so a schema must be read before any placemark that uses it.
Imports System.Xml
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.Globalization
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.Display
Imports App.GraphicElements

Namespace SelleNex
''' <summary>
''' The fields persist for the life of the form, so every file of one KMZ and every nested level
''' shares the same schemas, schema ids, cached feature classes and progress count.
''' </summary>
Public Class ImportFromGoogleWizard

    ''' <summary>
    ''' Filled by SharedState.SetupWorkspaceObjectUI in cmdResultShape_Click; its name is the output
    ''' workspace path, its category picks the workspace factory, and wsValid gates the Finish
    ''' button.
    ''' </summary>
    Dim currentWizard As SharedState.WorkspaceInfo
    ''' <summary>
    ''' Namespace of the current document's root element. Each helper registers it under the prefix
    ''' "Placemark" because an XPath query needs a prefix to match elements that sit in a default
    ''' namespace.
    ''' </summary>
    Dim xmlNode_Current_URI As String
    ''' <summary>
    ''' Name table of the reader that loaded the current file; every helper builds its
    ''' XmlNamespaceManager on it, so it must be set before DoProccessChildNodes runs.
    ''' </summary>
    Dim xmlNode_Current_Namespace As XmlNameTable
    ''' <summary>
    ''' Declared schemas keyed by a string-table prefix plus the Schema id, or its name when there
    ''' is no id. Each value maps a SimpleField name to its type; once getAutoImportDataset has run,
    ''' the value becomes type, separator and column name.
    ''' </summary>
    Dim kmlSchemaData As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' Field sets inferred from untyped Data elements, keyed by tableName, separator and a running
    ''' number. They get the same later transformation as kmlSchemaData.
    ''' </summary>
    Dim kmlSchemaExtendedData As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' One feature class per key made of tableName, geometry label and schema name joined by the
    ''' separator. A repeated key appends to the cached class instead of creating another.
    ''' </summary>
    Dim kmlDataSets As New Dictionary(Of String, IFeatureClass)
    ''' <summary>
    ''' Names of Schema elements that carry a parent attribute; child elements whose name is in this
    ''' list are imported like placemarks.
    ''' </summary>
    Dim kmlSchemaIds As New List(Of String)

    ''' <summary>
    ''' Read once in the constructor. When False, the import stops once progressCounter passes 100.
    ''' </summary>
    Dim nzFlag As Boolean
    ''' <summary>
    ''' Raised once for each placemark reached in DoProccessChildNodes and once for each feature
    ''' inserted by setFcComplete; shared by all levels and files and never reset.
    ''' </summary>
    Dim progressCounter As Integer = 0
    ''' <summary>
    ''' Makes the limit message appear only once, even when several levels reach the limit.
    ''' </summary>
    Dim progressDialogShown As Boolean = False
    Dim xmlContent As XmlDocument = New XmlDocument
    ''' <summary>
    ''' Running total of the seconds setFcComplete spends building shapes.
    ''' </summary>
    Dim globalTempInstert As Double = 0


    Public Sub New()
        MyBase.New()

        Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Read only here, so a change in configuration affects only a newly opened wizard.
        nzFlag = ConfigReader.CheckNZ()

        Me.WizardPage.HelpText = StringTable.GetString(292403)

    End Sub

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub ImportFromGoogleWizard_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Keys = eventArgs.KeyCode
        If KeyCode = System.Windows.Forms.Keys.F1 Then
            HtmlHelpNative.ShowHelp(Me.Handle.ToInt32, StringTable.GetString(290699))
        End If
    End Sub

    Private Sub Wizard1_HelpClick() Handles Wizard.HelpClick
        HtmlHelpNative.ShowHelp(Me.Handle.ToInt32, StringTable.GetString(290699))
    End Sub

    ''' <summary>
    ''' The wizard closes only after the user confirms the prompt.
    ''' </summary>
    Private Sub Wizard1_CancelClick() Handles Wizard.CancelClick
        If MsgBox(StringTable.GetString(248152), vbQuestion + vbYesNo, StringTable.GetString(248237)) = vbYes Then Me.Close()
    End Sub

    Private Sub Wizard1_OnMoveNext(ByVal FirstPage As ETwizard.WizardPage) Handles Wizard.OnMoveNext
    End Sub

    ''' <summary>
    ''' Runs the whole import synchronously, then shows the status form modally and closes the
    ''' wizard. An exception ends the handler without a message, and the document and map references
    ''' are released in Finally in every case.
    ''' </summary>
    Private Sub Wizard1_FinishClick() Handles Wizard.FinishClick
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(SharedState.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        Dim pMXdoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim m_Map As IMap = pMXdoc.FocusMap
        Try
            Dim wizardTitle As String = Me.Text
            Dim infile As String = txtIn.Text

            Dim category As String = String.Empty
            If currentWizard.wsCategory = StringTable.GetString(172193) Then
                category = StringTable.GetString(62114)
            ElseIf currentWizard.wsCategory = StringTable.GetString(172226) Then
                category = StringTable.GetString(66164)
            ElseIf currentWizard.wsCategory = StringTable.GetString(172180) Then
                category = StringTable.GetString(68625)
            Else
                category = StringTable.GetString(68601)
            End If
            Dim addToMap As Boolean = LoadCheckBox.Checked
            Dim layerName As String = String.Empty

            Dim ReadXmlOK As Boolean

            'Create new Progress form..
            Dim progForm As New ExportStatusForm
            progForm.Text = wizardTitle
            Dim errorMessage As String = "Close program before running this process..."
            ' This message is shown before any file is read, so it appears even when the import
            ' later fails.
            DialogHelper.ShowMessage(errorMessage, wizardTitle, True)
            ' The status text below is chosen from this result, but the form only appears after
            ' both messages, positioned over the wizard.
            ReadXmlOK = LoadKmlSource(infile, currentWizard.wsName, currentWizard.wsCategory, addToMap, m_Map)
            If ReadXmlOK Then
                progForm.labInfo.Text = "Process done..."
                errorMessage = "The google KML datasets import process is done...."
                DialogHelper.ShowMessage(errorMessage, wizardTitle, True)
                errorMessage = StringTable.GetString(54038)
                DialogHelper.ShowMessage(errorMessage, "", False)
            Else
                progForm.labInfo.Text = "Error due to importing google KML..."
                errorMessage = "Error..."
                DialogHelper.ShowMessage(errorMessage, wizardTitle, True)
                errorMessage = StringTable.GetString(54038)
                DialogHelper.ShowMessage(errorMessage, "", False)
            End If
            ' The status form takes the wizard's position and owner; the wizard closes only after
            ' the user dismisses it.
            progForm.StartPosition = FormStartPosition.Manual
            progForm.Left = Me.Left
            progForm.Top = Me.Top
            progForm.Owner = Owner
            progForm.ShowDialog()
            Me.Close()
            Me.Finalize()
        Catch
            Return
        Finally
            ArcMapHelper.ReleaseObject(pMXdoc)
            ArcMapHelper.ReleaseObject(m_Map)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a file reveals the output controls of step two. A cancelled dialog leaves
    ''' everything as it was but still re-evaluates the Finish button.
    ''' </summary>
    Private Sub cmdInput_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInput.Click
        Me.FileOpenDialog.Filter = "All KML files (*.kml, *.kmz)| *.kml;*.kmz"
        If FileOpenDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtIn.Text = FileOpenDialog.FileName
            StepTwoLabel.Visible = True
            txtResult.Visible = True
            cmdResultShape.Visible = True
            LoadCheckBox.Visible = True
        End If

        DoControlEnabled()
    End Sub

    ''' <summary>
    ''' An output workspace can only be picked after an input file. A failed or cancelled selection
    ''' clears the displayed name, and DoControlEnabled then reads currentWizard.wsValid.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click

        If txtIn.Text = String.Empty Then
            MsgBox(StringTable.GetString(290839), MsgBoxStyle.OkOnly, StringTable.GetString(148))
            Return
        End If

        If SharedState.SetupWorkspaceObjectUI("KML file container", currentWizard, Me) Then
            txtResult.Text = currentWizard.wsName
        Else
            txtResult.Text = String.Empty
        End If

        DoControlEnabled()
    End Sub

    ''' <summary>
    ''' Finish is enabled only when there is both an input path and a valid workspace; every handler
    ''' that changes either of these calls this method.
    ''' </summary>
    Private Sub DoControlEnabled()
        If txtIn.Text = String.Empty Then
            Wizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If Not currentWizard.wsValid Then
            Wizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        Wizard.CurrentPage.FinishEnabled = True

    End Sub

    ''' <summary>
    ''' Returns False for a rejected extension, an exception thrown here or a level that ended on
    ''' an error. Per-placemark failures are reported in message boxes and still return True.
    ''' </summary>
    Friend Function LoadKmlSource(ByVal infile As String, ByVal workspacePath As String, ByVal category As String, ByVal loadResult As Boolean, ByVal m_Map As IMap) As Boolean

        ' Whitespace and comments are dropped at load, so the ChildNodes lists walked by the
        ' helpers contain neither whitespace text nodes nor comments.
        Dim xmlsettings As New System.Xml.XmlReaderSettings
        xmlsettings.CheckCharacters = True
        xmlsettings.IgnoreWhitespace = True
        xmlsettings.IgnoreComments = True
        xmlsettings.CloseInput = True

        Dim kmlDocument As XmlDocument = New XmlDocument

        Dim Xmlfilepath As String = String.Empty

        Dim patharray As New List(Of String)

        Try

            ' Only the last three characters decide the format, compared case-insensitively; for
            ' example "trip.KmZ" is treated as KMZ.
            Dim fileExtension As String = UCase(Strings.Right(infile, 3))

            If fileExtension <> "KMZ" And fileExtension <> "KML" Then
                DialogHelper.ShowMessage("File format is not correct. It is not an XML, KML or KMZ file.", "ImportFromGoogleWizard", False)
                Return False
            ElseIf fileExtension = "KMZ" Then
                ' Each KMZ is extracted into a new folder under the work folder, named after the
                ' file without its four-character extension. If that folder exists a counter is
                ' appended: trip.kmz gives trip, then trip1, trip2 and so on.
                Dim baseDirString As String = LicenseStore.GetWorkFolder()
                Dim zipFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(infile)
                Dim zipDirString As String = baseDirString & "\" & Strings.Left(zipFileInfo.Name, Len(zipFileInfo.Name) - 4)

                Dim FolderCounter As Integer = 1
                If My.Computer.FileSystem.DirectoryExists(zipDirString) Then
                    Dim newZipDirString As String = zipDirString & FolderCounter.ToString
                    Do While My.Computer.FileSystem.DirectoryExists(newZipDirString)
                        FolderCounter = FolderCounter + 1
                        newZipDirString = zipDirString & FolderCounter.ToString
                    Loop
                    My.Computer.FileSystem.CreateDirectory(newZipDirString)
                    zipDirString = newZipDirString
                Else
                    My.Computer.FileSystem.CreateDirectory(zipDirString)
                End If

                ' extractRoot ends with a separator so that the prefix test below cannot accept a
                ' sibling folder whose name only starts the same way, such as trip10 next to
                ' trip1.
                Dim extractRoot As String = System.IO.Path.GetFullPath(zipDirString).TrimEnd("\"c, "/"c) & System.IO.Path.DirectorySeparatorChar
                Dim ziptool As IZipArchive = New ZipArchive
                ziptool.OpenArchive(infile)
                Dim zipList As IEnumBSTR = ziptool.GetFileNames
                Dim fileName As String = zipList.[Next]()
                ' Archive entries are read one name at a time until the enumerator returns Nothing
                ' or an empty name. Only names ending in .kml are extracted; every other entry
                ' stays in the archive.
                Do While Not fileName Is Nothing And fileName <> String.Empty
                    If LCase(Strings.Right(fileName, 4)) = ".kml" Then

                        Dim entryFullPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(zipDirString, fileName))
                        ' An entry whose combined path resolves outside extractRoot, for example
                        ' through ".." segments, is neither extracted nor imported.
                        If entryFullPath.StartsWith(extractRoot, StringComparison.OrdinalIgnoreCase) Then
                            ziptool.ExtractFile(fileName, zipDirString)

                            Xmlfilepath = zipDirString & "\" & fileName
                            patharray.Add(Xmlfilepath)
                        End If

                    End If
                    fileName = zipList.[Next]()
                Loop
                ziptool.CloseArchive()
            Else
                ' A plain KML file is read from where it is; nothing is copied.
                patharray.Add(infile)
            End If

            Dim globalTimer0 As Double = DateAndTime.Timer
            Dim importOK As Boolean = True
            ' Files are imported in archive order. Because they share the form's dictionaries, a
            ' schema defined in an earlier file also applies to placemarks in later files. An
            ' empty list skips the loop, and the function returns True.
            For Each Xmlfilepath In patharray

                ' An empty path ends the loop after a message; files queued after it are not
                ' imported.
                If Xmlfilepath = String.Empty Then
                    DialogHelper.ShowMessage("No kml files found Imported database.", "ImportFromGoogleWizard", False)
                    Exit For
                End If

                ' The reader is disposed at End Using, but the form keeps its name table for the
                ' namespace managers that the helpers create later.
                Using kmlReader As XmlReader = XmlReader.Create(Xmlfilepath, xmlsettings)
                    If Not kmlReader Is Nothing Then
                        Dim defaultEncoding As System.Text.Encoding = System.Text.Encoding.Default
                        ' The same XmlDocument is reused for every file; Load replaces whatever
                        ' the previous file left in it.
                        kmlDocument.Load(kmlReader)
                    End If

                    xmlNode_Current_Namespace = kmlReader.NameTable

                    Dim xmlManager As New XmlNamespaceManager(xmlNode_Current_Namespace)
                    xmlNode_Current_URI = kmlDocument.NamespaceURI
                    xmlManager.AddNamespace("Placemark", xmlNode_Current_URI)

                End Using

                Dim documentElement As XmlElement = kmlDocument.DocumentElement
                ' The root element's namespace replaces the value set above, and it is the
                ' namespace that the helpers bind to the Placemark prefix.
                xmlNode_Current_URI = documentElement.NamespaceURI
                ' Only the first child of the root element is walked (in a usual KML this is the
                ' Document element); siblings that follow it are not read.
                Dim rootNode As XmlNode = documentElement.FirstChild
                Dim returnValue As Boolean = DoProccessChildNodes(rootNode, workspacePath, category)
                ' A failed file only marks the overall result as failed; later files are still
                ' imported.
                If Not returnValue Then importOK = False

            Next

            ' Layers are added only after every file is done: one layer for each cached feature
            ' class, named from its alias, with a view refresh after each.
            If loadResult Then
                For Each pD As String In kmlDataSets.Keys
                    Dim pFc As IFeatureClass
                    pFc = kmlDataSets(pD)
                    Dim pActiveView As IActiveView
                    pActiveView = CType(m_Map, IActiveView)

                    Dim pFLayer As IFeatureLayer = New ESRI.ArcGIS.Carto.FeatureLayer
                    pFLayer.FeatureClass = pFc
                    pFLayer.Name = pFLayer.FeatureClass.AliasName
                    m_Map.AddLayer(pFLayer)
                    pActiveView.Refresh()
                Next
            End If

            ' The elapsed time goes to the debug output only.
            Dim globalTimer1 As Double = DateAndTime.Timer
            Debug.Print("Total Timer : ")
            Debug.Print(StringTable.GetString(282358) & (globalTimer1 - globalTimer0).ToString)


            Return importOK
        Catch ex As Exception
            DialogHelper.ShowMessage("Error..." & ex.Message, Me.Name, True)
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Walks the direct children of rootNode in document order. The "name" and "Schema" children
    ''' must come before the placemarks that use them, because tableName and kmlSchemaData are read
    ''' as each placemark is reached. Returns False if anything here throws, which abandons the
    ''' remaining children at this level after a message, or if a nested level returned False.
    ''' </summary>
    Private Function DoProccessChildNodes(ByRef rootNode As XmlNode, ByVal workspacePath As String, ByVal category As String) As Boolean
        ' Each level builds its own namespace manager from the shared name table and URI, so
        ' nested calls need no arguments for namespaces.
        Dim nsmgr As New XmlNamespaceManager(xmlNode_Current_Namespace)
        nsmgr.AddNamespace("Placemark", xmlNode_Current_URI)

        Dim tableName As String = String.Empty
        Dim pFc As IFeatureClass
        Dim returnValue As Boolean
        Dim currNode As XmlNode
        Dim tableId As String
        Dim schemaName As String
        Dim schemaKind As String
        Dim shapeType As Type = Nothing
        Dim dataSetKey As String = String.Empty
        schemaName = String.Empty
        tableId = String.Empty
        schemaKind = String.Empty
        Dim outputPointsDebugString As String = String.Empty
        pFc = Nothing
        ' Both error counters are local to this level and are reported once, after its children
        ' are walked.
        Dim errorsShapeNonDefinedTypes As Integer = 0
        Dim errorsShapeMissing As Integer = 0
        Dim currentClass As Integer = 0
        Dim pProgressDlg As IProgressDialog2 = Nothing
        Dim childFailed As Boolean = False

        Try
            ' The count covers only direct Placemark children in the document's namespace and is
            ' used only to size the progress bar. Schema-id elements and nested levels are not
            ' counted.
            Dim placemarkNodes As XmlNodeList = rootNode.SelectNodes("Placemark:Placemark", nsmgr)
            Dim XmlCount As Integer = placemarkNodes.Count
            Dim currTrackCancel As ITrackCancel = New CancelTrackerClass
            Dim bContinu As Boolean = True
            ' CheckTime sets how often Continue actually polls the dialog's cancel button instead
            ' of returning at once.
            currTrackCancel.CheckTime = 10

            Dim pProgressDlgFact As IProgressDialogFactory = New ProgressDialogFactoryClass
            Dim pStepProgressor As IStepProgressor
            ' Each level opens its own progress dialog, so a nested level shows a second dialog
            ' while its parent's dialog stays open.
            pProgressDlg = CType(pProgressDlgFact.Create(currTrackCancel, 0), IProgressDialog2)
            Dim caption As String = "Data importing"
            With pProgressDlg
                .CancelEnabled = True
                .Title = caption
                .Description = "Reading KML source datasets"
                .Animation = esriProgressAnimationTypes.esriProgressSpiral
            End With

            bContinu = True
            pStepProgressor = CType(pProgressDlg, IStepProgressor)
            With pStepProgressor
                .MinRange = 1
                .MaxRange = XmlCount
                .StepValue = 1
            End With

            ' Children are walked by index in document order. A cancel request ends the walk at
            ' the next child, after the current placemark has been written.
            For rootNodeCount As Integer = 0 To rootNode.ChildNodes.Count - 1 Step 1

                If Not bContinu Then
                    Exit For
                End If

                currNode = rootNode.ChildNodes.Item(rootNodeCount)
                If currNode.Name = "name" Then
                    ' The text of the name child, after a string-table regex replacement, names
                    ' the feature classes for the placemarks that follow at this level. Nested
                    ' levels start with an empty tableName.
                    tableName = Regex.Replace(currNode.InnerText, StringTable.GetString(291212), StringTable.GetString(67104))
                ElseIf currNode.Name = "Schema" Then
                    schemaName = currNode.Attributes("name").Value
                    tableId = String.Empty
                    ' When the id attribute is present it keys the schema and the name is not
                    ' stored; for example, a schema with an id is stored as prefix & id.
                    If currNode.Attributes.GetNamedItem(StringTable.GetString(119981)) IsNot Nothing Then
                        tableId = currNode.Attributes(StringTable.GetString(119981)).Value
                    End If

                    ' A parent attribute makes the schema's name usable as an element name for
                    ' placemarks later in the walk, including in later files.
                    If currNode.Attributes.GetNamedItem("parent") IsNot Nothing Then
                        kmlSchemaIds.Add(schemaName)
                    End If

                    Dim schemaProperties As New Dictionary(Of String, String)

                    For Each schemaChildItem As XmlNode In currNode.ChildNodes
                        If schemaChildItem.Name = "SimpleField" Then
                            Dim keyChild As String = schemaChildItem.Attributes("name").Value
                            Dim valueChild As String = schemaChildItem.Attributes(StringTable.GetString(120215)).Value
                            ' A repeated SimpleField name makes Add throw, and this level then
                            ' ends through the Catch.
                            schemaProperties.Add(keyChild, valueChild)
                        End If
                    Next

                    If tableId = String.Empty Then
                        schemaName = StringTable.GetString(70815) & schemaName
                        ' A second schema with the same stored key also throws here and ends this
                        ' level.
                        kmlSchemaData.Add(schemaName, schemaProperties)
                    Else
                        tableId = StringTable.GetString(70815) & tableId
                        kmlSchemaData.Add(tableId, schemaProperties)
                    End If

                ElseIf currNode.Name = StringTable.GetString(172180) Then
                    ' The nested call shares the form's dictionaries, so schemas read earlier are
                    ' visible inside it, but it does not receive tableName. Once the limit
                    ' applies, nested levels are skipped entirely.
                    If Not nzFlag And progressCounter > 100 Then
                    Else
                        Dim childResult As Boolean = DoProccessChildNodes(currNode, workspacePath, category)
                        If Not childResult Then childFailed = True
                    End If

                ElseIf currNode.Name = StringTable.GetString(120262) Or kmlSchemaIds.Contains(currNode.Name) Then
                    ' Each reached element advances the progress bar and polls for a cancel, even
                    ' when it produces no feature.
                    pStepProgressor.Message = "Reading KML source datasets " & tableName & vbCrLf & " record count: " & currentClass.ToString & " of " & XmlCount.ToString & "..."
                    ' The cancel result is used only at the top of the next iteration, so the
                    ' current placemark is still written.
                    bContinu = currTrackCancel.[Continue]()
                    pStepProgressor.[Step]()
                    currentClass += 1
                    dataSetKey = String.Empty
                    schemaName = String.Empty
                    Dim placemarkName As String = String.Empty
                    Dim placemarkDescription As String = String.Empty
                    Dim geometryType As String = String.Empty

                    Dim pGcPoints As IGeometryCollection = New GeometryBag
                    Dim pGcLines As IGeometryCollection = New GeometryBag
                    Dim pGcPolygons As IGeometryCollection = New GeometryBag
                    Dim extendedDataDic As New Dictionary(Of String, String)
                    Dim trueExtendedDataDic As New Dictionary(Of String, String)
                    Dim schemaDic As New Dictionary(Of String, String)
                    Dim pGc As IGeometryCollection = Nothing
                    ' The parsed collection objects are the keys, so every MultiGeometry part is
                    ' kept separately with its type label, even when two parts have the same type.
                    Dim multiGeometryParts As New Dictionary(Of IGeometryCollection, String)

                    Dim geometryNode As XmlNode = currNode.SelectSingleNode("Placemark:name", nsmgr)
                    If geometryNode IsNot Nothing Then
                        placemarkName = Trim(geometryNode.InnerText)
                    Else
                        placemarkName = String.Empty
                    End If

                    geometryNode = currNode.SelectSingleNode(StringTable.GetString(291317), nsmgr)
                    If geometryNode IsNot Nothing Then
                        placemarkDescription = Trim(geometryNode.InnerText)
                    End If

                    ' Only the first geometry kind found is used, checked in the order Point,
                    ' LineString, Polygon, MultiGeometry. A placemark with none of them counts as
                    ' missing a shape and writes no feature.
                    geometryNode = currNode.SelectSingleNode("Placemark:Point", nsmgr)
                    If geometryNode IsNot Nothing Then
                        ' The geometry label stored here is the one getAutoImportDataset maps to a
                        ' point geometry type and setFcComplete uses to choose point handling.
                        geometryType = StringTable.GetString(16461)
                        pGc = getPointGeometry(geometryNode)
                        If pGc Is Nothing Then
                            errorsShapeNonDefinedTypes = errorsShapeNonDefinedTypes + 1
                        End If
                    Else
                        geometryNode = currNode.SelectSingleNode("Placemark:LineString", nsmgr)
                        If geometryNode IsNot Nothing Then
                            geometryType = StringTable.GetString(9340)
                            pGc = getLineGeometry(geometryNode)
                            If pGc Is Nothing Then
                                errorsShapeNonDefinedTypes = errorsShapeNonDefinedTypes + 1
                            End If
                        Else
                            geometryNode = currNode.SelectSingleNode("Placemark:Polygon", nsmgr)
                            If geometryNode IsNot Nothing Then
                                geometryType = StringTable.GetString(9173)
                                pGc = getPolygonGeometry(geometryNode)
                                If pGc Is Nothing Then
                                    errorsShapeNonDefinedTypes = errorsShapeNonDefinedTypes + 1
                                End If
                            Else
                                geometryNode = currNode.SelectSingleNode("Placemark:MultiGeometry", nsmgr)
                                If geometryNode IsNot Nothing Then
                                    geometryType = StringTable.GetString(120461)
                                    Dim multiGeometryType As String = String.Empty
                                    ' Each child of the MultiGeometry is matched by its element
                                    ' name against string-table labels; children with other names
                                    ' are ignored.
                                    For innerIndex As Integer = 0 To geometryNode.ChildNodes.Count - 1
                                        Dim innerGeometry As XmlNode = geometryNode.ChildNodes(innerIndex)
                                        If innerGeometry.Name = StringTable.GetString(16461) Then
                                            multiGeometryType = StringTable.GetString(16461)
                                            pGc = getPointGeometry(innerGeometry)
                                            If pGc Is Nothing Then
                                                errorsShapeNonDefinedTypes = errorsShapeNonDefinedTypes + 1
                                            Else
                                                multiGeometryParts.Add(pGc, multiGeometryType)
                                            End If
                                        ElseIf innerGeometry.Name = StringTable.GetString(120488) Then
                                            multiGeometryType = StringTable.GetString(9340)
                                            pGc = getLineGeometry(innerGeometry)
                                            If pGc Is Nothing Then
                                                errorsShapeNonDefinedTypes = errorsShapeNonDefinedTypes + 1
                                            Else
                                                multiGeometryParts.Add(pGc, multiGeometryType)
                                            End If
                                        ElseIf innerGeometry.Name = StringTable.GetString(9173) Then
                                            multiGeometryType = StringTable.GetString(9173)
                                            pGc = getPolygonGeometry(innerGeometry)
                                            If pGc Is Nothing Then
                                                errorsShapeNonDefinedTypes = errorsShapeNonDefinedTypes + 1
                                            Else
                                                multiGeometryParts.Add(pGc, multiGeometryType)
                                            End If
                                        End If
                                    Next
                                Else
                                    errorsShapeMissing = errorsShapeMissing + 1
                                End If
                            End If
                        End If
                    End If

                    ' ExtendedData is read only for real Placemark elements; elements named after
                    ' a parent-linked schema take their values from getExtendedData instead.
                    If currNode.Name = StringTable.GetString(120262) Then
                        Dim extendedData As XmlNode = currNode.SelectSingleNode("Placemark:ExtendedData", nsmgr)
                        If extendedData IsNot Nothing Then
                            Dim extendedSchemaData As XmlNode = extendedData.SelectSingleNode("Placemark:SchemaData", nsmgr)
                            If extendedSchemaData IsNot Nothing Then
                                ' The attribute value is used as the key exactly as written, so it
                                ' matches kmlSchemaData only when it equals the stored key, prefix
                                ' included. A placemark whose key matches no stored schema is
                                ' imported without schema fields.
                                schemaName = extendedSchemaData.Attributes(StringTable.GetString(120344)).Value
                                schemaKind = StringTable.GetString(291516)
                                If kmlSchemaData.ContainsKey(schemaName) Then
                                    ' Typed values come from SimpleData name and text pairs; with
                                    ' no SimpleData children, the schema is still used and the
                                    ' attribute values stay empty.
                                    Dim modeValueCollection As XmlNodeList = extendedSchemaData.SelectNodes("Placemark:SimpleData", nsmgr)
                                    If modeValueCollection.Count > 0 Then
                                        extendedDataDic = getSimpleData(modeValueCollection)
                                    End If
                                Else
                                    schemaName = String.Empty
                                End If
                            Else
                                ' Without SchemaData, untyped Data elements are read, and a schema
                                ' is inferred from their names below.
                                Dim modeValueCollection As XmlNodeList = extendedData.SelectNodes("Placemark:Data", nsmgr)
                                If modeValueCollection.Count > 0 Then
                                    extendedDataDic = getDataElements(modeValueCollection)
                                    If extendedDataDic.Count > 0 Then
                                        Dim schemaMatched As Boolean = False
                                        Dim schemaNumber As Integer = 1
                                        For Each valueProperti As String In extendedDataDic.Keys
                                            ' Every inferred field gets the type label that
                                            ' addFieldToGoogleDB turns into a string column,
                                            ' because Data elements carry no type.
                                            trueExtendedDataDic.Add(valueProperti, StringTable.GetString(120731))
                                        Next
                                        ' The candidate key starts at number 1, for example
                                        ' tableName T gives T, separator, 1.
                                        schemaName = tableName & StringTable.GetString(63047) & schemaNumber.ToString
                                        schemaKind = StringTable.GetString(291573)
                                        ' Example: T·1 is stored with fields {a,b}. A placemark
                                        ' with {a,c} does not match it, so T·2 is added. A later
                                        ' placemark with {a,b,c} matches T·1 and reuses it, so its
                                        ' c value has no column there.
                                        If kmlSchemaExtendedData.Count > 0 Then
                                            For Each pD As String In kmlSchemaExtendedData.Keys
                                                Dim nameParts() As String = Split(pD, StringTable.GetString(63047))
                                                If nameParts(0) = tableName Then
                                                    Dim trueSDEDataDic As Dictionary(Of String, String) = kmlSchemaExtendedData(pD)
                                                    ' This is a match when every field of the stored set
                                                    ' also appears in this placemark's set; extra fields
                                                    ' in the placemark do not prevent the match.
                                                    schemaMatched = equalDictionary(trueSDEDataDic, trueExtendedDataDic)
                                                    If schemaMatched Then
                                                        schemaName = pD
                                                        Exit For
                                                    End If
                                                    ' After an entry that does not match, the candidate
                                                    ' becomes that entry's number plus one, so the
                                                    ' number follows the last same-table entry visited.
                                                    schemaNumber = CInt(nameParts(1)) + 1
                                                    schemaName = tableName & StringTable.GetString(63047) & schemaNumber.ToString
                                                End If
                                            Next
                                            If Not schemaMatched Then
                                                kmlSchemaExtendedData.Add(schemaName, trueExtendedDataDic)
                                            End If
                                        Else
                                            kmlSchemaExtendedData.Add(schemaName, trueExtendedDataDic)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        schemaName = StringTable.GetString(70815) & currNode.Name
                        schemaKind = StringTable.GetString(291516)
                        ' If no schema is stored under that key, getExtendedData throws, and this
                        ' level ends through the Catch.
                        extendedDataDic = getExtendedData(currNode)
                    End If

                    ' Each MultiGeometry part becomes its own feature in the class for its part
                    ' type, with the same name, description and attributes.
                    If geometryType = StringTable.GetString(120461) Then
                        For Each multiGeometryClass As IGeometryCollection In multiGeometryParts.Keys
                            Dim geometryPart As IGeometryCollection = multiGeometryClass
                            Dim partType As String = multiGeometryParts(multiGeometryClass)
                            ' Example: tableName Roads, a line label L and schema S give the key
                            ' Roads·L·S. A later placemark with the same three values appends to
                            ' the same class.
                            dataSetKey = tableName & StringTable.GetString(63047) & partType & StringTable.GetString(63047) & schemaName
                            If kmlDataSets.ContainsKey(dataSetKey) Then
                                pFc = kmlDataSets(dataSetKey)
                            Else
                                pFc = getAutoImportDataset(workspacePath, category, tableName, partType, schemaName, schemaKind)
                                kmlDataSets.Add(dataSetKey, pFc)
                            End If
                            ' The schema dictionary is read after getAutoImportDataset has run, so
                            ' it already holds the transformed type, separator and column values
                            ' that setFcComplete splits.
                            If schemaName <> String.Empty Then
                                If schemaKind = StringTable.GetString(291516) Then
                                    schemaDic = kmlSchemaData(schemaName)
                                ElseIf schemaKind = StringTable.GetString(291573) Then
                                    schemaDic = kmlSchemaExtendedData(schemaName)
                                Else
                                    schemaDic = Nothing
                                End If
                            Else
                                schemaDic = Nothing
                            End If
                            setFcComplete(pFc, partType, placemarkName, placemarkDescription, geometryPart, extendedDataDic, schemaDic)
                        Next
                    ElseIf geometryType <> String.Empty Then
                        dataSetKey = tableName & StringTable.GetString(63047) & geometryType & StringTable.GetString(63047) & schemaName
                        If kmlDataSets.ContainsKey(dataSetKey) Then
                            pFc = kmlDataSets(dataSetKey)
                        Else
                            pFc = getAutoImportDataset(workspacePath, category, tableName, geometryType, schemaName, schemaKind)
                            kmlDataSets.Add(dataSetKey, pFc)
                        End If
                        If schemaName <> String.Empty Then
                            If schemaKind = StringTable.GetString(291516) Then
                                schemaDic = kmlSchemaData(schemaName)
                            ElseIf schemaKind = StringTable.GetString(291573) Then
                                schemaDic = kmlSchemaExtendedData(schemaName)
                            Else
                                schemaDic = Nothing
                            End If
                        Else
                            schemaDic = Nothing
                        End If
                        setFcComplete(pFc, geometryType, placemarkName, placemarkDescription, pGc, extendedDataDic, schemaDic)
                    End If

                    ' Counted for every element that reaches this branch, written or not; together
                    ' with the increment in setFcComplete, a single-geometry placemark adds two.
                    progressCounter += 1
                    If Not nzFlag Then
                        If progressCounter > 100 Then
                            If Not progressDialogShown Then
                                DialogHelper.ShowMessage(StringTable.GetString(291588), StringTable.GetString(291900), False)
                                progressDialogShown = True
                            End If
                            ' Exit For leaves only this level. Parent levels then skip further
                            ' nested levels and leave at their own next placemark.
                            Exit For
                        End If
                    End If
                End If
            Next
            ' Each of these messages appears at most once per level, however many placemarks
            ' failed.
            If errorsShapeNonDefinedTypes > 0 Then
                DialogHelper.ShowMessage(StringTable.GetString(291943), StringTable.GetString(292030), False)
            End If
            If errorsShapeMissing > 0 Then
                DialogHelper.ShowMessage(StringTable.GetString(292053), StringTable.GetString(292030), False)
            End If

            ' The dialog is hidden and released before returning. The result reflects only nested
            ' failures, because errors at this level go to the Catch.
            pProgressDlg.HideDialog()

            ArcMapHelper.ReleaseObject(pProgressDlg)
            returnValue = Not childFailed
        Catch ex As Exception
            ' The remaining children of this level are abandoned, but placemarks already written
            ' stay in their feature classes.
            DialogHelper.ShowMessage("Error..." & ex.Message, Me.Name, True)
            If pProgressDlg IsNot Nothing Then pProgressDlg.HideDialog()
            ArcMapHelper.ReleaseObject(pProgressDlg)
            returnValue = False
        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Returns the coordinates as a Z-aware multipoint viewed as a geometry collection. It returns
    ''' Nothing when the coordinates element is absent (reading its InnerXml then throws into the
    ''' Catch), when parsing fails or when no tuple parsed; every tuple is kept, and setFcComplete
    ''' uses only the first.
    ''' </summary>
    Private Function getPointGeometry(ByRef currNode As XmlNode) As IGeometryCollection
        Try
            Dim pcn As IGeometryCollection = New GeometryBag
            Dim nsmgr As New XmlNamespaceManager(xmlNode_Current_Namespace)
            nsmgr.AddNamespace("Placemark", xmlNode_Current_URI)
            Dim pGeo As XmlNode = currNode.SelectSingleNode("Placemark:coordinates", nsmgr)
            Dim pcPoint As IPointCollection = parseCoords(pGeo.InnerXml)
            If pcPoint Is Nothing Then
                Return Nothing
            End If

            If pcPoint.PointCount > 0 Then
                pcn = CType(pcPoint, IGeometryCollection)
                Return pcn
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses exactly like getPointGeometry; the order of points in the collection is the vertex
    ''' order that setFcComplete joins into a polyline.
    ''' </summary>
    Private Function getLineGeometry(ByRef currNode As XmlNode) As IGeometryCollection
        Try
            Dim pcn As IGeometryCollection = New GeometryBag
            Dim nsmgr As New XmlNamespaceManager(xmlNode_Current_Namespace)
            nsmgr.AddNamespace("Placemark", xmlNode_Current_URI)
            Dim pGeo As XmlNode = currNode.SelectSingleNode("Placemark:coordinates", nsmgr)
            Dim pcPoint As IPointCollection = parseCoords(pGeo.InnerXml)
            If pcPoint Is Nothing Then
                Return Nothing
            End If

            If pcPoint.PointCount > 0 Then
                pcn = CType(pcPoint, IGeometryCollection)
                Return pcn
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Each boundary child matched by the two string-table names adds one point collection, so the
    ''' result holds one member per ring in document order. A boundary without coordinates makes the
    ''' whole polygon return Nothing.
    ''' </summary>
    Private Function getPolygonGeometry(ByRef currNode As XmlNode) As IGeometryCollection
        Try
            Dim tempGc As IGeometryCollection = New GeometryBag
            Dim nsmgr As New XmlNamespaceManager(xmlNode_Current_Namespace)
            nsmgr.AddNamespace("Placemark", xmlNode_Current_URI)

            ' The loop variable is typed XmlElement; this relies on the reader settings having
            ' removed whitespace and comment nodes.
            For Each geoElement As System.Xml.XmlElement In currNode.ChildNodes
                If geoElement.Name = StringTable.GetString(120539) Or geoElement.Name = StringTable.GetString(120611) Then
                    Dim pGeo0 As XmlNode = geoElement.SelectSingleNode(StringTable.GetString(292171), nsmgr)
                    Dim pcPoint0 As IPointCollection = parseCoords(pGeo0.InnerXml)
                    If pcPoint0 IsNot Nothing Then
                        ' An empty point collection is still added; setFcComplete later drops
                        ' rings with fewer than three points.
                        tempGc.AddGeometry(CType(pcPoint0, IGeometry))
                    End If
                End If
            Next
            If tempGc.GeometryCount > 0 Then
                Return tempGc
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Each whitespace-separated tuple of the coordinates text is one point. Within a tuple, the
    ''' first two comma fields are x and y, parsed with invariant culture. Example: "1.5,2.5,10 3,4"
    ''' gives (1.5, 2.5, 10) and (3, 4, 0). A tuple whose x or y fails to parse is skipped. Input
    ''' with no valid tuple returns an empty collection, not Nothing.
    ''' </summary>
    Private Function parseCoords(ByRef coordString As String) As IPointCollection

        ' Invariant culture makes "1.5" parse as one and a half whatever the user's regional
        ' settings are.
        Dim ci As IFormatProvider = CultureInfo.InvariantCulture
        Try

            Dim pcol As IPointCollection = New Multipoint()
            Dim pnt As IPoint
            Dim coordinateArray() As String
            Dim coordinateArrayCount As Integer
            Dim n As Integer
            Dim y0 As Double
            Dim x0 As Double
            Dim dsucces As Boolean
            Dim zFloat As Double
            Dim delimeterArray() As String
            Dim coordinateTriplet As String
            Dim zAware As IZAware
            ' Tuples are separated by any whitespace (newlines, indents, spaces).
            Dim stringX As String = Regex.Replace(coordString, "\s+", ";")
            ' Example: "\n 1,2 3,4\n" becomes ";1,2;3,4;", which splits into "", "1,2", "3,4", "".
            ' The empty pieces are skipped by the length check below.
            coordinateArray = Split(Trim(stringX), ";")
            If coordinateArray.Length > 0 Then
                coordinateArrayCount = (coordinateArray.Length) - 1
                For n = 0 To coordinateArrayCount
                    coordinateTriplet = Trim(coordinateArray(n))
                    If Len(Trim(coordinateTriplet)) > 0 Then 'this makes sure no points are added if there are "extra slashes" in end of coords string

                        delimeterArray = Split(coordinateTriplet, ",")
                        ' A tuple needs at least one comma; a bare "5" yields no point.
                        If UBound(delimeterArray) > 0 Then

                            dsucces = Double.TryParse(delimeterArray(0), NumberStyles.Any, ci, x0) And Double.TryParse(delimeterArray(1), NumberStyles.Any, ci, y0)
                            If dsucces Then
                                dsucces = True
                            Else
                                dsucces = False
                            End If

                        Else
                            dsucces = False
                        End If
                        If dsucces Then

                            ' Z is read only when a tuple has exactly three fields. "1,2,3,4"
                            ' keeps x and y but gets Z 0, and an unparsable third field also gives
                            ' Z 0.
                            If UBound(delimeterArray) = 2 Then
                                If Double.TryParse(delimeterArray(2), NumberStyles.Any, ci, zFloat) Then
                                Else
                                    zFloat = 0
                                End If
                            Else
                                zFloat = 0
                            End If

                            pnt = New ESRI.ArcGIS.Geometry.Point
                            pnt.PutCoords(x0, y0)
                            ' Each point is made Z-aware so that its Z survives in the Z-aware
                            ' collection and in the feature classes, which are created with HasZ.
                            zAware = CType(pnt, IZAware)
                            zAware.ZAware = True
                            pnt.Z = zFloat
                            pcol.AddPoint(pnt)

                        End If
                    End If
                Next
            Else
                Return Nothing
            End If

            ' The collection itself is marked Z-aware; an empty collection is returned too, not
            ' Nothing.
            zAware = CType(pcol, IZAware)
            zAware.ZAware = True
            Return pcol

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Pairs each SimpleData name attribute with the element's text. A repeated name throws from
    ''' Add, which is not caught here, so the calling level ends through its Catch.
    ''' </summary>
    Private Function getSimpleData(ByRef modeValueCollection As XmlNodeList) As Dictionary(Of String, String)
        Dim kmlSchemaDic As New Dictionary(Of String, String)
        Dim key As String
        Dim value As String
        Dim nodeChildItem As XmlNode

        For Each nodeChildItem In modeValueCollection
            key = nodeChildItem.Attributes("name").Value
            value = nodeChildItem.InnerText
            kmlSchemaDic.Add(key, value)
        Next

        Return kmlSchemaDic

    End Function

    ''' <summary>
    ''' Returns one entry for every field of the stored schema, each with the text of the matching
    ''' child or an empty string. Children that are not in the schema are ignored, and a missing
    ''' schema key throws to the caller.
    ''' </summary>
    Private Function getExtendedData(ByRef extendedDataNode As XmlNode) As Dictionary(Of String, String)
        Dim nsmgr As New XmlNamespaceManager(xmlNode_Current_Namespace)
        nsmgr.AddNamespace("Placemark", xmlNode_Current_URI)
        Dim kmlExtendedDic As New Dictionary(Of String, String)

        Dim valueString As String
        Dim schemaLookupKey As String = StringTable.GetString(70815) & extendedDataNode.Name
        Dim schemaFields As Dictionary(Of String, String) = kmlSchemaData(schemaLookupKey)

        For Each fieldName As String In schemaFields.Keys
            ' The query path is a string-table prefix followed by the field name, resolved with
            ' the Placemark prefix bound to the document namespace.
            Dim fieldPath As String = StringTable.GetString(292239) & fieldName
            Dim fieldNode As XmlNode = extendedDataNode.SelectSingleNode(fieldPath, nsmgr)
            If fieldNode IsNot Nothing Then
                valueString = fieldNode.InnerText
            Else
                valueString = String.Empty
            End If
            kmlExtendedDic.Add(fieldName, valueString)
        Next
        Return kmlExtendedDic

    End Function

    ''' <summary>
    ''' Keeps the first value when a name repeats. A Data element without a value child makes Item
    ''' return Nothing, and reading its InnerText then throws to the caller.
    ''' </summary>
    Private Function getDataElements(ByRef modeValueCollection As XmlNodeList) As Dictionary(Of String, String)
        Dim kmlSchemaDic As New Dictionary(Of String, String)
        Dim key As String
        Dim value As String
        Dim nodeChild As XmlNode

        For Each nodeChild In modeValueCollection
            key = nodeChild.Attributes("name").Value
            ' Item matches the child element by name, so this relies on the value element using
            ' the default namespace without a prefix.
            value = nodeChild.Item("value").InnerText
            If Not kmlSchemaDic.ContainsKey(key) Then kmlSchemaDic.Add(key, value)
        Next
        Return kmlSchemaDic
    End Function

    ''' <summary>
    ''' Creates a new feature class for one dataset key and adds its columns; it returns Nothing
    ''' after a message if any step throws.
    ''' </summary>
    Private Function getAutoImportDataset(ByVal workspacePath As String, ByVal category As String, ByVal dataClass As String, ByVal geometryTypeX As String, ByVal schemaKey As String, ByVal schemaKind As String) As IFeatureClass
        Dim nameExists As Boolean
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pFeatureWorkspace As IFeatureWorkspace = Nothing
        Dim theFCname As String = String.Empty
        Dim testfile As String = String.Empty
        Dim fieldLength As Integer
        Dim fieldPrecision As Integer

        Try
            Dim pSpatialReferenceEnvironment As ISpatialReferenceFactory = New SpatialReferenceEnvironment
            Dim sourceSpatRef As ISpatialReference2 = CType(pSpatialReferenceEnvironment.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984), ISpatialReference2)
            ' The false origin (-180,-90) and a million units per degree give coordinates a
            ' resolution of one millionth of a degree over the whole globe; Z is kept between
            ' -1,000,000 and 1,000,000.
            sourceSpatRef.SetFalseOriginAndUnits(-180, -90, 1000000)
            sourceSpatRef.SetZDomain(-1000000, 1000000)

            Dim pWorkspaceFactory As IWorkspaceFactory = Nothing

            ' Each of the three categories opens its own workspace type from workspacePath. For
            ' any other category no workspace is opened, and CreateFeatureClass below throws into
            ' the Catch.
            If category = StringTable.GetString(172193) Or category = StringTable.GetString(172226) Then
                If category = StringTable.GetString(172193) Then
                    Dim factoryType As Type = GetType(ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory)
                    Dim factory As Object = Activator.CreateInstance(factoryType)
                    pWorkspaceFactory = CType(factory, IWorkspaceFactory)

                ElseIf category = StringTable.GetString(172226) Then
                    Dim coverageFactoryType As Type = GetType(ESRI.ArcGIS.DataSourcesFile.ArcInfoWorkspaceFactory)
                    Dim coverageFactory As Object = Activator.CreateInstance(coverageFactoryType)
                    pWorkspaceFactory = CType(coverageFactory, IWorkspaceFactory)
                End If

                'open the workspace from the output path
                pFeatureWorkspace = CType(pWorkspaceFactory.OpenFromFile(workspacePath, 0), IFeatureWorkspace)
                Dim workspace As IWorkspace2 = CType(pFeatureWorkspace, IWorkspace2)
                theFCname = dataClass

                'Does the feature class exist already?
                nameExists = workspace.NameExists(esriDatasetType.esriDTFeatureClass, dataClass)
                ' Existing names get a numeric suffix: if Roads and Roads1 exist, the new class is
                ' Roads2.
                If nameExists Then
                    Dim fileNamber As Integer = 0
                    Do While nameExists
                        fileNamber += 1
                        theFCname = dataClass & fileNamber
                        nameExists = workspace.NameExists(esriDatasetType.esriDTFeatureClass, theFCname)
                    Loop
                End If

            ElseIf category = StringTable.GetString(172180) Then

                Dim gdbFactoryType As Type = GetType(ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory)
                Dim gdbFactory As Object = Activator.CreateInstance(gdbFactoryType)
                pWorkspaceFactory = CType(gdbFactory, IWorkspaceFactory)
                pFeatureWorkspace = CType(pWorkspaceFactory.OpenFromFile(workspacePath, 0), IFeatureWorkspace)
                theFCname = dataClass
                nameExists = CType(pFeatureWorkspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, dataClass)

                If nameExists Then
                    Dim fileNamber As Integer = 0
                    Do While nameExists
                        fileNamber += 1
                        theFCname = dataClass & fileNamber
                        nameExists = CType(pFeatureWorkspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, theFCname)
                    Loop
                End If
            End If

            Dim outfields As IFields = New Fields()
            Dim fieldsEdit As IFieldsEdit = CType(outfields, IFieldsEdit)

            'Set up a geometry definition and assign a spatial reference (which must include a false origin)
            Dim pGeometryDef As IGeometryDef = New GeometryDef
            Dim geometrydefEdit As IGeometryDefEdit = CType(pGeometryDef, IGeometryDefEdit)
            With geometrydefEdit
                ' Only the polygon, polyline, point and multipoint labels are mapped; the
                ' multigeometry label never reaches this method, because each part is passed with
                ' its own type.
                If geometryTypeX = StringTable.GetString(9173) Then
                    .GeometryType = esriGeometryType.esriGeometryPolygon
                ElseIf geometryTypeX = StringTable.GetString(9340) Then
                    .GeometryType = esriGeometryType.esriGeometryPolyline
                ElseIf geometryTypeX = StringTable.GetString(16461) Then
                    .GeometryType = esriGeometryType.esriGeometryPoint
                ElseIf geometryTypeX = StringTable.GetString(54210) Then
                    .GeometryType = esriGeometryType.esriGeometryMultipoint
                End If

                .SpatialReference = sourceSpatRef
                .HasM = False
                ' HasZ matches the Z-aware geometry that parseCoords and setFcComplete produce.
                .HasZ = True
            End With

            'Add the fields to define the attributes

            Dim shapeField As IField = New ESRI.ArcGIS.Geodatabase.Field
            Dim fieldEdit As IFieldEdit = CType(shapeField, IFieldEdit)
            ' The object id field is added first, under a string-table name.
            fieldEdit.Name = StringTable.GetString(66492)
            fieldEdit.Type = esriFieldType.esriFieldTypeOID
            fieldsEdit.AddField(shapeField)

            shapeField = New ESRI.ArcGIS.Geodatabase.Field
            fieldEdit = CType(shapeField, IFieldEdit)
            fieldEdit.Name = "SHAPE"
            fieldEdit.Type = esriFieldType.esriFieldTypeGeometry
            fieldEdit.GeometryDef = geometrydefEdit
            fieldsEdit.AddField(shapeField)

            ' "SHAPE" here must equal the geometry field's name added above.
            pFeatureClass = pFeatureWorkspace.CreateFeatureClass(theFCname, outfields, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")

            If Not pFeatureClass Is Nothing Then
                ' The name and description columns are 100 and 250 characters long; setFcComplete
                ' truncates values to the same lengths.
                addFieldToGoogleDB(pFeatureClass, StringTable.GetString(292259), StringTable.GetString(120731), 100, 0, StringTable.GetString(7870), 0)
                addFieldToGoogleDB(pFeatureClass, StringTable.GetString(292274), StringTable.GetString(120731), 250, 0, StringTable.GetString(7870), 0)

                ' Schema columns are added only when the placemark had a schema; schemaKind
                ' chooses the dictionary, and a kind other than the declared one is read from the
                ' inferred dictionary.
                If Not schemaKey = String.Empty Then
                    Dim ToschemaDictonary As New Dictionary(Of String, String)

                    If schemaKind = StringTable.GetString(291516) Then
                        ToschemaDictonary = kmlSchemaData(schemaKey)
                    Else
                        ToschemaDictonary = kmlSchemaExtendedData(schemaKey)
                    End If

                    If ToschemaDictonary IsNot Nothing Then
                        ' After transformation each value reads type, separator, column. A class
                        ' created later for the same schema transforms again, which appends
                        ' another column part, but indexes 0 and 1 stay the same because names
                        ' come from the same keys in the same order.
                        ToschemaDictonary = transformDictonay(ToschemaDictonary, category)
                        For Each fieldKey As String In ToschemaDictonary.Keys
                            Dim schemakeyName As String = fieldKey
                            Dim schemaValue As String = ToschemaDictonary.Item(fieldKey)
                            Dim dataSetCon() As String = Split(schemaValue, StringTable.GetString(63047))

                            ' Length and precision follow the type group; for example, the double
                            ' labels give 16 and 8, and an unknown label falls back to a
                            ' 50-character column.
                            If dataSetCon(0) = StringTable.GetString(120731) Or dataSetCon(0) = StringTable.GetString(292291) Then
                                fieldLength = 50
                                fieldPrecision = 0
                            ElseIf dataSetCon(0) = StringTable.GetString(120707) Or dataSetCon(0) = StringTable.GetString(120720) Then
                                fieldLength = 16
                                fieldPrecision = 8
                            ElseIf dataSetCon(0) = StringTable.GetString(69856) Or dataSetCon(0) = StringTable.GetString(292306) Then
                                fieldLength = 16
                                fieldPrecision = 0
                            ElseIf dataSetCon(0) = StringTable.GetString(292315) Or dataSetCon(0) = StringTable.GetString(292326) Then
                                fieldLength = 8
                                fieldPrecision = 0
                            Else
                                fieldLength = 50
                                fieldPrecision = 0
                            End If
                            addFieldToGoogleDB(pFeatureClass, dataSetCon(1), dataSetCon(0), fieldLength, fieldPrecision, StringTable.GetString(7870), 0)
                        Next
                    End If

                    If schemaKind = StringTable.GetString(291516) Then
                        ' Storing the transformed dictionary back lets setFcComplete find each KML
                        ' field's column name at index 1.
                        kmlSchemaData(schemaKey) = ToschemaDictonary
                    Else
                        kmlSchemaExtendedData(schemaKey) = ToschemaDictonary
                    End If
                End If
            End If

            Return pFeatureClass

        Catch ex As Exception
            ' Err.Description carries the message of the exception caught here.
            Dim messageString As String = StringTable.GetString(62918) & Err.Description & ArcMapHelper.GetNewLine()

            DialogHelper.ShowMessage(messageString, StringTable.GetString(292339), False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns each KML field name into a column name and returns a new dictionary with the same
    ''' keys, whose values are the original type, the separator and the column name. The names are
    ''' cleaned by a string-table regex, shortened or renamed, and de-duplicated within this schema.
    ''' </summary>
    Private Function transformDictonay(ByRef ToschemaDictonary As Dictionary(Of String, String), ByRef category As String) As Dictionary(Of String, String)
        Dim newFieldname As String = String.Empty
        Dim appendArray As New List(Of String)
        Dim resultSchemaDic As New Dictionary(Of String, String)

        For Each schemaKey As String In ToschemaDictonary.Keys
            Dim cleanFieldname As String = Regex.Replace(schemaKey, StringTable.GetString(291212), StringTable.GetString(67104))
            ' Names longer than ten characters are cut to ten only for the file-geodatabase
            ' category; other categories keep the full cleaned name.
            If Len(cleanFieldname) > 10 Then
                If category = StringTable.GetString(172180) Then
                    newFieldname = Strings.Left(cleanFieldname, 10)
                Else
                    newFieldname = cleanFieldname
                End If

            ElseIf UCase(cleanFieldname) = StringTable.GetString(213652) Then
                ' Names equal, ignoring case, to two string-table entries or to "SHAPE" are
                ' replaced; "SHAPE" is the geometry field's name in getAutoImportDataset.
                newFieldname = StringTable.GetString(143798)
            ElseIf UCase(cleanFieldname) = StringTable.GetString(66499) Then
                newFieldname = StringTable.GetString(143798)
            ElseIf UCase(cleanFieldname) = "SHAPE" Then
                newFieldname = StringTable.GetString(289723)
            Else
                newFieldname = cleanFieldname
            End If

            ' Example for the file-geodatabase category, assuming the cleanup leaves these names
            ' unchanged: "population_total" becomes "population", then "population_male" collides
            ' and becomes "populati1".
            If appendArray.Contains(newFieldname) Then
                Dim fileNamber As Integer = 1
                Do
                    If category = StringTable.GetString(172180) Then
                        newFieldname = Strings.Left(cleanFieldname, 8) & fileNamber
                    Else
                        newFieldname = cleanFieldname & fileNamber
                    End If

                    fileNamber += 1
                    ' After suffix 98 the loop stops and the last candidate is used even if it is
                    ' taken; addFieldToGoogleDB then skips it, because the name already exists.
                    If fileNamber > 98 Then Exit Do
                Loop While appendArray.Contains(newFieldname)
            End If
            appendArray.Add(newFieldname)
            Dim schemkeyValue As String = ToschemaDictonary.Item(schemaKey)
            ' The key stays the original KML field name, because placemark values are looked up by
            ' that name.
            resultSchemaDic.Add(schemaKey, schemkeyValue & StringTable.GetString(63047) & newFieldname)
        Next

        Return resultSchemaDic

    End Function

    ''' <summary>
    ''' Adds one column unless a field with that name already exists. A rejected column is reported
    ''' and absent. Later values for it are skipped because FindField returns -1.
    ''' </summary>
    Private Sub addFieldToGoogleDB(ByVal MyFeatureClass As IFeatureClass, ByVal nodeName As String, ByVal dataType As String, ByVal valueLength As Integer, ByVal valuePrecision As Integer, ByVal strDefault As String, Optional ByVal defaultDoubleValue As Integer = 0)
        ' FindField is checked before anything is set, so a name that already exists (the name and
        ' description columns, or a duplicate) leaves the class unchanged.
        Dim pFld As IField

        Try
            pFld = New Field
            ' By using the IFieldEdit interface we are able to directly edit the names of the fields using the ".name"
            Dim pFldEdit As IFieldEdit = DirectCast(pFld, IFieldEdit) 'Explicit cast to IFieldEdit as we need access to the name parameter.

            If Not MyFeatureClass.FindField(nodeName) = -1 Then Exit Sub

            With pFldEdit
                .Editable = True
                .Length = valueLength
                .Precision = valueLength
                .IsNullable = True
                .Name = nodeName
                ' Type labels are grouped in pairs for string, double, integer and small integer;
                ' any other label becomes a string column.
                If dataType = StringTable.GetString(120731) Or dataType = StringTable.GetString(292291) Then
                    .Type = esriFieldType.esriFieldTypeString
                    .DefaultValue = strDefault
                ElseIf dataType = StringTable.GetString(120707) Or dataType = StringTable.GetString(120720) Then
                    .Type = esriFieldType.esriFieldTypeDouble
                    .Scale = valuePrecision
                    .DefaultValue = defaultDoubleValue
                ElseIf dataType = StringTable.GetString(69856) Or dataType = StringTable.GetString(292306) Then
                    .Type = esriFieldType.esriFieldTypeInteger
                    .DefaultValue = defaultDoubleValue
                ElseIf dataType = StringTable.GetString(292315) Or dataType = StringTable.GetString(292326) Then
                    .Type = esriFieldType.esriFieldTypeSmallInteger
                    .DefaultValue = defaultDoubleValue
                Else
                    .Type = esriFieldType.esriFieldTypeString
                    .DefaultValue = strDefault
                End If
            End With

            MyFeatureClass.AddField(pFld)

        Catch ex As Exception
            DialogHelper.ShowMessage(StringTable.GetString(62918) & ex.Message & ArcMapHelper.GetNewLine(), StringTable.GetString(292339), False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one feature for a placemark or for one MultiGeometry part. Any exception, including a
    ''' failed conversion of an attribute value, shows a message and inserts nothing; the cursor and
    ''' buffer are released either way.
    ''' </summary>
    Private Sub setFcComplete(ByVal pFc As IFeatureClass, ByVal geometryType As String, ByVal placemarkName As String, ByVal placemarkDescription As String, ByVal pGc As IGeometryCollection, ByRef extendedDic As Dictionary(Of String, String), ByRef schemaDic As Dictionary(Of String, String))
        Dim pFcursor As IFeatureCursor = Nothing
        Dim pFeatBuff As IFeatureBuffer = Nothing
        Dim gField As IField = Nothing
        Dim p0 As IZAware
        Try

            Dim globalTimer0 As Double = DateAndTime.Timer
            ' The same string-table names that getAutoImportDataset used; -1 when the column could
            ' not be added, and the value is then skipped.
            Dim nameIndex As Integer = pFc.FindField(StringTable.GetString(292259))
            Dim descIndex As Integer = pFc.FindField(StringTable.GetString(292274))
            ' A buffered insert cursor is opened for this single feature and flushed right after
            ' the insert.
            pFcursor = pFc.Insert(True)
            pFeatBuff = pFc.CreateFeatureBuffer

            If geometryType = StringTable.GetString(16461) Then
                Dim pPtColl As IPoint = New ESRI.ArcGIS.Geometry.Point
                ' Only the first parsed point is used; coordinates "1,2 3,4" give a point at
                ' (1,2).
                Dim pGeometry As IGeometry = pGc.Geometry(0)
                pPtColl = CType(pGeometry, IPoint)

                If Not pPtColl.IsEmpty Then
                    p0 = CType(pPtColl, IZAware)
                    p0.ZAware = True
                    ' An undefined Z is replaced with 0 before the point is stored.
                    If ArcMapHelper.IsZUndefined(pPtColl) Then
                        pPtColl.Z = 0
                    End If

                    pFeatBuff.Shape = pPtColl
                End If

            ElseIf geometryType = StringTable.GetString(9340) Then
                Dim lineShape As IPolyline = New Polyline
                Dim resultpolyLine As IPointCollection = New Polyline
                ' The points are joined in their parsed order into one polyline path.
                For namePolyLineField As Integer = 0 To pGc.GeometryCount - 1
                    resultpolyLine.AddPoint(CType(pGc.Geometry(namePolyLineField), IPoint))
                Next
                lineShape = CType(resultpolyLine, IPolyline)
                p0 = CType(lineShape, IZAware)
                p0.ZAware = True
                pFeatBuff.Shape = lineShape

            ElseIf geometryType = StringTable.GetString(9173) Then
                Dim polygonShape As IPolygon = New Polygon
                Dim resultpolyGon As IGeometryCollection = New Polygon
                For namePolyGonField As Integer = 0 To pGc.GeometryCount - 1
                    Dim pPtCollRespons As ISegmentCollection = New Ring
                    Dim modPolyGonGeom1 As IPointCollection = CType(pGc.Geometry(namePolyGonField), IPointCollection)
                    ' Rings with fewer than three points are skipped; a polygon whose rings are
                    ' all skipped is stored with an empty shape.
                    If modPolyGonGeom1.PointCount > 2 Then

                        ' The first point is appended to close the ring. With points A,B,C the
                        ' list becomes A,B,C,A, the loop runs from 0 to 2, and the segments are
                        ' A-B, B-C and C-A.
                        modPolyGonGeom1.AddPoint(modPolyGonGeom1.Point(0))
                        Dim polyGonPtCount As Integer = modPolyGonGeom1.PointCount - 2
                        For polyGonPointIndex As Integer = 0 To polyGonPtCount
                            Dim pntFrom As IPoint = modPolyGonGeom1.Point(polyGonPointIndex)
                            Dim PntTo As IPoint = modPolyGonGeom1.Point(polyGonPointIndex + 1)
                            Dim RespLine As ILine = New Line
                            RespLine.PutCoords(pntFrom, PntTo)
                            pPtCollRespons.AddSegment(CType(RespLine, ISegment))
                        Next
                        p0 = CType(pPtCollRespons, IZAware)
                        p0.ZAware = True
                        Dim ringGeometry As IGeometry = CType(pPtCollRespons, IGeometry)
                        ' Each built ring is added to the polygon as one part, in the order the
                        ' boundaries appeared.
                        resultpolyGon.AddGeometries(1, ringGeometry)

                    End If
                Next
                If resultpolyGon IsNot Nothing Then
                    Dim isZaware As IZAware = CType(resultpolyGon, IZAware)
                    isZaware.ZAware = True
                    Dim globalTopoMatrix As ITopologicalOperator2 = CType(resultpolyGon, ITopologicalOperator2)
                    ' Marking the polygon as not known to be simple forces Simplify, which lets
                    ' ArcObjects orient the rings and treat inner rings as holes.
                    globalTopoMatrix.IsKnownSimple = False
                    globalTopoMatrix.Simplify()
                End If
                pFeatBuff.Shape = CType(resultpolyGon, IGeometry)
            End If

            Dim globalTimer1 As Double = DateAndTime.Timer
            globalTempInstert += globalTimer1 - globalTimer0

            ' Values are cut to the 100 and 250 character column lengths so the insert does not
            ' fail on long text.
            If nameIndex <> -1 Then
                pFeatBuff.Value(nameIndex) = Strings.Left(placemarkName, 100)
            End If
            If descIndex <> -1 Then
                pFeatBuff.Value(descIndex) = Strings.Left(placemarkDescription, 250)
            End If

            If Not extendedDic Is Nothing Then

                For Each key As String In extendedDic.Keys

                    ' Only values whose KML field name is in the schema dictionary are written;
                    ' the column name is the part after the separator.
                    If schemaDic.ContainsKey(key) Then
                        Dim schemakey As String = schemaDic(key)
                        Dim dataSetCon() As String = Split(schemakey, StringTable.GetString(63047))
                        Dim key0 As String = dataSetCon(1)
                        Dim key1 As String = extendedDic(key)

                        If key1 IsNot Nothing Then
                            Dim fieldpos0 As Integer = pFc.FindField(key0)

                            If Not fieldpos0 = -1 Then
                                gField = pFc.Fields.Field(fieldpos0)
                                If gField.Editable Then

                                    ' The numeric field types come before esriFieldTypeString in
                                    ' the enumeration. A non-numeric value such as "n/a" is
                                    ' written to a numeric column as 0.
                                    If gField.Type < esriFieldType.esriFieldTypeString Then
                                        If Not IsNumeric(Trim(key1)) Then
                                            key1 = "0"
                                        End If
                                    End If

                                    If gField.Type = esriFieldType.esriFieldTypeInteger Then
                                        pFeatBuff.Value(fieldpos0) = CLng(key1)
                                    ElseIf gField.Type = esriFieldType.esriFieldTypeSmallInteger Then
                                        pFeatBuff.Value(fieldpos0) = CInt(key1)
                                    ElseIf gField.Type = esriFieldType.esriFieldTypeDouble Or gField.Type = esriFieldType.esriFieldTypeSingle Then
                                        pFeatBuff.Value(fieldpos0) = CDbl(key1)
                                    Else
                                        ' String and other field types receive at most 50
                                        ' characters, the length given to string schema columns.
                                        pFeatBuff.Value(fieldpos0) = Strings.Left(key1, 50)
                                    End If

                                End If
                            End If
                        End If

                    End If
                Next
            End If

            ' The feature is inserted and flushed immediately, so a failure in a later placemark
            ' does not lose this one.
            pFcursor.InsertFeature(pFeatBuff)
            pFcursor.Flush()
            ' This increment counts toward the same limit that DoProccessChildNodes checks.
            progressCounter += 1

        Catch
            Dim messageString As String = StringTable.GetString(62918) & Err.Description & ArcMapHelper.GetNewLine()
            DialogHelper.ShowMessage(messageString, StringTable.GetString(292368), False)
        Finally
            ArcMapHelper.ReleaseObject(pFcursor)
            ArcMapHelper.ReleaseObject(pFeatBuff)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when every key of primaryDic is also a key of secondaryDic; values are ignored.
    ''' For example, {a,b} against {a,b,c} is True, and {a,b,c} against {a,b} is False.
    ''' </summary>
    Private Function equalDictionary(ByRef primaryDic As Dictionary(Of String, String), ByRef secondaryDic As Dictionary(Of String, String)) As Boolean
        For Each val0 As String In primaryDic.Keys
            If secondaryDic.ContainsKey(val0) Then
                Continue For
            Else
                Return False
            End If
        Next
        Return True
    End Function

End Class
End Namespace
