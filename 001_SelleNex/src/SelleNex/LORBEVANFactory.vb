Imports System.Text
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.Runtime.InteropServices
Imports App.GraphicElements

Namespace SelleNex
''' <summary>
''' This GUID is the COM class identity that CLSID reports and that registration writes to the
''' registry. Changing it makes the class a different COM component, so any copy registered under
''' the old GUID stays behind until it is unregistered.
''' </summary>
<Guid("88CFD6D9-325D-4fc9-8FBD-4887B006EB92")> _
<ComVisible(True)> _
Public Class LORBEVANFactory
    Implements IGPFunctionFactory
    ' Register function to register the GP Functions with ArcGIS Runtimes
    <ComRegisterFunction()> _
    Private Shared Sub Reg(YourName As [String])

        ' Runs when the assembly is registered for COM. The string is the registry key path that
        ' registration passes in. Register adds this class to the geoprocessing function factory
        ' category, which is how the toolbox finds the tools listed below.
        GPFunctionFactories.Register(YourName)
    End Sub

    ' Unregister function to unregister the GP Functions with ArcGIS Runtimes
    <ComUnregisterFunction()> _
    Private Shared Sub Unreg(YourName As [String])

        ' Runs when the assembly is unregistered for COM. It removes the category entry that Reg
        ' added, so it must receive the same key Reg was given or the factory stays listed.
        GPFunctionFactories.Unregister(YourName)
    End Sub

    ''' <summary>
    ''' The alias returns the same string as Name. Both identify this factory to the geoprocessing
    ''' framework, so if one changes, the other should change with it.
    ''' </summary>
    Public ReadOnly Property [Alias]() As String Implements IGPFunctionFactory.Alias
        Get
            Return "NorlaTros2"
        End Get
    End Property
    ''' <summary>
    ''' This returns the GUID from the class attribute above, read back through reflection rather
    ''' than repeated as a literal, so the two cannot drift apart.
    ''' </summary>
    Public ReadOnly Property CLSID() As UID Implements IGPFunctionFactory.CLSID
        Get
            Dim uid As UID = New UIDClass()
            ' The "B" format wraps the GUID in braces with lowercase hex. For this class that
            ' gives {88cfd6d9-325d-4fc9-8fbd-4887b006eb92}.
            uid.Value = Me.[GetType]().GUID.ToString("B")
            Return uid
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements IGPFunctionFactory.Name
        Get
            Return "NorlaTros2"
        End Get
    End Property

    ''' <summary>
    ''' This creates a new tool instance on every call; nothing is cached or shared between callers.
    ''' A name with no Case here returns Nothing, so every name the framework can get from
    ''' GetFunctionName or GetFunctionNames needs its own Case in this Select to be runnable.
    ''' </summary>
    Public Function GetFunction(Name As String) As IGPFunction Implements IGPFunctionFactory.GetFunction
        Dim gpFun As IGPFunction = Nothing
        ' Each Case compares the whole name string, and the first matching Case wins. A tool name
        ' must therefore be unique across the list, or the later Case is never reached.
        Select Case Name
            Case "CleanPolygon"
                gpFun = New LORBEVANCleanPolygon()
            Case "CleanPolyline"
                gpFun = New LORBEVANCleanPolyline()
            Case "Calculate"
                gpFun = New LORBEVANCalculate()
            Case "PointToPolyline"
                gpFun = New LORBEVANPointToPolyline()
            Case "SmoothBezier"
                gpFun = New LORBEVANSmoothBezier()
            Case "SmoothBSpline"
                gpFun = New LORBEVANSmoothBSpline()
            Case "SmoothTSpline"
                gpFun = New LORBEVANSmoothTSpline()
            Case "ExportNodes"
                gpFun = New LORBEVANExportNodes()
            Case "BuildPolygons"
                gpFun = New LORBEVANBuildPolygons()
            Case "CleanDangle"
                gpFun = New LORBEVANCleanDangle()
            Case "CleanPseudo"
                gpFun = New LORBEVANCleanPseudo()
            Case "Generalize"
                gpFun = New LORBEVANGeneralize()
            Case "Densify"
                gpFun = New LORBEVANDensify()
            Case "Erase"
                gpFun = New LORBEVANErase()
            Case "PolygonToPolyline"
                gpFun = New LORBEVANPolygonToPolyline()
            Case "PolylineToPoints"
                gpFun = New LORBEVANPolylineToPoints()
            Case "PolygonToPoints"
                gpFun = New LORBEVANPolygonToPoints()
            Case "PointsToPolygons"
                gpFun = New LORBEVANPointsToPolygons()
            Case "BuildPolygonZTIN"
                gpFun = New LORBEVANBuildPolygonZTIN()
            Case "BuildThiessen"
                gpFun = New LORBEVANBuildThiessen()
            Case "SpatialJoin"
                gpFun = New LORBEVANSpatialJoin()
            Case "SplitByLocation"
                gpFun = New LORBEVANSplitByLocation()
            Case "SplitByAttributes"
                gpFun = New LORBEVANSplitByAttributes()
            Case "CogoInverse"
                gpFun = New LORBEVANCogoInverse()
            Case "PointToPointZM"
                gpFun = New LORBEVANPointToPointZM()
            Case "RenameField"
                gpFun = New LORBEVANRenameField()
            Case "AttributeIndex"
                gpFun = New LORBEVANAttributeIndex()
            Case "SpatialIndex"
                gpFun = New LORBEVANSpatialIndex()
            Case "SelectAndExport"
                gpFun = New LORBEVANSelectAndExport()
            Case "PointAngleAndPosition"
                gpFun = New LORBEVANPointAngleAndPosition()
            Case "CalculateArea"
                gpFun = New LORBEVANCalculateArea()
            Case "CalculateLength"
                gpFun = New LORBEVANCalculateLength()
            Case "Merge"
                gpFun = New LORBEVANMerge()
            Case "TransferAttributes"
                gpFun = New LORBEVANTransferAttributes()
            Case "SpiderDiagram"
                gpFun = New LORBEVANSpiderDiagram()
            Case "PointCoordinates"
                gpFun = New LORBEVANPointCoordinates()
            Case "PolygonCoordinates"
                gpFun = New LORBEVANPolygonCoordinates()
            Case "PolylineCoordinates"
                gpFun = New LORBEVANPolylineCoordinates()
            Case "SplitPolylinesWithFeatureClass"
                gpFun = New LORBEVANSplitPolylinesWithFeatureClass()
            Case "CleanGaps"
                gpFun = New LORBEVANCleanGaps()
            Case "Eliminate"
                gpFun = New LORBEVANEliminate()
            Case "SortShapes"
                gpFun = New LORBEVANSortShapes()
            Case "OrderFields"
                gpFun = New LORBEVANOrderFields()
            Case "BatchErase"
                gpFun = New LORBEVANBatchErase()
            Case "BatchClip"
                gpFun = New LORBEVANBatchClip()
            Case "MergeMulti"
                gpFun = New LORBEVANMergeMulti()
            Case "AdvancedMerge"
                gpFun = New LORBEVANAdvancedMerge()
            Case "PointIntersection"
                gpFun = New LORBEVANPointIntersection()
            Case "Renode"
                gpFun = New LORBEVANRenode()
            Case "StationPoints"
                gpFun = New LORBEVANStationPoints()
            Case "SnapPoints"
                gpFun = New LORBEVANSnapPoints()
            Case "SnapPolylines"
                gpFun = New LORBEVANSnapPolylines()
            Case "BatchDropZM"
                gpFun = New LORBEVANBatchDropZM()
            Case "GetZChars"
                gpFun = New LORBEVANGetZChars()
            Case "PointGridOrigin"
                gpFun = New LORBEVANPointGridOrigin()
            Case "PointGridExtents"
                gpFun = New LORBEVANPointGridExtents()
            Case "VectorGridExtents"
                gpFun = New LORBEVANVectorGridExtents()
            Case "VectorGridOrigin"
                gpFun = New LORBEVANVectorGridOrigin()
            Case "RemoveDuplicates"
                gpFun = New LORBEVANRemoveDuplicates()
            Case "AnalyzeTIN"
                gpFun = New LORBEVANAnalyzeTIN()
            Case "InterpolateContours"
                gpFun = New LORBEVANInterpolateContours()
            Case "ConvexHull"
                gpFun = New LORBEVANConvexHull()
            Case "PolylineToPolygon"
                gpFun = New LORBEVANPolylineToPolygon()
            Case "SymmetricalDifference"
                gpFun = New LORBEVANSymmetricalDifference()
            Case "ThinPoints"
                gpFun = New LORBEVANThinPoints()
            Case "FeaturesToEnvelopes"
                gpFun = New LORBEVANFeaturesToEnvelopes()
            Case "FeaturesToConvexPolygons"
                gpFun = New LORBEVANFeaturesToConvexPolygons()
            Case "FeaturesToCircles"
                gpFun = New LORBEVANFeaturesToCircles()
            Case "FeaturesToRectangles"
                gpFun = New LORBEVANFeaturesToRectangles()
            Case "GeneralizePolygons"
                gpFun = New LORBEVANGeneralizePolygons()
            Case "SmoothPolygonsBS"
                gpFun = New LORBEVANSmoothPolygonsBS()
            Case "AggregatePolygons"
                gpFun = New LORBEVANAggregatePolygons()
            Case "PartitionPolygons"
                gpFun = New LORBEVANPartitionPolygons()
            Case "CreateCenterlines"
                gpFun = New LORBEVANCreateCenterlines()
            Case "ConnectPoints"
                gpFun = New LORBEVANConnectPoints()
            Case "Ungenerate"
                gpFun = New LORBEVANUngenerate()
            Case "ExportToGoogleEarth"
                gpFun = New LORBEVANExportToGoogleEarth()
            Case "ImportFromGoogle"
                gpFun = New LORBEVANImportFromGoogle()
            Case "ShapeToShapeZ"
                gpFun = New LORBEVANShapeToShapeZ()
            Case "PointToMultipoint"
                gpFun = New LORBEVANPointToMultipoint()
            Case "DispersePoints"
                gpFun = New LORBEVANDispersePoints()
            Case "PolygonCharacteristics"
                gpFun = New LORBEVANPolygonCharacteristics()
            Case "PerpendicularsToPolylines"
                gpFun = New LORBEVANPerpendicularsToPolylines()
            Case "EsriTINToPolygonZ"
                gpFun = New LORBEVANEsriTINToPolygonZ()
            Case "RandomPointsOnPolylines"
                gpFun = New LORBEVANRandomPointsOnPolylines()
            Case "RandomPointsInPolygons"
                gpFun = New LORBEVANRandomPointsInPolygons()
            Case "SplitPolylines"
                gpFun = New LORBEVANSplitPolylines()
            Case "PolygonToPolylineAdvanced"
                gpFun = New LORBEVANPolygonToPolylineAdvanced()
            Case "CleanContourGaps"
                gpFun = New LORBEVANCleanContourGaps()
            Case "StationLines"
                gpFun = New LORBEVANStationLines()
            Case "LinesFromPointDirDist"
                gpFun = New LORBEVANLinesFromPointDirDist()
            Case "PointsAlongPolylines"
                gpFun = New LORBEVANPointsAlongPolylines()
            Case "DropZM"
                gpFun = New LORBEVANDropZM()
            Case "PointsToPieSegments"
                gpFun = New LORBEVANPointsToPieSegments()
            Case "SpiderLink"
                gpFun = New LORBEVANSpiderLink()
            Case "PointsToRectangles"
                gpFun = New LORBEVANPointsToRectangles()
            Case "FillPolygonHoles"
                gpFun = New LORBEVANFillPolygonHoles()
            Case "ExplodeMultiPart"
                gpFun = New LORBEVANExplodeMultiPart()
            Case "PolygonAdjacency"
                gpFun = New LORBEVANPolygonAdjacency()
            Case "ReleaseLicense"
                gpFun = New LORBEVANReleaseLicense()
            Case "CreateConcaveHull"
                gpFun = New LORBEVANCreateConcaveHull()
            Case "CreateClusterPolygons"
                gpFun = New LORBEVANCreateClusterPolygons()
            Case "Allocate"
                gpFun = New LORBEVANAllocate()
            Case "MultipointsToPoints"
                gpFun = New LORBEVANMultipointsToPoints()
            Case "FixGeometry"
                gpFun = New LORBEVANFixGeometry()
            Case "BufferPolylines"
                gpFun = New LORBEVANBufferPolylines()
            Case "NearFeature"
                gpFun = New LORBEVANNearFeature()
            Case "PolylineToMultipoint"
                gpFun = New LORBEVANPolylineToMultipoint()
            Case "MultipointToPolyline"
                gpFun = New LORBEVANMultipointToPolyline()
            Case "PointsToRegularPolygons"
                gpFun = New LORBEVANPointsToRegularPolygons()
            Case "PointGridsInPolygons"
                gpFun = New LORBEVANPointGridsInPolygons()
            Case "UniformPointsInPolygons"
                gpFun = New LORBEVANUniformPointsInPolygons()
            Case "SquareGridsInPolygons"
                gpFun = New LORBEVANSquareGridsInPolygons()
            Case "CreateTilesExtent"
                gpFun = New LORBEVANCreateTilesExtent()
            Case "CreateTilesOrigin"
                gpFun = New LORBEVANCreateTilesOrigin()
            Case "PolygonsToEqualAreaCircles"
                gpFun = New LORBEVANPolygonsToEqualAreaCircles()
            Case "DeleteMultipleFields"
                gpFun = New LORBEVANDeleteMultipleFields()
            Case "CopyFields"
                gpFun = New LORBEVANCopyFields()
            Case "ClosestFeatureDistance"
                gpFun = New LORBEVANClosestFeatureDistance()
            Case "CreateFeatureClass"
                gpFun = New LORBEVANCreateFeatureClass()
            Case "MoveShapes"
                gpFun = New LORBEVANMoveShapes()
            Case "RotateShapes"
                gpFun = New LORBEVANRotateShapes()
            Case "ScaleShapes"
                gpFun = New LORBEVANScaleShapes()
            Case "RedefineFields"
                gpFun = New LORBEVANRedefineFields()
            Case "Clip"
                gpFun = New LORBEVANClip()
            Case "InterpolateZForPoints"
                gpFun = New LORBEVANInterpolateZForPoints()
            Case "SnapPolygons"
                gpFun = New LORBEVANSnapPolygons()
            Case "CleanPoints"
                gpFun = New LORBEVANCleanPoints()
            Case "DissolvePolygons"
                gpFun = New LORBEVANDissolvePolygons()
            Case "ConnectUnstructuredPoints"
                gpFun = New LORBEVANConnectUnstructuredPoints()
            Case "ConnectToClosestPoint"
                gpFun = New LORBEVANConnectToClosestPoint()
            Case "FindClosestPoint"
                gpFun = New LORBEVANFindClosestPoint()
            Case "PolylineCharacteristics"
                gpFun = New LORBEVANPolylineCharacteristics()
            Case "PolygonToMaxInscribedCircles"
                gpFun = New LORBEVANPolygonToMaxInscribedCircles()
            Case "FlipPolylineZ"
                gpFun = New LORBEVANFlipPolylineZ()
            Case "FieldMarkDuplicates"
                gpFun = New LORBEVANFieldMarkDuplicates()
            ' An unknown, empty or Nothing name falls through to here. Callers receive Nothing
            ' rather than an exception and must check for it.
            Case Else
                gpFun = Nothing
        End Select
        ' A tool's constructor runs before this return, so an exception thrown while building a
        ' tool propagates out of GetFunction.
        Return gpFun
    End Function
    ''' <summary>
    ''' Returning Nothing tells the framework that this factory contributes no geoprocessing
    ''' environment settings of its own.
    ''' </summary>
    Public Function GetFunctionEnvironments() As IEnumGPEnvironment Implements IGPFunctionFactory.GetFunctionEnvironments
        Dim envs As IEnumGPEnvironment = Nothing

        Return envs
    End Function
    ''' <summary>
    ''' This maps a tool name to its IGPName through a numeric index. The index given for a name
    ''' must be the same one that GetFunctionNames adds for that tool, or the listed entry and the
    ''' looked-up entry will describe different tools.
    ''' </summary>
    Public Function GetFunctionName(Name As String) As IGPName Implements IGPFunctionFactory.GetFunctionName
        Dim fname As IGPName = Nothing
        ' The index is not the tool's position in this list. Example: "PointToPointZM" is the 25th
        ' Case and uses 24, but the next Case uses 27 and "RenameField" after it uses 30.
        Select Case Name
            Case "CleanPolygon"
                fname = CType(GPNameFactory.CreateFunctionName(0), IGPName)
            Case "CleanPolyline"
                fname = CType(GPNameFactory.CreateFunctionName(1), IGPName)
            Case "Calculate"
                fname = CType(GPNameFactory.CreateFunctionName(2), IGPName)
            Case "PointToPolyline"
                fname = CType(GPNameFactory.CreateFunctionName(3), IGPName)
            Case "SmoothBezier"
                fname = CType(GPNameFactory.CreateFunctionName(4), IGPName)
            Case "SmoothBSpline"
                fname = CType(GPNameFactory.CreateFunctionName(5), IGPName)
            Case "SmoothTSpline"
                fname = CType(GPNameFactory.CreateFunctionName(6), IGPName)
            Case "ExportNodes"
                fname = CType(GPNameFactory.CreateFunctionName(7), IGPName)
            Case "BuildPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(8), IGPName)
            Case "CleanDangle"
                fname = CType(GPNameFactory.CreateFunctionName(9), IGPName)
            Case "CleanPseudo"
                fname = CType(GPNameFactory.CreateFunctionName(10), IGPName)
            Case "Generalize"
                fname = CType(GPNameFactory.CreateFunctionName(11), IGPName)
            Case "Densify"
                fname = CType(GPNameFactory.CreateFunctionName(12), IGPName)
            Case "Erase"
                fname = CType(GPNameFactory.CreateFunctionName(13), IGPName)
            Case "PolygonToPolyline"
                fname = CType(GPNameFactory.CreateFunctionName(14), IGPName)
            Case "PolylineToPoints"
                fname = CType(GPNameFactory.CreateFunctionName(15), IGPName)
            Case "PolygonToPoints"
                fname = CType(GPNameFactory.CreateFunctionName(16), IGPName)
            Case "PointsToPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(17), IGPName)
            Case "BuildPolygonZTIN"
                fname = CType(GPNameFactory.CreateFunctionName(18), IGPName)
            Case "BuildThiessen"
                fname = CType(GPNameFactory.CreateFunctionName(19), IGPName)
            Case "SpatialJoin"
                fname = CType(GPNameFactory.CreateFunctionName(20), IGPName)
            Case "SplitByLocation"
                fname = CType(GPNameFactory.CreateFunctionName(21), IGPName)
            Case "SplitByAttributes"
                fname = CType(GPNameFactory.CreateFunctionName(22), IGPName)
            Case "CogoInverse"
                fname = CType(GPNameFactory.CreateFunctionName(23), IGPName)
            Case "PointToPointZM"
                fname = CType(GPNameFactory.CreateFunctionName(24), IGPName)
            ' This name comes from StringTable at runtime rather than a literal. A text search for
            ' a tool name will not find this Case. The lookup runs each time matching reaches this
            ' Case. If the returned string equals a literal in an earlier Case, that earlier Case
            ' wins and index 27 is never returned.
            Case StringTable.GetString(7679)
                fname = CType(GPNameFactory.CreateFunctionName(27), IGPName)
            Case "RenameField"
                fname = CType(GPNameFactory.CreateFunctionName(30), IGPName)
            Case "AttributeIndex"
                fname = CType(GPNameFactory.CreateFunctionName(31), IGPName)
            Case "SpatialIndex"
                fname = CType(GPNameFactory.CreateFunctionName(32), IGPName)
            Case "SelectAndExport"
                fname = CType(GPNameFactory.CreateFunctionName(33), IGPName)
            Case "PointAngleAndPosition"
                fname = CType(GPNameFactory.CreateFunctionName(35), IGPName)
            Case "CalculateArea"
                fname = CType(GPNameFactory.CreateFunctionName(37), IGPName)
            Case "CalculateLength"
                fname = CType(GPNameFactory.CreateFunctionName(38), IGPName)
            Case "Merge"
                fname = CType(GPNameFactory.CreateFunctionName(39), IGPName)
            Case "TransferAttributes"
                fname = CType(GPNameFactory.CreateFunctionName(40), IGPName)
            Case "SpiderDiagram"
                fname = CType(GPNameFactory.CreateFunctionName(41), IGPName)
            Case "PointCoordinates"
                fname = CType(GPNameFactory.CreateFunctionName(42), IGPName)
            Case "PolygonCoordinates"
                fname = CType(GPNameFactory.CreateFunctionName(43), IGPName)
            Case "PolylineCoordinates"
                fname = CType(GPNameFactory.CreateFunctionName(44), IGPName)
            Case "SplitPolylinesWithFeatureClass"
                fname = CType(GPNameFactory.CreateFunctionName(45), IGPName)
            Case "CleanGaps"
                fname = CType(GPNameFactory.CreateFunctionName(46), IGPName)
            Case "Eliminate"
                fname = CType(GPNameFactory.CreateFunctionName(47), IGPName)
            ' Like index 27 above, this name is read from StringTable at runtime. It only matches
            ' if the returned string does not equal any literal that appears earlier in this
            ' Select.
            Case StringTable.GetString(7718)
                fname = CType(GPNameFactory.CreateFunctionName(48), IGPName)
            Case "SortShapes"
                fname = CType(GPNameFactory.CreateFunctionName(49), IGPName)
            Case "OrderFields"
                fname = CType(GPNameFactory.CreateFunctionName(50), IGPName)
            Case "BatchErase"
                fname = CType(GPNameFactory.CreateFunctionName(51), IGPName)
            Case "BatchClip"
                fname = CType(GPNameFactory.CreateFunctionName(52), IGPName)
            Case "MergeMulti"
                fname = CType(GPNameFactory.CreateFunctionName(53), IGPName)
            Case "AdvancedMerge"
                fname = CType(GPNameFactory.CreateFunctionName(54), IGPName)
            Case "PointIntersection"
                fname = CType(GPNameFactory.CreateFunctionName(55), IGPName)
            Case "Renode"
                fname = CType(GPNameFactory.CreateFunctionName(56), IGPName)
            Case "StationPoints"
                fname = CType(GPNameFactory.CreateFunctionName(57), IGPName)
            Case "SnapPoints"
                fname = CType(GPNameFactory.CreateFunctionName(58), IGPName)
            Case "SnapPolylines"
                fname = CType(GPNameFactory.CreateFunctionName(59), IGPName)
            Case "BatchDropZM"
                fname = CType(GPNameFactory.CreateFunctionName(60), IGPName)
            Case "GetZChars"
                fname = CType(GPNameFactory.CreateFunctionName(61), IGPName)
            Case "PointGridOrigin"
                fname = CType(GPNameFactory.CreateFunctionName(62), IGPName)
            Case "PointGridExtents"
                fname = CType(GPNameFactory.CreateFunctionName(63), IGPName)
            Case "VectorGridExtents"
                fname = CType(GPNameFactory.CreateFunctionName(64), IGPName)
            Case "VectorGridOrigin"
                fname = CType(GPNameFactory.CreateFunctionName(65), IGPName)
            Case "RemoveDuplicates"
                fname = CType(GPNameFactory.CreateFunctionName(66), IGPName)
            Case "AnalyzeTIN"
                fname = CType(GPNameFactory.CreateFunctionName(67), IGPName)
            Case "InterpolateContours"
                fname = CType(GPNameFactory.CreateFunctionName(68), IGPName)
            Case "ConvexHull"
                fname = CType(GPNameFactory.CreateFunctionName(69), IGPName)
            Case "PolylineToPolygon"
                fname = CType(GPNameFactory.CreateFunctionName(70), IGPName)
            Case "SymmetricalDifference"
                fname = CType(GPNameFactory.CreateFunctionName(71), IGPName)
            Case "ThinPoints"
                fname = CType(GPNameFactory.CreateFunctionName(72), IGPName)
            Case "FeaturesToEnvelopes"
                fname = CType(GPNameFactory.CreateFunctionName(73), IGPName)
            Case "FeaturesToConvexPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(74), IGPName)
            Case "FeaturesToCircles"
                fname = CType(GPNameFactory.CreateFunctionName(75), IGPName)
            Case "FeaturesToRectangles"
                fname = CType(GPNameFactory.CreateFunctionName(76), IGPName)
            Case "GeneralizePolygons"
                fname = CType(GPNameFactory.CreateFunctionName(77), IGPName)
            Case "SmoothPolygonsBS"
                fname = CType(GPNameFactory.CreateFunctionName(78), IGPName)
            Case "AggregatePolygons"
                fname = CType(GPNameFactory.CreateFunctionName(79), IGPName)
            Case "PartitionPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(80), IGPName)
            Case "CreateCenterlines"
                fname = CType(GPNameFactory.CreateFunctionName(81), IGPName)
            Case "ConnectPoints"
                fname = CType(GPNameFactory.CreateFunctionName(82), IGPName)
            Case "Ungenerate"
                fname = CType(GPNameFactory.CreateFunctionName(83), IGPName)
            Case "ExportToGoogleEarth"
                fname = CType(GPNameFactory.CreateFunctionName(84), IGPName)
            Case "ImportFromGoogle"
                fname = CType(GPNameFactory.CreateFunctionName(85), IGPName)
            Case "ShapeToShapeZ"
                fname = CType(GPNameFactory.CreateFunctionName(86), IGPName)
            Case "PointToMultipoint"
                fname = CType(GPNameFactory.CreateFunctionName(87), IGPName)
            Case "DispersePoints"
                fname = CType(GPNameFactory.CreateFunctionName(88), IGPName)
            Case "PolygonCharacteristics"
                fname = CType(GPNameFactory.CreateFunctionName(89), IGPName)
            Case "PerpendicularsToPolylines"
                fname = CType(GPNameFactory.CreateFunctionName(90), IGPName)
            Case "EsriTINToPolygonZ"
                fname = CType(GPNameFactory.CreateFunctionName(91), IGPName)
            Case "RandomPointsOnPolylines"
                fname = CType(GPNameFactory.CreateFunctionName(92), IGPName)
            Case "RandomPointsInPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(93), IGPName)
            Case "SplitPolylines"
                fname = CType(GPNameFactory.CreateFunctionName(94), IGPName)
            Case "PolygonToPolylineAdvanced"
                fname = CType(GPNameFactory.CreateFunctionName(95), IGPName)
            Case "CleanContourGaps"
                fname = CType(GPNameFactory.CreateFunctionName(96), IGPName)
            Case "StationLines"
                fname = CType(GPNameFactory.CreateFunctionName(97), IGPName)
            Case "LinesFromPointDirDist"
                fname = CType(GPNameFactory.CreateFunctionName(98), IGPName)
            Case "PointsAlongPolylines"
                fname = CType(GPNameFactory.CreateFunctionName(99), IGPName)
            Case "DropZM"
                fname = CType(GPNameFactory.CreateFunctionName(100), IGPName)
            Case "PointsToPieSegments"
                fname = CType(GPNameFactory.CreateFunctionName(101), IGPName)
            Case "SpiderLink"
                fname = CType(GPNameFactory.CreateFunctionName(102), IGPName)
            Case "PointsToRectangles"
                fname = CType(GPNameFactory.CreateFunctionName(103), IGPName)
            Case "FillPolygonHoles"
                fname = CType(GPNameFactory.CreateFunctionName(104), IGPName)
            Case "ExplodeMultiPart"
                fname = CType(GPNameFactory.CreateFunctionName(105), IGPName)
            Case "PolygonAdjacency"
                fname = CType(GPNameFactory.CreateFunctionName(106), IGPName)
            Case "ReleaseLicense"
                fname = CType(GPNameFactory.CreateFunctionName(107), IGPName)
            Case "CreateConcaveHull"
                fname = CType(GPNameFactory.CreateFunctionName(108), IGPName)
            Case "CreateClusterPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(109), IGPName)
            Case "Allocate"
                fname = CType(GPNameFactory.CreateFunctionName(110), IGPName)
            Case "MultipointsToPoints"
                fname = CType(GPNameFactory.CreateFunctionName(111), IGPName)
            Case "FixGeometry"
                fname = CType(GPNameFactory.CreateFunctionName(112), IGPName)
            Case "BufferPolylines"
                fname = CType(GPNameFactory.CreateFunctionName(113), IGPName)
            Case "NearFeature"
                fname = CType(GPNameFactory.CreateFunctionName(114), IGPName)
            Case "PolylineToMultipoint"
                fname = CType(GPNameFactory.CreateFunctionName(115), IGPName)
            Case "MultipointToPolyline"
                fname = CType(GPNameFactory.CreateFunctionName(116), IGPName)
            Case "PointsToRegularPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(117), IGPName)
            Case "PointGridsInPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(118), IGPName)
            Case "UniformPointsInPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(119), IGPName)
            Case "SquareGridsInPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(120), IGPName)
            Case "CreateTilesExtent"
                fname = CType(GPNameFactory.CreateFunctionName(121), IGPName)
            Case "CreateTilesOrigin"
                fname = CType(GPNameFactory.CreateFunctionName(122), IGPName)
            Case "PolygonsToEqualAreaCircles"
                fname = CType(GPNameFactory.CreateFunctionName(123), IGPName)
            Case "DeleteMultipleFields"
                fname = CType(GPNameFactory.CreateFunctionName(124), IGPName)
            Case "CopyFields"
                fname = CType(GPNameFactory.CreateFunctionName(125), IGPName)
            Case "ClosestFeatureDistance"
                fname = CType(GPNameFactory.CreateFunctionName(126), IGPName)
            Case "CreateFeatureClass"
                fname = CType(GPNameFactory.CreateFunctionName(127), IGPName)
            Case "MoveShapes"
                fname = CType(GPNameFactory.CreateFunctionName(128), IGPName)
            Case "RotateShapes"
                fname = CType(GPNameFactory.CreateFunctionName(129), IGPName)
            Case "ScaleShapes"
                fname = CType(GPNameFactory.CreateFunctionName(130), IGPName)
            Case "RedefineFields"
                fname = CType(GPNameFactory.CreateFunctionName(131), IGPName)
            Case "Clip"
                fname = CType(GPNameFactory.CreateFunctionName(132), IGPName)
            Case "InterpolateZForPoints"
                fname = CType(GPNameFactory.CreateFunctionName(133), IGPName)
            Case "SnapPolygons"
                fname = CType(GPNameFactory.CreateFunctionName(134), IGPName)
            Case "CleanPoints"
                fname = CType(GPNameFactory.CreateFunctionName(135), IGPName)
            Case "DissolvePolygons"
                fname = CType(GPNameFactory.CreateFunctionName(136), IGPName)
            Case "ConnectUnstructuredPoints"
                fname = CType(GPNameFactory.CreateFunctionName(139), IGPName)
            Case "ConnectToClosestPoint"
                fname = CType(GPNameFactory.CreateFunctionName(140), IGPName)
            Case "FindClosestPoint"
                fname = CType(GPNameFactory.CreateFunctionName(141), IGPName)
            Case "PolylineCharacteristics"
                fname = CType(GPNameFactory.CreateFunctionName(142), IGPName)
            Case "PolygonToMaxInscribedCircles"
                fname = CType(GPNameFactory.CreateFunctionName(143), IGPName)
            Case "FlipPolylineZ"
                fname = CType(GPNameFactory.CreateFunctionName(144), IGPName)
            Case "FieldMarkDuplicates"
                fname = CType(GPNameFactory.CreateFunctionName(145), IGPName)
            ' An unknown, empty or Nothing name ends up here and the method returns Nothing, so
            ' callers must check the result before using it.
            Case Else
                fname = Nothing
        End Select
        Return fname
    End Function
    ''' <summary>
    ''' This builds the full list the toolbox shows, one entry per tool. Every index passed here
    ''' must also appear in GetFunctionName, and every index used there must be added here. A tool
    ''' missing from this list is not shown even though it can be looked up by name.
    ''' </summary>
    Public Function GetFunctionNames() As IEnumGPName Implements IGPFunctionFactory.GetFunctionNames
        ' EnumGPNameClass is created through its IArray interface so entries can be added one by
        ' one. The same object is handed back as IEnumGPName at the end.
        Dim names As IArray = New EnumGPNameClass()
        ' Entries are added in ascending index order, which matches the order of the Cases in
        ' GetFunctionName and keeps the two easy to compare side by side.
        names.Add(GPNameFactory.CreateFunctionName(0))
        names.Add(GPNameFactory.CreateFunctionName(1))
        names.Add(GPNameFactory.CreateFunctionName(2))
        names.Add(GPNameFactory.CreateFunctionName(3))
        names.Add(GPNameFactory.CreateFunctionName(4))
        names.Add(GPNameFactory.CreateFunctionName(5))
        names.Add(GPNameFactory.CreateFunctionName(6))
        names.Add(GPNameFactory.CreateFunctionName(7))
        names.Add(GPNameFactory.CreateFunctionName(8))
        names.Add(GPNameFactory.CreateFunctionName(9))
        names.Add(GPNameFactory.CreateFunctionName(10))
        names.Add(GPNameFactory.CreateFunctionName(11))
        names.Add(GPNameFactory.CreateFunctionName(12))
        names.Add(GPNameFactory.CreateFunctionName(13))
        names.Add(GPNameFactory.CreateFunctionName(14))
        names.Add(GPNameFactory.CreateFunctionName(15))
        names.Add(GPNameFactory.CreateFunctionName(16))
        names.Add(GPNameFactory.CreateFunctionName(17))
        names.Add(GPNameFactory.CreateFunctionName(18))
        names.Add(GPNameFactory.CreateFunctionName(19))
        names.Add(GPNameFactory.CreateFunctionName(20))
        names.Add(GPNameFactory.CreateFunctionName(21))
        names.Add(GPNameFactory.CreateFunctionName(22))
        names.Add(GPNameFactory.CreateFunctionName(23))
        names.Add(GPNameFactory.CreateFunctionName(24))
        ' Indices 25 and 26 are never added, so the 26th entry passes 27 rather than 25. The
        ' position in this list cannot be used to work out a tool's index.
        names.Add(GPNameFactory.CreateFunctionName(27))
        ' Indices 28 and 29 are never added, so "RenameField" is the 27th entry and passes 30.
        names.Add(GPNameFactory.CreateFunctionName(30))
        names.Add(GPNameFactory.CreateFunctionName(31))
        names.Add(GPNameFactory.CreateFunctionName(32))
        names.Add(GPNameFactory.CreateFunctionName(33))
        ' Index 34 is never added, so this entry jumps from 33 to 35.
        names.Add(GPNameFactory.CreateFunctionName(35))
        ' Index 36 is never added, so this entry jumps from 35 to 37.
        names.Add(GPNameFactory.CreateFunctionName(37))
        names.Add(GPNameFactory.CreateFunctionName(38))
        names.Add(GPNameFactory.CreateFunctionName(39))
        names.Add(GPNameFactory.CreateFunctionName(40))
        names.Add(GPNameFactory.CreateFunctionName(41))
        names.Add(GPNameFactory.CreateFunctionName(42))
        names.Add(GPNameFactory.CreateFunctionName(43))
        names.Add(GPNameFactory.CreateFunctionName(44))
        names.Add(GPNameFactory.CreateFunctionName(45))
        names.Add(GPNameFactory.CreateFunctionName(46))
        names.Add(GPNameFactory.CreateFunctionName(47))
        ' Index 48 belongs to the name that GetFunctionName reads from StringTable. It has no
        ' literal name anywhere in this file.
        names.Add(GPNameFactory.CreateFunctionName(48))
        names.Add(GPNameFactory.CreateFunctionName(49))
        names.Add(GPNameFactory.CreateFunctionName(50))
        names.Add(GPNameFactory.CreateFunctionName(51))
        names.Add(GPNameFactory.CreateFunctionName(52))
        names.Add(GPNameFactory.CreateFunctionName(53))
        names.Add(GPNameFactory.CreateFunctionName(54))
        names.Add(GPNameFactory.CreateFunctionName(55))
        names.Add(GPNameFactory.CreateFunctionName(56))
        names.Add(GPNameFactory.CreateFunctionName(57))
        names.Add(GPNameFactory.CreateFunctionName(58))
        names.Add(GPNameFactory.CreateFunctionName(59))
        names.Add(GPNameFactory.CreateFunctionName(60))
        names.Add(GPNameFactory.CreateFunctionName(61))
        names.Add(GPNameFactory.CreateFunctionName(62))
        names.Add(GPNameFactory.CreateFunctionName(63))
        names.Add(GPNameFactory.CreateFunctionName(64))
        names.Add(GPNameFactory.CreateFunctionName(65))
        names.Add(GPNameFactory.CreateFunctionName(66))
        names.Add(GPNameFactory.CreateFunctionName(67))
        names.Add(GPNameFactory.CreateFunctionName(68))
        names.Add(GPNameFactory.CreateFunctionName(69))
        names.Add(GPNameFactory.CreateFunctionName(70))
        names.Add(GPNameFactory.CreateFunctionName(71))
        names.Add(GPNameFactory.CreateFunctionName(72))
        names.Add(GPNameFactory.CreateFunctionName(73))
        names.Add(GPNameFactory.CreateFunctionName(74))
        names.Add(GPNameFactory.CreateFunctionName(75))
        names.Add(GPNameFactory.CreateFunctionName(76))
        names.Add(GPNameFactory.CreateFunctionName(77))
        names.Add(GPNameFactory.CreateFunctionName(78))
        names.Add(GPNameFactory.CreateFunctionName(79))
        names.Add(GPNameFactory.CreateFunctionName(80))
        names.Add(GPNameFactory.CreateFunctionName(81))
        names.Add(GPNameFactory.CreateFunctionName(82))
        names.Add(GPNameFactory.CreateFunctionName(83))
        names.Add(GPNameFactory.CreateFunctionName(84))
        names.Add(GPNameFactory.CreateFunctionName(85))
        names.Add(GPNameFactory.CreateFunctionName(86))
        names.Add(GPNameFactory.CreateFunctionName(87))
        names.Add(GPNameFactory.CreateFunctionName(88))
        names.Add(GPNameFactory.CreateFunctionName(89))
        names.Add(GPNameFactory.CreateFunctionName(90))
        names.Add(GPNameFactory.CreateFunctionName(91))
        names.Add(GPNameFactory.CreateFunctionName(92))
        names.Add(GPNameFactory.CreateFunctionName(93))
        names.Add(GPNameFactory.CreateFunctionName(94))
        names.Add(GPNameFactory.CreateFunctionName(95))
        names.Add(GPNameFactory.CreateFunctionName(96))
        names.Add(GPNameFactory.CreateFunctionName(97))
        names.Add(GPNameFactory.CreateFunctionName(98))
        names.Add(GPNameFactory.CreateFunctionName(99))
        names.Add(GPNameFactory.CreateFunctionName(100))
        names.Add(GPNameFactory.CreateFunctionName(101))
        names.Add(GPNameFactory.CreateFunctionName(102))
        names.Add(GPNameFactory.CreateFunctionName(103))
        names.Add(GPNameFactory.CreateFunctionName(104))
        names.Add(GPNameFactory.CreateFunctionName(105))
        names.Add(GPNameFactory.CreateFunctionName(106))
        names.Add(GPNameFactory.CreateFunctionName(107))
        names.Add(GPNameFactory.CreateFunctionName(108))
        names.Add(GPNameFactory.CreateFunctionName(109))
        names.Add(GPNameFactory.CreateFunctionName(110))
        names.Add(GPNameFactory.CreateFunctionName(111))
        names.Add(GPNameFactory.CreateFunctionName(112))
        names.Add(GPNameFactory.CreateFunctionName(113))
        names.Add(GPNameFactory.CreateFunctionName(114))
        names.Add(GPNameFactory.CreateFunctionName(115))
        names.Add(GPNameFactory.CreateFunctionName(116))
        names.Add(GPNameFactory.CreateFunctionName(117))
        names.Add(GPNameFactory.CreateFunctionName(118))
        names.Add(GPNameFactory.CreateFunctionName(119))
        names.Add(GPNameFactory.CreateFunctionName(120))
        names.Add(GPNameFactory.CreateFunctionName(121))
        names.Add(GPNameFactory.CreateFunctionName(122))
        names.Add(GPNameFactory.CreateFunctionName(123))
        names.Add(GPNameFactory.CreateFunctionName(124))
        names.Add(GPNameFactory.CreateFunctionName(125))
        names.Add(GPNameFactory.CreateFunctionName(126))
        names.Add(GPNameFactory.CreateFunctionName(127))
        names.Add(GPNameFactory.CreateFunctionName(128))
        names.Add(GPNameFactory.CreateFunctionName(129))
        names.Add(GPNameFactory.CreateFunctionName(130))
        names.Add(GPNameFactory.CreateFunctionName(131))
        names.Add(GPNameFactory.CreateFunctionName(132))
        names.Add(GPNameFactory.CreateFunctionName(133))
        names.Add(GPNameFactory.CreateFunctionName(134))
        names.Add(GPNameFactory.CreateFunctionName(135))
        names.Add(GPNameFactory.CreateFunctionName(136))
        ' Indices 137 and 138 are never added, so this entry jumps from 136 to 139. It must stay
        ' paired with "ConnectUnstructuredPoints" in GetFunctionName.
        names.Add(GPNameFactory.CreateFunctionName(139))
        names.Add(GPNameFactory.CreateFunctionName(140))
        names.Add(GPNameFactory.CreateFunctionName(141))
        names.Add(GPNameFactory.CreateFunctionName(142))
        names.Add(GPNameFactory.CreateFunctionName(143))
        names.Add(GPNameFactory.CreateFunctionName(144))
        ' This is the highest index in use. A new tool needs a fresh index added both here and in
        ' GetFunctionName, plus a matching Case in GetFunction that creates it.
        names.Add(GPNameFactory.CreateFunctionName(145))
        ' DirectCast succeeds because the object was created as EnumGPNameClass, which implements
        ' both IArray and IEnumGPName. Only the interface the caller sees changes; the entries
        ' stay the same.
        Return DirectCast(names, IEnumGPName)
    End Function
End Class
End Namespace
