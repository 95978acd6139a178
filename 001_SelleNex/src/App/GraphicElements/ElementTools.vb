' Creates, groups, selects and deletes graphic elements in the ArcMap focus map or page layout. It
' also tests whether the current edit layer fits a requested geometry type. Each routine fetches
' the document through SharedState.MxApplication and works through IGraphicsContainer or
' IGraphicsContainerSelect. It then redraws the changed area with PartialRefresh or Refresh.
' Element names are the shared key: the draw routines stamp a name on each element, and the
' delete, group and select routines later find elements by comparing that name. Every routine
' catches its errors, passes them to ETErrorHandler, and returns False, zero or Nothing where it
' has a result.
Option Explicit On
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor


Namespace App.GraphicElements
    Module ElementTools
        ' ************************************************************************
        ' Draws a polyline geometry with a default red line symbol.
        ' Par pPl: input polyline
        ' Par sName: optional text/name of the drawn line
        ' Hist: 2017-12-28
        ' 
        ' ************************************************************************
        Public Sub ET_DrawPolylineGraphic(ByVal pPl As IPolyline, Optional ByVal sName As String = "")
            ' These lines run before the Try, so SharedState.MxApplication must already be set; if
            ' it is Nothing, the NullReferenceException reaches the caller instead of
            ' ETErrorHandler.
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActMap As IMap = pMxDoc.FocusMap
            Dim pLineEl As ILineElement
            Dim pScreenDispl As IScreenDisplay
            Dim pElement As IElement
            Dim pElementProps As IElementProperties
            Dim pGrCont As IGraphicsContainer
            Dim pEnv As IEnvelope
            Dim pLnSym As ILineSymbol

            Try
                ' The ISymbol result is assigned to an ILineSymbol by implicit conversion. If the
                ' document's default symbol were not a line symbol, that conversion would throw
                ' and the Catch below would report it.
                pLnSym = ET_GetDefaultSymbol("ESRI_LineSymbol")
                ' The polyline's envelope becomes the redraw area for the PartialRefresh at the
                ' end, so only the region the new line covers is repainted.
                pEnv = pPl.Envelope
                Dim pActView As IActiveView = DirectCast(pActMap, IActiveView)
                ' The element goes into the focus map's own graphics container, not the page
                ' layout, so it belongs to the data frame.
                pGrCont = DirectCast(pMxDoc.FocusMap, IGraphicsContainer)

                If Not pPl Is Nothing Then
                    pLineEl = New LineElementClass()
                    pLineEl.Symbol = pLnSym
                    pElement = DirectCast(pLineEl, IElement)
                    pElement.Geometry = pPl

                    pElementProps = DirectCast(pLineEl, IElementProperties)
                    ' The name is the key that ETN_DeleteGraphicElements, ET_GroupGraphicsByName
                    ' and ET_SelectGraphicsByName later compare against. Nothing here keeps names
                    ' unique, so several elements may share one name and will then be handled
                    ' together.
                    pElementProps.Name = sName
                    pGrCont.AddElement(pElement, 0)
                    ' Only the graphics draw phase inside pEnv is repainted, which is enough
                    ' because no layer data changed.
                    pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
                End If

            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                ' The error is not rethrown. The message plus a line break, the method name and a
                ' False message-box flag go to ETErrorHandler, so the caller of this Sub gets no
                ' sign that drawing failed.
                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_DrawPolylineGraphic"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
            Finally
                ' Cleanup sits in Finally so it runs on both the success and the error path. Only
                ' the document goes through releaseComObject; the other references are just set to
                ' Nothing.
                releaseComObject(pMxDoc)
                pScreenDispl = Nothing
                pElement = Nothing
                pLineEl = Nothing
                pElementProps = Nothing
            End Try
        End Sub
        ' ************************************************************************
        ' Draws a polygon geometry with a default red area symbol.
        ' Par pPolygon: input polygon
        ' Par sName: optional text/name of the area polygon
        ' Hist: 2017-12-27
        ' 
        ' ************************************************************************
        Public Sub ET_DrawPolygonGraphic(ByVal pPolygon As IPolygon, Optional ByVal sName As String = "")
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActMap As IMap = pMxDoc.FocusMap
            Dim pFillShapeEl As IFillShapeElement
            Dim pScreenDispl As IScreenDisplay
            Dim pElement As IElement
            Dim pElementProps As IElementProperties

            Try
                Dim pEnv As IEnvelope = pPolygon.Envelope
                ' If the default fill symbol cannot be read, ET_GetDefaultSymbol returns Nothing,
                ' and that Nothing is what gets assigned as the element symbol below.
                Dim pFlSym As IFillSymbol = ET_GetDefaultSymbol("ESRI_FillSymbol")
                Dim pActView As IActiveView = DirectCast(pActMap, IActiveView)
                Dim pGrCont As IGraphicsContainer = DirectCast(pMxDoc.FocusMap, IGraphicsContainer)
                If Not pPolygon Is Nothing Then
                    ' The PolygonElementClass is handled through IFillShapeElement because that
                    ' interface carries the fill Symbol property. The same object is then cast to
                    ' IElement for the geometry and to IElementProperties for the name.
                    pFillShapeEl = New PolygonElementClass()
                    pFillShapeEl.Symbol = pFlSym
                    pElement = DirectCast(pFillShapeEl, IElement)
                    pElement.Geometry = pPolygon

                    pElementProps = DirectCast(pFillShapeEl, IElementProperties)
                    ' As with lines, this name is what the delete, group and select routines match
                    ' later.
                    pElementProps.Name = sName
                    pGrCont.AddElement(pElement, 0)
                    ' The repaint is limited to the polygon's envelope, taken from the geometry
                    ' before the element was created.
                    pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
                End If
            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_DrawPolygonGraphic"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
            Finally
                releaseComObject(pMxDoc)
                pScreenDispl = Nothing
                pElement = Nothing
                pFillShapeEl = Nothing
                pElementProps = Nothing
            End Try
        End Sub
        ' ************************************************************************
        ' Draws a point geometry with a default red marker symbol.
        ' Par pPoint: IPoint geometry
        ' Par sName: optional text/name of the marker point
        ' Hist: 2017-12-27
        ' 
        ' ************************************************************************
        Public Sub ET_DrawPoint(ByVal pPoint As IPoint, Optional ByVal sName As String = "")
            Dim pActView As IActiveView
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pGrCont As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProps As IElementProperties
            Dim pEnv As IEnvelope
            Dim pMarkerElement As IMarkerElement
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pRGBcolor As IRgbColor
            Dim pScreenDisplay As IScreenDisplay
            Dim pMarkSymbol As IMarkerSymbol

            Try
                ' The document's current default marker symbol decides how the point looks, so a
                ' change to the document defaults changes later points too.
                pMarkSymbol = ET_GetDefaultSymbol("ESRI_MarkerSymbol")
                pActView = DirectCast(pMxDoc.FocusMap, IActiveView)
                pGrCont = DirectCast(pMxDoc.FocusMap, IGraphicsContainer)
                If Not pPoint Is Nothing Then
                    ' The current visible extent is used as the redraw area instead of the point's
                    ' envelope. A point's envelope has zero width and height and so would leave no
                    ' area for the marker symbol to be repainted in.
                    pEnv = pActView.Extent
                    pMarkerElement = New MarkerElementClass()
                    pMarkerElement.Symbol = pMarkSymbol
                    pElement = DirectCast(pMarkerElement, IElement)
                    pElement.Geometry = pPoint

                    pElementProps = DirectCast(pMarkerElement, IElementProperties)
                    ' The name lets the marker be found later by the name-based delete, group and
                    ' select routines.
                    pElementProps.Name = sName
                    pGrCont.AddElement(pElement, 0)
                    pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
                End If

            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_DrawPoint"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
            Finally
                releaseComObject(pMxDoc)
                pActView = Nothing
                pScreenDisplay = Nothing
                pRGBcolor = Nothing
                pGrCont = Nothing
                pElement = Nothing
                pMarkerElement = Nothing
                pEnv = Nothing
                pElementProps = Nothing
            End Try
        End Sub
        ' ************************************************************************
        ' Deletes a specific group element in ArcMap View.
        ' Par sElName: name/text of the elements to be deleted
        ' Par bMap: explicit ArcMap reference indicator (True = ArcMap, False = PageLayout)
        ' Par bLast: Delete last occurence only. Default=False -> delete all named elements
        ' Hist: 2017-12-23
        ' 
        ' ************************************************************************
        Public Sub ETN_DeleteGraphicElements(ByVal sElName As String, _
                                            ByVal bMap As Boolean, _
                                            Optional ByVal bLast As Boolean = False)
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActView As IActiveView
            Dim pGrCont As IGraphicsContainer
            Dim pGrElemen As IElement
            Dim pElEnvOverall As IEnvelope
            Dim pElementProps As IElementProperties
            Dim pScrDisp As IDisplay
            Dim pElEnvelope As IEnvelope
            Dim lNumElements As Long
            Dim bDone As Boolean

            Try
                ' bMap picks the map or the page layout. The view and the container always come
                ' from the same object, so the final refresh repaints the container that actually
                ' changed.
                If bMap = True Then
                    pActView = DirectCast(pMxDoc.FocusMap, IActiveView)
                    pGrCont = DirectCast(pMxDoc.FocusMap, IGraphicsContainer)
                Else
                    pActView = DirectCast(pMxDoc.PageLayout, IActiveView)
                    pGrCont = DirectCast(pMxDoc.PageLayout, IGraphicsContainer)
                End If
                ' The screen display is needed by QueryBounds below, which measures the element as
                ' drawn, including its symbol, rather than only its geometry.
                pScrDisp = pActView.ScreenDisplay
                ' Reset rewinds the container's enumeration so that Next starts again from the
                ' first element.
                pGrCont.Reset()
                pGrElemen = pGrCont.Next

                ' This envelope starts empty and grows by Union with each deleted element, so one
                ' partial refresh after the loop covers every removal.
                pElEnvOverall = New EnvelopeClass
                lNumElements = 0&
                bDone = False
                Do While Not pGrElemen Is Nothing
                    lNumElements = lNumElements + 1
                    pElementProps = DirectCast(pGrElemen, IElementProperties)
                    ' Only elements whose name equals sElName are affected; all others stay in the
                    ' container unchanged.
                    If pElementProps.Name = sElName Then
                        ' With bLast, bDone lets only the first match reached by the container's
                        ' enumeration be deleted, and later matches are skipped. For example, with
                        ' three elements named "Route", only the one that Next returns first is
                        ' removed.
                        If bLast Then
                            If bDone = False Then
                                ' This branch grows the refresh area by the geometry envelope,
                                ' which does not include symbol width, while the branch for
                                ' deleting all matches below uses QueryBounds.
                                pElEnvOverall.Union(pGrElemen.Geometry.Envelope)
                                pGrCont.DeleteElement(pGrElemen)
                                bDone = True
                            End If
                        Else
                            ' A new envelope is created for each element because QueryBounds fills
                            ' the envelope object passed to it.
                            pElEnvelope = New EnvelopeClass
                            pGrElemen.QueryBounds(pScrDisp, pElEnvelope)
                            pElEnvOverall.Union(pElEnvelope)
                            pGrCont.DeleteElement(pGrElemen)
                        End If
                    End If
                    pGrElemen = pGrCont.Next
                Loop
                If sElName = "ETSelection" Then
                    pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pElEnvOverall)
                Else
                    pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pElEnvOverall)
                End If
            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ETN_DeleteGraphicElements"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
            Finally
                releaseComObject(pMxDoc)
                pActView = Nothing
                pGrCont = Nothing
                pGrElemen = Nothing
                pElEnvOverall = Nothing
                pElementProps = Nothing
            End Try
        End Sub
        ' ************************************************************************
        ' Checks the combination of currently chosen editable layer and shape type.
        ' ************************************************************************
        Public Function ET_IsSuitableAll(ByVal sTyp As String) As Boolean
            Dim pUID As UID = New UID
            Dim pEditor As IEditor
            Dim pEditLayerS As IEditLayers
            Dim pFtrLayer As IFeatureLayer
            Dim pFtrClass As IFeatureClass
            ' False is the default answer. Any path that does not reach a matching Case, or that
            ' exits early, keeps it.
            ET_IsSuitableAll = False
            Dim pMxApp As IApplication = SharedState.MxApplication

            Try
                ' FindExtensionByCLSID looks up the application extension registered under this
                ' class ID, and the result is used as IEditor. If nothing usable comes back, the
                ' next member access throws and the Catch answers False.
                pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
                pEditor = DirectCast(pMxApp.FindExtensionByCLSID(pUID), IEditor)
                pEditLayerS = DirectCast(pEditor, IEditLayers)
                ' CurrentLayer is the layer currently chosen as the edit target. Without one, or
                ' without a feature class behind it, no geometry type can fit and False is
                ' returned at once.
                pFtrLayer = pEditLayerS.CurrentLayer

                If pFtrLayer Is Nothing Then
                    ET_IsSuitableAll = False
                    Exit Function
                End If

                pFtrClass = pFtrLayer.FeatureClass
                If pFtrClass Is Nothing Then
                    ET_IsSuitableAll = False
                    Exit Function
                End If

                ' sTyp is compared with the literal strings below, and any other string leaves the
                ' result False. For example, with a polygon edit layer,
                ' "esriGeometryPolylinePolygon" gives True, while "esriGeometryPolyline" gives
                ' False.
                Select Case sTyp
                    Case "esriGeometryPolyline"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPolyline Then ET_IsSuitableAll = True
                    Case "esriGeometryPolygon"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPolygon Then ET_IsSuitableAll = True
                    Case "esriGeometryPolylinePolygon"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPolygon _
                            Or pFtrClass.ShapeType = esriGeometryType.esriGeometryPolyline _
                            Then ET_IsSuitableAll = True
                    Case "esriGeometryPoint"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPoint Then ET_IsSuitableAll = True
                    ' esriGeometryAll accepts any edit layer that has a feature class, without
                    ' looking at its shape type.
                    Case "esriGeometryAll"
                        ET_IsSuitableAll = True
                    ' Each "Any" variant needs both the listed shape type and a True result from
                    ' fl_Is3D. So a polyline layer for which fl_Is3D returns False fails
                    ' esriGeometryAnyLine, even though esriGeometryPolyline would accept it.
                    Case "esriGeometryAnyLine"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPolyline _
                        Then
                            If (fl_Is3D(pFtrClass)) Then
                                ET_IsSuitableAll = True
                            End If
                        End If
                    Case "esriGeometryAnyPoly"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPolygon _
                            Then
                            If (fl_Is3D(pFtrClass)) Then
                                ET_IsSuitableAll = True
                            End If
                        End If
                    Case "esriGeometryAnyPolyLine"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPolygon _
                            Or pFtrClass.ShapeType = esriGeometryType.esriGeometryPolyline _
                            Then
                            If (fl_Is3D(pFtrClass)) Then
                                ET_IsSuitableAll = True
                            End If
                        End If
                    Case "esriGeometryAnyPointLine"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPoint _
                            Or pFtrClass.ShapeType = esriGeometryType.esriGeometryPolyline _
                            Then
                            If (fl_Is3D(pFtrClass)) Then
                                ET_IsSuitableAll = True
                            End If
                        End If
                    Case "esriGeometryAnyPoint"
                        If pFtrClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                            If (fl_Is3D(pFtrClass)) Then
                                ET_IsSuitableAll = True
                            End If
                        End If
                    ' esriGeometryAny3D skips the shape-type test and rests on fl_Is3D alone.
                    Case "esriGeometryAny3D"
                        If (fl_Is3D(pFtrClass)) Then
                            ET_IsSuitableAll = True
                        End If
                End Select


            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_IsSuitableAll"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
                ' Any exception during the lookup is reported and the answer is forced to False,
                ' so callers treat a failed check as "not suitable".
                ET_IsSuitableAll = False
            Finally
                pEditor = Nothing
                pFtrLayer = Nothing
                pFtrClass = Nothing
                pEditLayerS = Nothing
            End Try
        End Function

        ' ************************************************************************
        ' Draws a text graphic in ArcMap View.
        ' Par sText: Text to be placed in graphic
        ' Par bMap: True=ArcMap View, False=PageLayout
        ' Par sName: Name of the text graphic (mostly description)
        ' Par pTextSymbol: text symbol to be used
        ' Par pGroupEl: parent group element
        ' Hist: 2018-01-28
        ' 
        ' ************************************************************************
        Public Sub ET_DrawText1(ByVal pPoint As ESRI.ArcGIS.Geometry.IPoint, _
                                ByVal sText As String, _
                                ByVal bMap As Boolean, _
                                ByVal sName As String, _
                                ByVal pTextSymbol As ITextSymbol, _
                                ByVal pGroupEl As IGroupElement)
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pActView As IActiveView
            Dim pTextEl As ITextElement
            Dim pGrCont As IGraphicsContainer
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pElement As IElement
            Dim pElementProps As IElementProperties

            Try
                ' The text element gets its point, symbol and text before it is named and
                ' attached. The symbol passed in is used as given, so the caller controls font,
                ' size and colour.
                pTextEl = New TextElementClass
                pElement = DirectCast(pTextEl, IElement)
                pElement.Geometry = pPoint
                pTextEl.Symbol = pTextSymbol
                pTextEl.Text = sText

                If bMap Then
                    pActView = DirectCast(pMxDoc.FocusMap, IActiveView)
                    pGrCont = DirectCast(pMxDoc.FocusMap, IGraphicsContainer)
                Else
                    pActView = DirectCast(pMxDoc.PageLayout, IActiveView)
                    pGrCont = DirectCast(pMxDoc.PageLayout, IGraphicsContainer)
                End If
                pElementProps = DirectCast(pTextEl, IElementProperties)
                ' Naming the text lets the name-based routines find it, but only once the group
                ' holding it has been added to a container.
                pElementProps.Name = sName
                ' The text is added to the caller's group element and not to any graphics
                ' container, and no redraw happens here. It becomes visible only after the caller
                ' adds the group to a container and refreshes. If pGroupEl is Nothing, this call
                ' throws and the Catch reports it.
                pGroupEl.AddElement(pElement)

            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_DrawText1"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
            Finally
                releaseComObject(pMxDoc)
                pActView = Nothing
                pGrCont = Nothing
            End Try
        End Sub
        ' ************************************************************************
        ' Returns the document's default symbol of the given type.
        ' Par sType: symbol type ("ESRI_MarkerSymbol", "ESRI_LineSymbol", "ESRI_FillSymbol")
        ' Hist: 2017-12-27
        ' 
        ' ************************************************************************
        Public Function ET_GetDefaultSymbol(ByVal sType As String) As ISymbol
            Dim pSymbol As ISymbol = Nothing
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document

            Try
                ' The defaults are read through IBasicDocumentDefaultSymbols on the current
                ' document, so the result follows whatever default symbols the document holds at
                ' call time.
                Dim pDefSymbols As IBasicDocumentDefaultSymbols = DirectCast(pMxDoc, IBasicDocumentDefaultSymbols)
                ' Only the three listed type strings are recognised. Any other value leaves
                ' pSymbol as Nothing, and the draw routines then assign that Nothing as their
                ' element symbol.
                Select Case sType
                    Case "ESRI_MarkerSymbol"
                        pSymbol = pDefSymbols.MarkerSymbol
                    Case "ESRI_LineSymbol"
                        pSymbol = pDefSymbols.LineSymbol
                    Case "ESRI_FillSymbol"
                        pSymbol = pDefSymbols.FillSymbol
                End Select
                ET_GetDefaultSymbol = pSymbol
            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_GetDefaultSymbol"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
                ET_GetDefaultSymbol = Nothing
            Finally
                pMxDoc = Nothing
            End Try
        End Function
        ' ************************************************************************
        ' Groups named graphic objects into a group element.
        ' Par sElName: name/text of the group
        ' Par grNames: List of graphic element names that are to be collected in the group
        ' Par bMap: explicit ArcMap reference indicator (True = ArcMap, False = PageLayout)
        ' Hist: 2017-12-23
        ' 
        ' ************************************************************************
        Public Sub ET_GroupGraphicsByName(ByVal sElName As String, ByVal grNames As System.Collections.Generic.List(Of String), ByVal bMap As Boolean)
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActView As IActiveView
            Dim pGrCont As IGraphicsContainer
            Dim pGrElemen As IElement
            Dim pElEnvOverall As IEnvelope
            Dim pElementProps As IElementProperties
            Dim pGroupEl As IGroupElement
            Dim pClone As IClone
            Dim pNewGrEl As IElement
            Dim lNum As Integer

            Try
                If bMap = True Then
                    pActView = DirectCast(pMxDoc.FocusMap, IActiveView)
                    pGrCont = DirectCast(pMxDoc.FocusMap, IGraphicsContainer)
                Else
                    pActView = DirectCast(pMxDoc.PageLayout, IActiveView)
                    pGrCont = DirectCast(pMxDoc.PageLayout, IGraphicsContainer)
                End If
                pGrCont.Reset()
                pGrElemen = pGrCont.Next
                ' The extents of all grouped elements are collected here so one partial refresh
                ' after the loop covers them.
                pElEnvOverall = New EnvelopeClass
                ' A new, empty group element collects the clones; it is added to the container
                ' only after the loop has finished.
                pGroupEl = New GroupElementClass

                lNum = 0
                'Grupierung durchführen, so lange gültige Gruppen vorhanden sind
                Do While Not pGrElemen Is Nothing
                    lNum = lNum + 1
                    pElementProps = DirectCast(pGrElemen, IElementProperties)
                    ' List.Contains compares the element name with each list entry by exact,
                    ' case-sensitive string equality. If grNames is Nothing this throws, and no
                    ' group is added.
                    If (grNames.Contains(pElementProps.Name)) Then
                        ' Each match is cloned and the clone goes into the group. The group
                        ' therefore owns its own copies, and the original can be deleted from the
                        ' container on the next line.
                        pClone = DirectCast(pGrElemen, IClone)
                        pNewGrEl = DirectCast(pClone.Clone, IElement)
                        pGroupEl.AddElement(pNewGrEl)
                        ' Geometry envelopes are used for the refresh area, so symbol width beyond
                        ' the geometry is not included.
                        pElEnvOverall.Union(pGrElemen.Geometry.Envelope)
                        'Altes Element aus pGrCont löschen
                        pGrCont.DeleteElement(pGrElemen)
                    End If

                    pGrElemen = pGrCont.Next
                Loop
                'Gruppierte Elemente in pGrCont hinzufügen
                pElementProps = DirectCast(pGroupEl, IElementProperties)
                ' The group is named sElName plus "-Group", so "Route" becomes "Route-Group". A
                ' later delete or select by that name then finds the group rather than its former
                ' members.
                pElementProps.Name = sElName & "-Group"
                ' The group is added even when no element matched, in which case it has no
                ' members. The refresh area is then the still-empty envelope.
                pGrCont.AddElement(pGroupEl, 0)
                pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pElEnvOverall)
            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_GroupGraphicsByName"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
            Finally
                releaseComObject(pMxDoc)
                pActView = Nothing
                pGrCont = Nothing
                pGrElemen = Nothing
                pElEnvOverall = Nothing
                pElementProps = Nothing
            End Try
        End Sub
        ' ************************************************************************
        ' Groups currently selected graphic objects into a group element.
        ' Hist: 2017-12-23
        ' 
        ' ************************************************************************
        Public Function ET_GroupSelectedGraphics() As Boolean
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActMap As IMap = pMxDoc.FocusMap
            Dim pActView As IActiveView
            Dim pGrCont As IGraphicsContainer
            Dim pGrElemen As IElement
            Dim pElementEnv As IEnvelope
            Dim pGrContSel As IGraphicsContainerSelect
            Dim pGroupEl As IGroupElement
            Dim pClone As IClone
            Dim pNewGrEl As IElement
            Dim lNumSelEl As Long
            Dim lKey As Long
            Dim pScreenDisplay As IScreenDisplay

            Try
                pActView = DirectCast(pActMap, IActiveView)
                pScreenDisplay = pActView.ScreenDisplay
                pGrCont = DirectCast(pActMap, IGraphicsContainer)
                pGrContSel = DirectCast(pActMap, IGraphicsContainerSelect)
                pGroupEl = New GroupElementClass

                ' With zero selected elements there is nothing to group, so the routine returns
                ' False without adding any group.
                lNumSelEl = pGrContSel.ElementSelectionCount
                If lNumSelEl = 0 Then
                    ET_GroupSelectedGraphics = False
                    Exit Function
                End If
                ' The selection bounds are read before the loop deletes the selected elements, so
                ' they still describe the area the originals covered. That area is repainted at
                ' the end.
                pElementEnv = pGrContSel.SelectionBounds(pScreenDisplay)
                ' The count is fixed before the first deletion, and index 0 is read on every pass.
                ' The loop therefore depends on each DeleteElement taking the element out of the
                ' selection and moving the next one to the front. With three selected elements, it
                ' runs three times and reads index 0 each time.
                For lKey = 0 To lNumSelEl - 1
                    pGrElemen = pGrContSel.SelectedElement(0)
                    pClone = DirectCast(pGrElemen, IClone)
                    ' Clones go into the group so that deleting the originals on the next line
                    ' does not touch the group's members.
                    pNewGrEl = DirectCast(pClone.Clone, IElement)
                    pGroupEl.AddElement(pNewGrEl)

                    'Altes Element aus pGrCont löschen
                    pGrCont.DeleteElement(pGrElemen)
                Next
                'Gruppierte Elemente in pGrCont hinzufügen
                pGrCont.AddElement(pGroupEl, 0)
                ' The new group gets no name here, and the repaint uses the bounds read before the
                ' originals were deleted.
                pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pElementEnv)
                ' True means a group was built from at least one selected element.
                ET_GroupSelectedGraphics = True

            Catch ex As Exception
                ETErrorHandler(ex.Message & GetNewLine(), "ET_GroupSelectedGraphics", False)
                ET_GroupSelectedGraphics = False
            Finally
                releaseComObject(pMxDoc)
                releaseComObject(pActMap)
                pActView = Nothing
                pScreenDisplay = Nothing
                pGrContSel = Nothing
                pGrElemen = Nothing
                pNewGrEl = Nothing
                pElementEnv = Nothing
                pClone = Nothing
            End Try
        End Function
        ' ************************************************************************
        ' Deletes all selected graphic objects from the map.
        ' Hist: 2018-01-05
        ' 
        ' ************************************************************************
        Public Function ET_DeleteSelectedGraphics() As Boolean
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActMap As IMap = pMxDoc.FocusMap
            Dim pActView As IActiveView
            Dim pGrCont As IGraphicsContainer
            Dim pGrElemen As IElement
            Dim pElementEnv As IEnvelope
            Dim pGrContSel As IGraphicsContainerSelect
            Dim pScreenDisplay As IScreenDisplay
            Dim lNumSelEl As Long
            Dim lKey As Long

            Try
                pActView = DirectCast(pActMap, IActiveView)
                pScreenDisplay = pActView.ScreenDisplay
                pGrCont = DirectCast(pActMap, IGraphicsContainer)
                pGrContSel = DirectCast(pActMap, IGraphicsContainerSelect)

                lNumSelEl = pGrContSel.ElementSelectionCount
                ' An empty selection returns False and leaves both the container and the view
                ' untouched.
                If lNumSelEl = 0 Then
                    ET_DeleteSelectedGraphics = False
                    Exit Function
                End If
                pElementEnv = pGrContSel.SelectionBounds(pScreenDisplay)
                ' This uses the same fixed-count loop as ET_GroupSelectedGraphics. Index 0 is read
                ' on each pass, relying on each deletion to bring the next selected element
                ' forward.
                For lKey = 0 To lNumSelEl - 1
                    pGrElemen = pGrContSel.SelectedElement(0)
                    'Altes Element aus pGrCont löschen
                    pGrCont.DeleteElement(pGrElemen)
                Next
                pGrCont = DirectCast(pActMap, IGraphicsContainer)
                ' A full Refresh repaints the whole view rather than a partial area.
                pActView.Refresh()
                ' True means at least one selected element was present when deletion started.
                ET_DeleteSelectedGraphics = True

            Catch ex As Exception
                ETErrorHandler(ex.Message & GetNewLine(), "ET_DeleteSelectedGraphics", False)
                ET_DeleteSelectedGraphics = False
            Finally
                releaseComObject(pMxDoc)
                releaseComObject(pActMap)
                pActView = Nothing
                pScreenDisplay = Nothing
                pGrContSel = Nothing
                pGrElemen = Nothing
                pElementEnv = Nothing
            End Try
        End Function
        ' ************************************************************************
        ' Selects graphic objects in ArcMap View.
        ' Par sElName: name/text of the group to be selected
        ' Par sType: Type of graphic element to be selected
        ' Par sSelectOption: Option string (e. g. "Add" or "Remove")
        ' Hist: 2018-01-05
        ' 
        ' ************************************************************************
        Public Function ET_SelectGraphicsByName(ByVal sElName As String, _
                                                ByVal sType As String, _
                                                ByVal sSelectOption As String) As Long
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActMap As IMap = pMxDoc.FocusMap
            Dim pActView As IActiveView
            Dim pGrCont As IGraphicsContainer
            Dim pGrElemen As IElement
            Dim pElementProps As IElementProperties
            Dim bObjTypeFound As Boolean
            Dim pScreenDisplay As IScreenDisplay
            Dim lNumSelEl, lNumSelEl_old, lKey As Long
            Dim pElementEnv As IEnvelope
            Dim pElementEnv_old As IEnvelope
            Dim pGrContSel As IGraphicsContainerSelect

            ' Both envelopes start as new, empty envelopes, so the IsEmpty tests below work even
            ' when no old selection bounds were read.
            pElementEnv = New EnvelopeClass
            pElementEnv_old = New EnvelopeClass
            Try
                pActView = DirectCast(pActMap, IActiveView)
                pScreenDisplay = pActView.ScreenDisplay

                ' Determine the current selection content and save it for later use:
                pGrContSel = DirectCast(pActMap, IGraphicsContainerSelect)
                ' The selection size and bounds before any change are kept. The redraw at the end
                ' then also covers elements that lose their highlight during this call.
                lNumSelEl_old = pGrContSel.ElementSelectionCount
                If lNumSelEl_old > 0 Then pElementEnv_old = pGrContSel.SelectionBounds(pScreenDisplay)

                ' "PickRemove" clears the whole selection first. Because it is not "Remove", the
                ' matches below are then selected, so the call replaces the old selection with the
                ' new matches.
                If sSelectOption = "PickRemove" Then pGrContSel.UnselectAllElements()

                pGrCont = DirectCast(pActMap, IGraphicsContainer)
                ' Reset rewinds the container so the scan below starts at its first element.
                pGrCont.Reset()
                pGrElemen = pGrCont.Next
                Do While Not pGrElemen Is Nothing
                    ' Loop through the elements and check whether they are of type pType.
                    ' If so and if the name fits, it is to be marked as "selected".
                    bObjTypeFound = False

                    ' sType picks which element interface qualifies, matched against literal
                    ' strings. Any value not listed qualifies nothing, and "esriGeometryAny"
                    ' accepts every element. "ESRI_FillSymbol" maps to IPolygonElement, while
                    ' "esriGeometryEnvelope" maps to IFillShapeElement.
                    Select Case sType
                        Case "esriGeometryPictureMarkerSymbol"
                            If TypeOf pGrElemen Is IPictureElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryEllipticArc"
                            If TypeOf pGrElemen Is IEllipseElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryCircularArc"
                            If TypeOf pGrElemen Is ICircleElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryGroup"
                            If TypeOf pGrElemen Is IGroupElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryInk"
                            If TypeOf pGrElemen Is IInkGraphic Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryLine"
                            If TypeOf pGrElemen Is ILineElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryMarkerSymbol"
                            If TypeOf pGrElemen Is IMarkerElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryText"
                            If TypeOf pGrElemen Is ITextElement Then
                                bObjTypeFound = True
                            End If
                        Case "ESRI_FillSymbol"
                            If TypeOf pGrElemen Is IPolygonElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryRectangle"
                            If TypeOf pGrElemen Is IRectangleElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryEnvelope"
                            If TypeOf pGrElemen Is IFillShapeElement Then
                                bObjTypeFound = True
                            End If
                        Case "esriGeometryAny"
                            bObjTypeFound = True
                    End Select
                    If bObjTypeFound Then
                        ' The length returned by Len is converted to Boolean. A nonzero length
                        ' turns on the name filter, while a name made only of spaces trims to
                        ' length 0 and lets every element of the chosen type through.
                        If Len(Trim(sElName)) Then
                            pElementProps = DirectCast(pGrElemen, IElementProperties)
                            If pElementProps.Name = sElName Then
                                ' Only the exact option "Remove" unselects; every other option,
                                ' including "Add" and "PickRemove", selects the match.
                                If sSelectOption = "Remove" Then
                                    pGrContSel.UnselectElement(pGrElemen)
                                Else
                                    pGrContSel.SelectElement(pGrElemen)
                                End If
                            End If
                        Else
                            If sSelectOption = "Remove" Then
                                pGrContSel.UnselectElement(pGrElemen)
                            Else
                                pGrContSel.SelectElement(pGrElemen)
                            End If
                        End If
                    End If
                    pGrElemen = pGrCont.Next
                Loop
                ' The result is the size of the whole selection after the changes, not the number
                ' of elements matched in this call. For example, two elements already selected
                ' plus one new match give 3.
                lNumSelEl = pGrContSel.ElementSelectionCount
                If lNumSelEl > 0 Then
                    pElementEnv = pGrContSel.SelectionBounds(pScreenDisplay)

                    ' Add the old selection envelope, if the previous content had some elements:
                    If lNumSelEl_old > 0 Then
                        ' The old bounds are merged in so the area of any highlight removed in
                        ' this call is repainted as well.
                        If pElementEnv_old.IsEmpty = False Then pElementEnv.Union(pElementEnv_old)
                    End If
                    ' In case the selection envelope is NOT(!) empty, refresh the map to display the selections.
                    If pElementEnv.IsEmpty = False Then
                        ' Koeffizient ist möglicherweise frei wählbar.....
                        pElementEnv.Expand(1.2, 1.2, True)
                        ' Before this repaint, the envelope is grown by a factor of 1.2 in each
                        ' direction around its centre. A 100 by 50 envelope becomes 120 by 60,
                        ' giving a margin around the selected elements.
                        pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pElementEnv)
                    End If
                Else
                    ' Retrieve the previous selections and show them "as before":
                    If lNumSelEl_old > 0 Then
                        If pElementEnv_old.IsEmpty = False Then
                            ' When nothing is selected any more, only the old bounds, grown by the
                            ' same 1.2 factor, are repainted, so the cleared highlights disappear
                            ' from the view.
                            pElementEnv = pElementEnv_old
                            pElementEnv.Expand(1.2, 1.2, True)
                            pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pElementEnv)
                        End If
                    End If
                End If
                ET_SelectGraphicsByName = lNumSelEl
            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_SelectGraphicsByName"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
                ' On error the reported count is 0, even if a selection exists in the map.
                ET_SelectGraphicsByName = 0&
            Finally
                releaseComObject(pMxDoc)
                releaseComObject(pActMap)
                pActView = Nothing
                pScreenDisplay = Nothing
                pGrCont = Nothing
                pGrElemen = Nothing
                pElementProps = Nothing
                pElementEnv = Nothing
                pElementEnv_old = Nothing
            End Try
        End Function
        ' ************************************************************************
        ' Counts and returns currently selected graphics elements.
        ' Hist: 2018-03-04
        ' 
        ' ************************************************************************
        Public Function ET_CountSelectedGraphics() As Long
            Dim pMxApp As IApplication = SharedState.MxApplication
            Dim pMxDoc As IMxDocument = pMxApp.Document
            Dim pActMap As IMap = pMxDoc.FocusMap
            Dim lNumSelEl As Long

            Try
                ' Only the focus map's element selection is counted; graphics on the page layout
                ' are not included.
                Dim pGrContSel As IGraphicsContainerSelect = DirectCast(pActMap, IGraphicsContainerSelect)
                lNumSelEl = pGrContSel.ElementSelectionCount
                ET_CountSelectedGraphics = lNumSelEl
            Catch ex As Exception
                Dim sErrorMsg As String
                Dim sInfos As String
                Dim bShowMsgBox As Boolean

                sErrorMsg = ex.Message & GetNewLine()
                sInfos = "ET_CountSelectedGraphics"
                bShowMsgBox = False
                ETErrorHandler(sErrorMsg, sInfos, bShowMsgBox)
                ' On error 0 is returned, which the caller cannot tell apart from an empty
                ' selection.
                ET_CountSelectedGraphics = 0&
            Finally
                releaseComObject(pMxDoc)
                releaseComObject(pActMap)
            End Try
        End Function
    End Module
End Namespace
