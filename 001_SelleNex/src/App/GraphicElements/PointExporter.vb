' Exports the vertices of a feature class to a binary file of coordinate triples.
' ETM_WritePointCoords opens the output and writes a header holding the projected extent. It then
' walks every feature with a cursor, and the shape type string decides whether it writes points
' itself or hands each part of a densified polycurve to ETM_WritePointColl, which writes to the
' same open BinaryWriter. The height written for each point is chosen once from sHeightSource:
' geometry Z, a constant 0, or a numeric attribute field. A progress dialog is created before the
' loop, checked in it for cancellation, and torn down in Finally.
Imports System
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.DataManagementTools

Namespace App.GraphicElements


Module PointExporter

    Public Structure point2dStruct
        Dim x As Double
        Dim y As Double
    End Structure

    ''' <summary>
    ''' Same field types as each record ETM_WritePointCoords writes: two Doubles, then a Single
    ''' height.
    ''' </summary>
    Public Structure pointStruct
        Dim x As Double
        Dim y As Double
        Dim Z As Single
    End Structure

    Public Structure pointTypeStruct

        Dim x As Double

        Dim y As Double

        Dim Kind As Short

    End Structure

    Private Const wm As Double = 0
    ''' <summary>
    ''' A Single cannot hold Int32.MaxValue exactly, so this stores the nearest Single, 2147483648.
    ''' </summary>
    Private Const wn As Single = System.Int32.MaxValue
    ''' <summary>
    ''' Holds pi, since atan(1) is pi/4.
    ''' </summary>
    Private wl As Double = 4 * Math.Atan(1)

    ' =========================================================
    Public Sub ETM_WritePointColl(ByRef pColl As IPointCollection, ByVal bZZ As Boolean, ByVal bZzero As Boolean, ByVal zVal As Single, ByRef binWriter As System.IO.BinaryWriter)
        ' Writes each vertex of pColl to binWriter at its current position as X and Y (Doubles)
        ' followed by a Single height. When bZZ is False, the caller's zVal is written unchanged
        ' for every vertex. When bZZ is True, zVal is overwritten per vertex: 0 if bZzero is set,
        ' else the vertex Z when ETM_HasZ reports one, else 0. zVal is ByVal, so those overwrites
        ' never reach the caller.
        Dim pPt As IPoint
        Try
            Dim npts As Integer = pColl.PointCount
            For k As Integer = 0 To npts - 1
                pPt = pColl.Point(k)
                If bZZ Then
                    If bZzero Then
                        zVal = 0
                    Else
                        If GeometryTests.ETM_HasZ(pPt, True) = True Then
                            zVal = pPt.Z
                        Else
                            zVal = 0
                        End If
                    End If
                End If
                ' Each record is 8+8+4 = 20 bytes, with no separator or count, so a reader can
                ' only rely on the fixed record size.
                binWriter.Write(pPt.X)
                binWriter.Write(pPt.Y)
                binWriter.Write(zVal)
            Next
        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so the caller carries on with
            ' its next part, and the file may hold only some of this collection's vertices.
            Dim Fehlermeldung As String = Err.Description & ArcMapHelper.gsVbNewLine()
            Dim Titel As String = StringTable.setMsgBox(175466)
            Dim bLog As Boolean = False
            Dim ret As Boolean = DialogHelper.WriteProtErrMsgExt(Fehlermeldung, bLog, Titel)
        End Try
    End Sub

    ' =========================================================
    Public Function ETM_WritePointCoords(ByVal pInFeatureClass As IFeatureClass, ByVal outFName As String, ByVal sHeightSource As String, ByRef tSpRef As ISpatialReference, ByVal dDensify As Double, ByVal aP As Long, ByVal sTit As String, ByRef sMessage As String) As Integer

        ' Returns the number of points written on success. It returns 0 when the height field is
        ' not found, -1 when the user cancels, and -99 when the point limit aP is exceeded or an
        ' exception occurs; only the limit case also sets sMessage. tSpRef, when not Nothing, is
        ' the target projection for the header extent and for every geometry. A dDensify above 0
        ' adds vertices so that no segment is longer than that length.
        Dim pFeature As IFeature
        Dim pFeatCur As IFeatureCursor = Nothing
        Dim bNoProgress As Boolean
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pStepPro As IStepProgressor = Nothing
        Dim bCont As Boolean
        Dim j, nPoints, nPColl As Integer
        Dim pGeom As IGeometry
        Dim PointColl As IPointCollection = Nothing
        Dim pGeomColl As IGeometryCollection = Nothing
        Dim pPt As IPoint
        Dim pPolyC As IPolycurve2
        Dim pPoly As IPolygon
        Dim binWriter As System.IO.BinaryWriter
        Dim zVal As Single
        Dim bZzero As Boolean = False
        Dim bZZ As Boolean
        Dim iField As Integer = 0
        Dim nPt As Integer = 0
        Dim pTrackCancel As ITrackCancel = Nothing
        Try
            Dim res As Boolean
            ' Only the two corners are projected, so the header holds their projected positions
            ' rather than an extent recomputed from the projected features.
            Dim pDSet As IGeoDataset = pInFeatureClass
            Dim tmpEnv As IEnvelope = pDSet.Extent
            Dim PtLL As IPoint = tmpEnv.LowerLeft
            Dim PtUR As IPoint = tmpEnv.UpperRight
            If Not tSpRef Is Nothing Then
                PtLL.Project(tSpRef)
                PtUR.Project(tSpRef)
            End If
            Dim Xmin As Double = PtLL.X
            Dim Ymin As Double = PtLL.Y
            ' Z is kept as Single, matching the type of the per-point height.
            Dim Zmin As Single = PtLL.Z
            Dim Xmax As Double = PtUR.X
            Dim Ymax As Double = PtUR.Y
            Dim Zmax As Single = PtUR.Z

            ' sHeightSource selects the height source. One table string means geometry Z, another means a
            ' constant 0, and any other value is taken as a field name.
            If sHeightSource = StringTable.setMsgBox(175503) Then
                bZZ = True
            ElseIf sHeightSource = StringTable.setMsgBox(65535) Then ' 2D Standard ZValue = 0
                bZZ = True
                bZzero = True
                zVal = 0
            Else
                bZZ = False
            End If

            ' A field-based height needs a valid field index before anything is written. FindField
            ' gives -1 for an unknown name, and the function then returns 0 without creating a
            ' file.
            If bZZ = False Then
                iField = pInFeatureClass.FindField(sHeightSource)
                If iField < 0 Then
                    Dim st1 As String = StringTable.setMsgBox(175538)
                    Dim st2 As String = StringTable.setMsgBox(175599)
                    Dim bLog As Boolean = False
                    res = DialogHelper.WriteProtErrMsgExt(st1, bLog, st2)
                    ETM_WritePointCoords = 0
                    Exit Function
                End If
            End If
            ' The feature count sets the progress range and is the total shown in every step
            ' message.
            nPoints = pInFeatureClass.FeatureCount(Nothing)
            Dim nStep As Integer = ArcMapHelper.NumStep(nPoints)
            bNoProgress = True
            ' When bNop gives False, the cumulative point limit aP is enforced in every shape
            ' branch.
            bNoProgress = ConfigReader.bNop()
            Dim sMsg As String = StringTable.setMsgBox(175640)
            ' pTrackCancel and pStepPro are used inside the loops, so they must come from this
            ' call.
            bCont = ProgressDialogs.InitProgressDialog(pProgDlg, pStepPro, pTrackCancel, nPoints, nStep, sTit, sMsg, True)

            ' FileMode.Create truncates an existing file. BinaryWriter writes little-endian
            ' values. The header is two Double/Double/Single groups of 20 bytes, 40 bytes in all,
            ' followed by 20-byte point records. Example: 100 points give 40 + 100*20 = 2040
            ' bytes.
            binWriter = New System.IO.BinaryWriter(System.IO.File.Open(outFName, System.IO.FileMode.Create))
            'Standard: "Xmin,Ymin,Zmin,Xmax,Ymax,Zmax,x,y,z, ..."
            binWriter.Write(Xmin)
            binWriter.Write(Ymin)
            binWriter.Write(Zmin)
            binWriter.Write(Xmax)
            binWriter.Write(Ymax)
            binWriter.Write(Zmax)

            Dim idxShp As Integer = 0
            Dim lFlag As Integer = 0
            j = 0
            ' The shape type name selects one of four branches. A name matching none of them
            ' writes only the header and returns 0.
            Dim sShpType As String = ArcMapHelper.GetShapeTypeName(pInFeatureClass)
            If sShpType = StringTable.setMsgBox(9173) Then
                ' This branch reads each shape as an IPolygon and walks its rings as point
                ' collections.
                pFeatCur = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatCur.NextFeature
                Do While Not pFeature Is Nothing
                    ' Cancellation and progress are checked only on every nStep-th feature,
                    ' starting with the first.
                    If idxShp Mod nStep = 0 Then
                        If pTrackCancel.Continue = False Then
                            bCont = False
                            Exit Do
                        Else
                            pStepPro.Message = idxShp & StringTable.setMsgBox(64900) & nPoints & StringTable.setMsgBox(64909)
                        End If
                        pStepPro.Position = idxShp
                    End If
                    pPoly = pFeature.Shape
                    If pPoly.IsEmpty Then
                        pGeomColl = Nothing
                    Else
                        If Not tSpRef Is Nothing Then pPoly.Project(tSpRef)
                        pPolyC = pPoly
                        ' The huge length limit leaves the one-degree angle limit (pi/180) to
                        ' govern how curved segments are split into straight pieces.
                        pPolyC.DensifyByAngle(1000000000.0, Math.PI / 180)
                        ' Length densification runs after the angle step, so it also splits pieces
                        ' that step produced if they are longer than dDensify.
                        If dDensify > 0 Then pPolyC.Densify(dDensify, 0)
                        pGeomColl = pPolyC
                    End If
                    If bZZ = False Then
                        ' The field height is read once per feature and passed to
                        ' ETM_WritePointColl, so every vertex of the feature gets it. Nothing and
                        ' DBNull become 0. The assignment converts the value to Single, and a
                        ' value that can't convert raises an exception handled by the outer Catch.
                        If pFeature.Value(iField) Is Nothing Then
                            zVal = 0
                        Else
                            If IsDBNull(pFeature.Value(iField)) Then
                                zVal = 0
                            Else
                                zVal = pFeature.Value(iField)
                            End If
                        End If
                    End If
                    If Not pGeomColl Is Nothing Then
                        ' Vertices of all parts are counted before any are written, so a feature
                        ' that would push the total past aP is skipped whole.
                        nPColl = pGeomColl.GeometryCount
                        For j = 0 To nPColl - 1
                            PointColl = pGeomColl.Geometry(j)
                            nPt = nPt + PointColl.PointCount
                        Next
                        If bNoProgress = False Then
                            ' Example: with aP = 1000 and 990 points so far, a feature with 20
                            ' vertices gives 1010 > 1000. The loop stops, nothing of that feature
                            ' is written, and nPt becomes -99, which is returned because bCont
                            ' stays True. Points already written remain in the file.
                            If nPt > aP Then
                                sMessage = StringTable.setMsgBox(175677)
                                nPt = -99
                                Exit Do
                            End If
                        End If
                        For m As Integer = 0 To nPColl - 1
                            PointColl = pGeomColl.Geometry(m)
                            ETM_WritePointColl(PointColl, bZZ, bZzero, zVal, binWriter)
                        Next
                    End If
                    pFeature = pFeatCur.NextFeature
                    idxShp = idxShp + 1
                Loop
            ElseIf sShpType = StringTable.setMsgBox(9340) Then
                ' Same flow as the polygon branch, except the shape is read directly as an
                ' IPolycurve2.
                pFeatCur = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatCur.NextFeature
                Do While Not pFeature Is Nothing
                    If idxShp Mod nStep = 0 Then
                        If pTrackCancel.Continue = False Then
                            bCont = False
                            Exit Do
                        Else
                            pStepPro.Message = idxShp & StringTable.setMsgBox(64900) & nPoints & StringTable.setMsgBox(64909)
                        End If
                        pStepPro.Position = idxShp
                    End If
                    pPolyC = pFeature.Shape
                    If pPolyC.IsEmpty Then
                        pGeomColl = Nothing
                    Else
                        If Not tSpRef Is Nothing Then pPolyC.Project(tSpRef)
                        pPolyC.DensifyByAngle(1000000000.0, Math.PI / 180)
                        If dDensify > 0 Then pPolyC.Densify(dDensify, 0)
                        pGeomColl = pPolyC
                    End If
                    If bZZ = False Then
                        If pFeature.Value(iField) Is Nothing Then
                            zVal = 0
                        Else
                            If IsDBNull(pFeature.Value(iField)) Then
                                zVal = 0
                            Else
                                zVal = pFeature.Value(iField)
                            End If
                        End If
                    End If
                    If Not pGeomColl Is Nothing Then
                        nPColl = pGeomColl.GeometryCount
                        For j = 0 To nPColl - 1
                            PointColl = pGeomColl.Geometry(j)
                            nPt = nPt + PointColl.PointCount
                        Next
                        If bNoProgress = False Then
                            If nPt > aP Then
                                sMessage = StringTable.setMsgBox(175677)
                                nPt = -99
                                Exit Do
                            End If
                        End If
                        For m As Integer = 0 To nPColl - 1
                            PointColl = pGeomColl.Geometry(m)
                            ETM_WritePointColl(PointColl, bZZ, bZzero, zVal, binWriter)
                        Next
                    End If
                    pFeature = pFeatCur.NextFeature
                    idxShp = idxShp + 1
                Loop
            ElseIf sShpType = StringTable.setMsgBox(54210) Then
                ' This branch reads the whole shape as one point collection, with no
                ' densification.
                pFeatCur = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatCur.NextFeature
                Do While Not pFeature Is Nothing
                    If idxShp Mod nStep = 0 Then
                        If pTrackCancel.Continue = False Then
                            bCont = False
                            Exit Do
                        End If
                        pStepPro.Message = idxShp & StringTable.setMsgBox(64900) & nPoints & StringTable.setMsgBox(64909)
                        pStepPro.Position = idxShp
                    End If
                    pGeom = pFeature.Shape
                    If pGeom.IsEmpty Then
                        PointColl = Nothing
                    Else
                        If Not tSpRef Is Nothing Then pGeom.Project(tSpRef)
                        PointColl = pGeom
                    End If
                    If bZZ = False Then
                        If pFeature.Value(iField) Is Nothing Then
                            zVal = 0
                        Else
                            If IsDBNull(pFeature.Value(iField)) Then
                                zVal = 0
                            Else
                                zVal = pFeature.Value(iField)
                            End If
                        End If
                    End If
                    If Not PointColl Is Nothing Then
                        nPColl = PointColl.PointCount
                        nPt = nPt + nPColl
                        If bNoProgress = False Then
                            If nPt > aP Then
                                sMessage = StringTable.setMsgBox(175677)
                                nPt = -99
                                Exit Do
                            End If
                        End If
                        ' Here the height is chosen per point inline rather than through
                        ' ETM_WritePointColl. The field case yields the same value for every point
                        ' of the feature.
                        For m As Integer = 0 To nPColl - 1
                            pPt = PointColl.Point(m)
                            If bZzero Then
                                zVal = 0
                            ElseIf bZZ Then
                                If GeometryTests.ETM_HasZ(pPt, True) = True Then
                                    zVal = pPt.Z
                                Else
                                    zVal = 0
                                End If
                            Else
                                If pFeature.Value(iField) Is Nothing Then
                                    zVal = 0
                                Else
                                    If IsDBNull(pFeature.Value(iField)) Then
                                        zVal = 0
                                    Else
                                        zVal = pFeature.Value(iField)
                                    End If
                                End If
                            End If
                            binWriter.Write(pPt.X)
                            binWriter.Write(pPt.Y)
                            binWriter.Write(zVal)
                        Next
                    End If
                    pFeature = pFeatCur.NextFeature
                    idxShp = idxShp + 1
                Loop
            ElseIf sShpType = StringTable.setMsgBox(16461) Then
                ' Single-point branch: one record per non-empty feature.
                pFeatCur = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatCur.NextFeature
                Do While Not pFeature Is Nothing
                    If idxShp Mod nStep = 0 Then
                        If pTrackCancel.Continue = False Then
                            bCont = False
                            Exit Do
                        End If
                        pStepPro.Message = idxShp & StringTable.setMsgBox(64900) & nPoints & StringTable.setMsgBox(64909)
                        pStepPro.Position = idxShp
                    End If

                    ' ShapeCopy yields a clone, so projecting it leaves the feature's own shape
                    ' untouched.
                    pPt = pFeature.ShapeCopy
                    If Not pPt.IsEmpty Then
                        ' The limit is checked before projecting, so a point over the limit is
                        ' neither projected nor written.
                        nPt = nPt + 1
                        If bNoProgress = False Then
                            If nPt > aP Then
                                sMessage = StringTable.setMsgBox(175677)
                                nPt = -99
                                Exit Do
                            End If
                        End If
                        If Not tSpRef Is Nothing Then pPt.Project(tSpRef)
                        If bZzero Then
                            zVal = 0
                        ElseIf bZZ Then
                            If GeometryTests.ETM_HasZ(pPt, True) = True Then
                                zVal = pPt.Z
                            Else
                                zVal = 0
                            End If
                        Else
                            If pFeature.Value(iField) Is Nothing Then
                                zVal = 0
                            Else
                                If IsDBNull(pFeature.Value(iField)) Then
                                    zVal = 0
                                Else
                                    zVal = pFeature.Value(iField)
                                End If
                            End If
                        End If
                        binWriter.Write(pPt.X)
                        binWriter.Write(pPt.Y)
                        binWriter.Write(zVal)
                    End If
                    pFeature = pFeatCur.NextFeature
                    idxShp = idxShp + 1
                Loop
            End If
            ' Closing here flushes every record before any cancel message is shown.
            binWriter.Close()
            ' bCont is False when the user cancels inside a loop, or when InitProgressDialog
            ' returned False and no loop reset it; in either case -1 is returned.
            If bCont = False Then
                Dim st1 As String = StringTable.setMsgBox(65812)
                Dim st2 As String = StringTable.setMsgBox(175599)
                Dim bLog As Boolean = False
                res = DialogHelper.WriteProtErrMsgExt(st1, bLog, st2)
                ETM_WritePointCoords = -1
                Exit Function
            Else
                ETM_WritePointCoords = nPt
            End If
        Catch ex As Exception
            ' Any exception in the setup or the loops lands here. The message is shown and -99 is
            ' returned, the same code as an exceeded point limit, so callers can tell them apart
            ' only by sMessage.
            Dim Fehlermeldung As String = Err.Description & ArcMapHelper.gsVbNewLine()
            Dim Titel As String = StringTable.setMsgBox(175599)
            Dim bLog As Boolean = False
            Dim ret As Boolean = DialogHelper.WriteProtErrMsgExt(Fehlermeldung, bLog, Titel)
            ETM_WritePointCoords = -99
        Finally
            ' Finally also runs on the early Exit Function paths, so the cursor and progress
            ' dialog are released, and the file closed, in every case.
            If binWriter IsNot Nothing Then binWriter.Close()
            ArcMapHelper.ReleaseObject(pFeatCur)
            bCont = ProgressDialogs.DestroyProgressDialog(pProgDlg, pStepPro, pTrackCancel)
        End Try
    End Function


End Module
End Namespace
