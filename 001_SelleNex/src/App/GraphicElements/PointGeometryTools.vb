' Builds new feature classes from a point feature class by loading its points into a clsTin and
' asking it for edges or for a thinned point set: lines along linear runs, links to each point's
' closest point, densify edges for chains of points, or points weeded by weight. Past any
' point-count checks, each function takes the same path: read the extent, spatial reference and
' tolerance; load the points with LoadPoints; derive edges or remove points; write through
' CreateEdgeFeatureClass, CreateDensifiedFeatureClass or CreatePointFeatureClass; then call
' ReleaseData and force a garbage collection. LoadPoints must run first, and its status decides
' what follows: only a negative value lets the work continue. Each public function catches its own
' exceptions, shows the message in a dialog and returns Nothing, so callers check for Nothing
' rather than handle exceptions.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports SelleNex

Namespace App.GraphicElements
Partial Module PointGeometryTools

    '===============================================================================================
    ' ConnectLinearPoints - connect points that lie along lines
    '===============================================================================================
    Private dPi As Double = 4 * Math.Atan(1.0)
    ''' <summary>
    ''' Set once when the module is initialized: the application's install folder joined with a
    ''' string-table entry.
    ''' </summary>
    Private sScriptPath As String = My.Application.Info.DirectoryPath & StringTable.GetString(66050)

    ''' <summary>
    ''' Joins points that lie along lines into straight segments and returns the saved output class,
    ''' or Nothing on any failure. bAvoidLoops goes to FindLinearEdges and also turns on a separate
    ''' loop-removal pass over the edges it returns.
    ''' </summary>
    Public Function ETC_ConnectLinearPoints(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal dMaxGap As Double, Optional ByVal bAvoidLoops As Boolean = True) As IFeatureClass
        Dim oOutFC As IFeatureClass
        Dim oTempFC As IFeatureClass
        Dim iStat As Integer
        Dim oInFeat As IFeature
        Dim oInFeat2 As IFeature
        Dim oInCursor As IFeatureCursor = Nothing
        Dim oOutBuffer As IFeatureBuffer = Nothing
        Dim oInsertCursor As IFeatureCursor = Nothing
        Dim oExtent As IEnvelope
        Dim oGeoDataset As IGeoDataset
        Dim oSpatRef As ISpatialReference
        Dim sFolderName As String
        Dim sOutFileNameTemp As String
        Dim dEnvActivePartWidth As Double
        Dim dHeight As Double
        Dim dWidth As Double
        Dim dMinSide As Double
        Dim dTolerance As Double
        Dim asFileNames As List(Of String)
        Dim oHEdges As List(Of clsHEdge)
        Dim oTin As clsTin
        Dim iPts As Integer
        Dim sMessage As String, sTitle As String
        Dim bStatE As Boolean
        Dim bStatN As Boolean
        Dim oPoint1 As IPoint
        Dim oPoint2 As IPoint
        Dim iAttrIndex1 As Integer
        Dim iAttrIndex2 As Integer
        Dim iAttrIndex3 As Integer
        Dim iAttrIndex12 As Integer
        Dim sOutFileNameTemp2 As String
        Dim dicFieldMap As Dictionary(Of String, String)

        Try
            sFolderName = StringTable.GetString(64359)
            sOutFileNameTemp = FileHelper.GetFileNameBase(sOutFName)
            oGeoDataset = CType(pInFC, IGeoDataset)
            oExtent = oGeoDataset.Extent
            dEnvActivePartWidth = oExtent.Width + oExtent.Height
            oSpatRef = oGeoDataset.SpatialReference
            ' Tolerance of the input class, handed on to LoadPoints below.
            dTolerance = ArcMapHelper.GetTolerance(pInFC)

            dWidth = oExtent.Width
            dHeight = oExtent.Height
            ' Takes the smaller side of the layer extent. For a 500 x 200 extent and a dMaxGap of
            ' 300, the gap becomes 200. If every point shares one X or one Y, that side is 0 and
            ' the gap is not clamped.
            If dHeight > dWidth Then
                dMinSide = dWidth
            Else
                dMinSide = dHeight
            End If
            ' the gap should not be larger than the smallest dimension of the layer extent
            If dMinSide > 0 AndAlso dMaxGap > dMinSide Then
                dMaxGap = dMinSide
            End If

            ' FeatureCount(Nothing) applies no filter, so it counts every feature. Zero or one
            ' point cannot form an edge: the user gets a dialog, and the function leaves without
            ' setting a result, which returns Nothing.
            iPts = pInFC.FeatureCount(Nothing)
            If iPts <= 1 Then
                sMessage = StringTable.GetString(64438)
                sTitle = StringTable.GetString(64521)
                bStatE = False
                bStatN = DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
                oOutFC = Nothing
                Exit Function
            ElseIf iPts = 2 Then
                oInCursor = pInFC.Search(Nothing, False)
                oInFeat = oInCursor.NextFeature
                oPoint1 = oInFeat.ShapeCopy
                oInFeat2 = oInCursor.NextFeature
                oPoint2 = oInFeat2.ShapeCopy
                Dim oLine As IPolyline
                oLine = New Polyline
                oLine.FromPoint = oPoint1
                oLine.ToPoint = oPoint2
                oOutFC = FileHelper.NewShapeFeatureClass(sOutFName, StringTable.GetString(54747), StringTable.GetString(9340), oSpatRef, StringTable.GetString(54201), False, False)
                If oOutFC Is Nothing Then
                    oOutFC = Nothing
                    Exit Function
                End If
                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64562), StringTable.GetString(64573), 7, 0, "", 0)
                iAttrIndex1 = oOutFC.FindField(StringTable.GetString(64562))
                ' The indexes start at -1, and each is set from FindField right after its field is
                ' verified or created.
                iAttrIndex12 = -1
                iAttrIndex3 = -1
                iAttrIndex2 = -1
                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64584), StringTable.GetString(64599), 7, 0, "", 0)
                iAttrIndex12 = oOutFC.FindField(StringTable.GetString(64584))
                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64606), StringTable.GetString(64599), 7, 0, "", 0)
                iAttrIndex3 = oOutFC.FindField(StringTable.GetString(64606))
                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64617), StringTable.GetString(7863), 10, 5, "", 0)
                iAttrIndex2 = oOutFC.FindField(StringTable.GetString(64617))
                ' Insert(True) asks for a buffered insert cursor; it and the buffer are released
                ' in Finally.
                oInsertCursor = oOutFC.Insert(True)
                oOutBuffer = oOutFC.CreateFeatureBuffer
                oOutBuffer.Value(iAttrIndex1) = 0
                oOutBuffer.Value(iAttrIndex2) = oLine.Length
                oOutBuffer.Value(iAttrIndex12) = oInFeat.OID
                oOutBuffer.Value(iAttrIndex3) = oInFeat2.OID
                oOutBuffer.Shape = oLine
                oInsertCursor.InsertFeature(oOutBuffer)
                ETC_ConnectLinearPoints = oOutFC
                Exit Function
            End If
            oHEdges = New List(Of clsHEdge)
            oTin = New clsTin
            ' A LoadPoints status of 0 or more ends the function with Nothing, so only a negative
            ' status counts as success here.
            iStat = oTin.LoadPoints(pInFC, dTolerance, "")
            If iStat >= 0 Then
                ETC_ConnectLinearPoints = Nothing
                Exit Function
            End If
            ' dMaxGap is passed on after the clamp to the shorter extent side above.
            oHEdges = oTin.FindLinearEdges(dMaxGap, bAvoidLoops)
            If oHEdges Is Nothing = False Then
                ' When loops are avoided, UpdateEnvironment runs on the edge list before
                ' RemoveLoopEdges edits it with the same dMaxGap.
                If bAvoidLoops = True Then
                    bStatE = oTin.UpdateEnvironment(oHEdges)
                    bStatE = oTin.RemoveLoopEdges(oHEdges, dMaxGap)
                End If
                ' The edges are first written to a temporary class, named by AddToFileNameBase
                ' from the base of sOutFName, and only then saved under sOutFName.
                sOutFileNameTemp2 = FileHelper.AddToFileNameBase(sOutFileNameTemp, sOutFName)
                oTempFC = CreateEdgeFeatureClass(oTin, oHEdges, sOutFileNameTemp2, oSpatRef, False, False)
            Else
                oTempFC = Nothing
            End If
            ' Finding no edges and a failed write both end here with Nothing.
            If oTempFC Is Nothing Then
                ETC_ConnectLinearPoints = Nothing
                Exit Function
            End If
            ' The TIN data is released and a collection is forced before the save, because the
            ' edges now live in oTempFC.
            bStatE = oTin.ReleaseData
            System.GC.Collect()

            asFileNames = New List(Of String)
            ' If SaveFeatureClass returns Nothing, CopyFeatureClass with an empty field map writes
            ' sOutFName instead. The temporary class is deleted only on that fallback path.
            oOutFC = OutputHelper.SaveFeatureClass(oTempFC, sOutFName, asFileNames, Nothing)
            If oOutFC Is Nothing Then
                dicFieldMap = New Dictionary(Of String, String)
                oOutFC = FileHelper.CopyFeatureClass(oTempFC, sOutFName, StringTable.GetString(54201), oSpatRef, dicFieldMap, False, False)
                FileHelper.DeleteFeatureClass(oTempFC)
            End If
            ETC_ConnectLinearPoints = oOutFC

        Catch Exception As Exception
            ' Any exception becomes a dialog showing its message, with a Nothing result.
            sMessage = Exception.Message
            sTitle = StringTable.GetString(64632)
            bStatE = False
            bStatN = DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
            ETC_ConnectLinearPoints = Nothing
        Finally
            ' Runs on every exit, including the Exit Function paths. The three variables start as
            ' Nothing and are set only in the two-point branch, so only that branch leaves objects
            ' to release here.
            ArcMapHelper.ReleaseVariant(oInsertCursor)
            ArcMapHelper.ReleaseVariant(oOutBuffer)
            ArcMapHelper.ReleaseVariant(oInCursor)
        End Try
    End Function

    ' -----------------------------------------------------------------------------
    '   connect each point to the closest point in the layer
    '   bAddDuplicates to add an edge between 2 points if both are each other's closest point
    ' -----------------------------------------------------------------------------
    Public Function ET_ConnectToClosestPoint(ByVal pInFC As IFeatureClass, ByVal outFileName As String, ByVal dCutOff As Double, Optional ByVal bAddDuplicates As Boolean = False) As IFeatureClass

        Dim iStat As Integer
        Dim oInFeat As IFeature
        Dim oInFeat2 As IFeature
        Dim oInCursor As IFeatureCursor = Nothing
        Dim oOutBuffer As IFeatureBuffer = Nothing
        Dim oInsertCursor As IFeatureCursor = Nothing
        Dim oGeoDataset As IGeoDataset
        Dim oSpatRef As ISpatialReference
        Dim dEnvActivePartWidth As Double
        Dim oHEdges As List(Of clsHEdge)
        Dim oTin As clsTin

        Dim iPts As Integer
        Dim oOutFC As IFeatureClass
        Dim sMessage As String
        Dim sTitle As String
        Dim bStatE As Boolean
        Dim dTolerance As Double
        Dim oExtent As IEnvelope
        Dim oPoint1 As IPoint
        Dim oPoint2 As IPoint
        Dim oLine As IPolyline
        Dim iAttrIndex1 As Integer
        Dim iAttrIndex2 As Integer
        Dim iAttrIndex3 As Integer
        Dim iAttrIndex13 As Integer

        Try

            oGeoDataset = CType(pInFC, IGeoDataset)
            oExtent = oGeoDataset.Extent
            dEnvActivePartWidth = oExtent.Width + oExtent.Height
            oSpatRef = oGeoDataset.SpatialReference
            dTolerance = ArcMapHelper.GetTolerance(pInFC)

            ' The one- and two-point handling is the same as in ETC_ConnectLinearPoints, but every
            ' output here is written straight to outFileName, with no temporary class.
            iPts = pInFC.FeatureCount(Nothing)
            If iPts <= 1 Then
                sMessage = StringTable.GetString(64438)
                sTitle = StringTable.GetString(64521)
                bStatE = False
                DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
                Return Nothing
            ElseIf iPts = 2 Then
                oInCursor = pInFC.Search(Nothing, False)
                oInFeat = oInCursor.NextFeature
                oPoint1 = oInFeat.ShapeCopy
                oInFeat2 = oInCursor.NextFeature
                oPoint2 = oInFeat2.ShapeCopy
                oLine = New Polyline
                oLine.FromPoint = oPoint1
                oLine.ToPoint = oPoint2
                oOutFC = FileHelper.NewShapeFeatureClass(outFileName, StringTable.GetString(54747), StringTable.GetString(9340), oSpatRef, StringTable.GetString(54201), False, False)
                If oOutFC Is Nothing Then
                    Return Nothing
                End If

                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64562), StringTable.GetString(64573), 7, 0, "", 0)
                iAttrIndex1 = oOutFC.FindField(StringTable.GetString(64562))
                iAttrIndex2 = -1
                iAttrIndex13 = -1
                iAttrIndex3 = -1

                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64584), StringTable.GetString(64599), 7, 0, "", 0)
                iAttrIndex2 = oOutFC.FindField(StringTable.GetString(64584))
                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64606), StringTable.GetString(64599), 7, 0, "", 0)
                iAttrIndex13 = oOutFC.FindField(StringTable.GetString(64606))
                FileHelper.VerifyOrCreateFields(oOutFC, StringTable.GetString(64617), StringTable.GetString(7863), 10, 5, "", 0)
                iAttrIndex3 = oOutFC.FindField(StringTable.GetString(64617))
                oInsertCursor = oOutFC.Insert(True)
                oOutBuffer = oOutFC.CreateFeatureBuffer

                oOutBuffer.Value(iAttrIndex1) = 0
                oOutBuffer.Value(iAttrIndex3) = oLine.Length
                oOutBuffer.Value(iAttrIndex2) = oInFeat.OID
                oOutBuffer.Value(iAttrIndex13) = oInFeat2.OID
                oOutBuffer.Shape = oLine
                oInsertCursor.InsertFeature(oOutBuffer)
                ' When bAddDuplicates is set, a reverse edge is also written with 1 in the first
                ' field and the OIDs swapped. For points with OIDs 5 and 9, the rows are (0, 5, 9)
                ' and then (1, 9, 5), both with the same length.
                If bAddDuplicates = True Then
                    ' Insert the reverse polyline
                    oLine.ReverseOrientation()
                    ' The first insert cursor is flushed and released with its buffer; a new
                    ' cursor and buffer replace them and are released in Finally.
                    oInsertCursor.Flush()
                    ArcMapHelper.ReleaseVariant(oInsertCursor)
                    ArcMapHelper.ReleaseVariant(oOutBuffer)
                    oInsertCursor = oOutFC.Insert(True)
                    oOutBuffer = oOutFC.CreateFeatureBuffer

                    oOutBuffer.Value(iAttrIndex1) = 1
                    oOutBuffer.Value(iAttrIndex3) = oLine.Length
                    oOutBuffer.Value(iAttrIndex2) = oInFeat2.OID
                    oOutBuffer.Value(iAttrIndex13) = oInFeat.OID
                    oOutBuffer.Shape = oLine
                    oInsertCursor.InsertFeature(oOutBuffer)
                End If

                ET_ConnectToClosestPoint = oOutFC
                Exit Function
            End If

            oHEdges = New List(Of clsHEdge)
            oTin = New clsTin
            ' The linear, densify and road functions pass an empty string to LoadPoints; this one
            ' passes a string-table field name. A non-negative status returns Nothing before
            ' ReleaseData is reached.
            iStat = oTin.LoadPoints(pInFC, dTolerance, StringTable.GetString(64714))
            If iStat >= 0 Then
                Return Nothing
            End If
            ' dCutOff and bAddDuplicates go to FindClosestPointEdges unchanged.
            ' CreateEdgeFeatureClass is then called with both flags True and writes directly to
            ' outFileName.
            oHEdges = oTin.FindClosestPointEdges(dCutOff, bAddDuplicates)
            If oHEdges Is Nothing = False Then
                oOutFC = CreateEdgeFeatureClass(oTin, oHEdges, outFileName, oSpatRef, True, True)
            Else
                oOutFC = Nothing
            End If
            ' ReleaseData runs whether or not an edge class was created, and a Nothing oOutFC is
            ' returned as it is.
            bStatE = oTin.ReleaseData
            System.GC.Collect()
            Return oOutFC

        Catch Exception As Exception
            ' Exit Function here still goes through Finally before returning Nothing.
            sMessage = Exception.Message
            sTitle = StringTable.GetString(64979)
            bStatE = False
            bStatE = DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
            ET_ConnectToClosestPoint = Nothing
            Exit Function
        Finally
            ArcMapHelper.ReleaseVariant(oInsertCursor)
            ArcMapHelper.ReleaseVariant(oOutBuffer)
            ArcMapHelper.ReleaseVariant(oInCursor)
        End Try
    End Function

    '     ###########################################################################################################

    '===============================================================================================
    ' DensifyPoints
    '     ###########################################################################################################

    Public Function ETC_DensifyPoints(ByVal pInFC As IFeatureClass, ByVal outFileName As String, ByVal dMinGap As Double, ByVal dMaxGap As Double, Optional ByVal bTryToFixIntersections As Boolean = False) As IFeatureClass

        Dim iStat As Integer
        Dim bStatE As Boolean

        Dim oGeoDataset As IGeoDataset
        Dim oSpatRef As ISpatialReference
        Dim dEnvActivePartWidth As Double
        Dim oHEdges As List(Of clsHEdge)
        Dim oTin As clsTin
        Dim oOutFC As IFeatureClass

        Dim oExtent As IEnvelope
        Dim dTolerance As Double

        Try
            oGeoDataset = CType(pInFC, IGeoDataset)
            oExtent = oGeoDataset.Extent
            dEnvActivePartWidth = oExtent.Width + oExtent.Height
            oSpatRef = oGeoDataset.SpatialReference
            dTolerance = ArcMapHelper.GetTolerance(pInFC)

            oHEdges = New List(Of clsHEdge)
            oTin = New clsTin
            ' The points load without a weight field. The edge work runs only on a negative
            ' status; any other status returns Nothing.
            iStat = oTin.LoadPoints(pInFC, dTolerance, "")
            If iStat < 0 Then
                ' FindDensifyEdges gets only dMaxGap; dMinGap is used only in the two calls below.
                oHEdges = oTin.FindDensifyEdges(dMaxGap)
                If oHEdges Is Nothing = False Then
                    bStatE = oTin.UpdateEnvironment(oHEdges)
                    ' UpdateEnvironment runs on the same edge list before FixEdges. FixEdges gets
                    ' three times dMinGap, so a dMinGap of 2.5 passes 7.5, while
                    ' CreateDensifiedFeatureClass gets dMinGap itself.
                    bStatE = oTin.FixEdges(oHEdges, (3) * dMinGap, bTryToFixIntersections)
                    oOutFC = CreateDensifiedFeatureClass(oTin, oHEdges, outFileName, oSpatRef, dMinGap)
                Else
                    oOutFC = Nothing
                End If
            Else
                Return Nothing
            End If
            ' When no edges were found, this is reached with oOutFC set to Nothing, and the
            ' release and collection still run.
            bStatE = oTin.ReleaseData
            System.GC.Collect()

            Return oOutFC

        Catch Exception As Exception
            ' There is no Finally here because this function opens no cursors or buffers of its
            ' own.
            Dim sMessage As String = Exception.Message
            Dim sTitle As String = StringTable.GetString(65028)
            bStatE = False
            DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
            ETC_DensifyPoints = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs the same LoadPoints, FindDensifyEdges, UpdateEnvironment and FixEdges sequence as
    ''' ETC_DensifyPoints, with the same threshold of 3 × dMinGap. It then writes the fixed edges as
    ''' lines through CreateEdgeFeatureClass instead of building a densified class, so here dMinGap
    ''' only feeds FixEdges.
    ''' </summary>
    Public Function ETC_ConnectRoadPoints(ByVal pInFC As IFeatureClass, ByVal outFileName As String, ByVal dMinGap As Double, ByVal dMaxGap As Double, Optional ByVal bTryToFixIntersections As Boolean = False) As IFeatureClass

        Dim iStat As Integer
        Dim bStatE As Boolean

        Dim oGeoDataset As IGeoDataset
        Dim oSpatRef As ISpatialReference
        Dim dEnvActivePartWidth As Double
        Dim oHEdges As List(Of clsHEdge)
        Dim oTin As clsTin
        Dim oOutFC As IFeatureClass

        Dim oExtent As IEnvelope
        Dim dTolerance As Double

        Try
            oGeoDataset = CType(pInFC, IGeoDataset)
            oExtent = oGeoDataset.Extent
            dEnvActivePartWidth = oExtent.Width + oExtent.Height
            oSpatRef = oGeoDataset.SpatialReference
            dTolerance = ArcMapHelper.GetTolerance(pInFC)

            oHEdges = New List(Of clsHEdge)
            oTin = New clsTin
            iStat = oTin.LoadPoints(pInFC, dTolerance, "")
            If iStat < 0 Then
                oHEdges = oTin.FindDensifyEdges(dMaxGap)
                If oHEdges Is Nothing = False Then
                    bStatE = oTin.UpdateEnvironment(oHEdges)
                    bStatE = oTin.FixEdges(oHEdges, (3) * dMinGap, bTryToFixIntersections)
                    ' Both flags are False, as in the temporary write in ETC_ConnectLinearPoints,
                    ' and the result goes straight to outFileName.
                    oOutFC = CreateEdgeFeatureClass(oTin, oHEdges, outFileName, oSpatRef, False, False)
                Else
                    oOutFC = Nothing
                End If
            Else
                Return Nothing
            End If
            bStatE = oTin.ReleaseData
            System.GC.Collect()

            Return oOutFC

        Catch Exception As Exception
            Dim sMessage As String = Exception.Message
            Dim sTitle As String = StringTable.GetString(65063)
            bStatE = False
            DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
            ETC_ConnectRoadPoints = Nothing
        End Try

    End Function

    '     ###########################################################################################################

    Public Function ETC_WeedPointsbyWeight(ByVal pInFC As IFeatureClass, ByVal outFileName As String, ByVal sWeightField As String, ByVal dLenTol As Double, ByVal dMaxGap As Double, ByVal iWeed As Integer, ByVal bAggressive As Boolean) As IFeatureClass

        Dim iStat As Integer
        Dim bStatE As Boolean

        Dim oGeoDataset As IGeoDataset
        Dim oSpatRef As ISpatialReference
        Dim dEnvActivePartWidth As Double
        Dim oHEdges As List(Of clsHEdge)
        Dim oTin As clsTin
        Dim oOutFC As IFeatureClass

        Dim oExtent As IEnvelope
        Dim dTolerance As Double

        Try
            oGeoDataset = CType(pInFC, IGeoDataset)
            oExtent = oGeoDataset.Extent
            dEnvActivePartWidth = oExtent.Width + oExtent.Height
            oSpatRef = oGeoDataset.SpatialReference
            dTolerance = ArcMapHelper.GetTolerance(pInFC)

            oHEdges = New List(Of clsHEdge)
            oTin = New clsTin
            ' sWeightField takes the place of the empty string that the other loaders pass to
            ' LoadPoints.
            iStat = oTin.LoadPoints(pInFC, dTolerance, sWeightField)
            If iStat < 0 Then
                ' removeDataPointsByWeight works on oTin with dLenTol, dMaxGap, iWeed and
                ' bAggressive, and also receives outFileName. CreatePointFeatureClass then builds
                ' the output from the same oTin, so the removal must run first.
                bStatE = oTin.removeDataPointsByWeight(outFileName, dLenTol, dMaxGap, iWeed, bAggressive)
                oOutFC = CreatePointFeatureClass(oTin, outFileName, oSpatRef)
            Else
                Return Nothing

            End If
            bStatE = oTin.ReleaseData
            System.GC.Collect()

            Return oOutFC

        Catch Exception As Exception
            ' Any exception is shown in a dialog under this function's own string-table title, and
            ' the result is Nothing.
            Dim sMessage As String = Exception.Message
            Dim sTitle As String = StringTable.GetString(65106)
            bStatE = False
            DialogHelper.AddMsgNoArcmap(sMessage, sTitle, bStatE)
            ETC_WeedPointsbyWeight = Nothing
        End Try

    End Function

End Module
End Namespace
