Namespace SelleNex
''' <summary>
''' The TIN runs' constants (runTIN). Captions are plain descriptions of what they name. The mode
''' words are passed to the builds, and STR_ARCSOUTFLAG is one of the edge options that wEdges reads.
''' </summary>
Partial Public Module ETModules

#Region "TIN runs"
    ''' <summary>Returned by a TIN run after its error dialog; not negative, unlike the success codes.</summary>
    Public Const RET_ERR_SPECIFYERR As Integer = 1000100
    Public Const STR_POINT As String = "Point"
    Public Const STR_ARC As String = "Arc"
    Public Const STR_EDGE As String = "Edge"
    Public Const STR_NODE As String = "Node"
    Public Const STR_HOLES As String = "Holes"
    Public Const STR_HOLEZTS As String = "Hole TINs"
    Public Const STR_ARCSOUTFLAG As String = "All"
    Public Const STR_TIN As String = "TIN"
    Public Const STR_CREATETIN As String = "Create TIN"
    Public Const STR_MODIFYTIN As String = "Modify TIN"
    Public Const STR_MODIFYZTIN As String = "Modify PolygonZ TIN"
    Public Const STR_UPDATETINAVS As String = "Update TIN heights"
    Public Const STR_CREATEESRITINERR As String = "Create TIN: error"
    Public Const STR_ESRITINTITLE As String = "PolygonZ TIN to TIN"
    Public Const STR_ZTINESRITIN As String = "PolygonZ TIN to TIN: error"
    Public Const STR_TINPOLYZTINZFILE As String = "Create PolygonZ TIN"
    Public Const STR_POLYZTINTITLE As String = "PolygonZ TIN"
    Public Const STR_POLYTINARCSTITLE As String = "PolygonZ TIN edges"
    Public Const STR_CONCAVETITLE As String = "Concave hull"
    Public Const STR_CLUSTERTITLE As String = "Cluster polygons"
    Public Const STR_THIETITLE As String = "Thiessen polygons"
    Public Const STR_AGGREGATEPOLY As String = "Aggregate polygons"
    Public Const STR_CENTERLINES As String = "Centre lines"
    Public Const STR_BUILDPOLYSFROMPTS As String = "Build polygons"
    Public Const STR_CLEAN_POLYGON_GAPS As String = "Clean polygon gaps"
    Public Const STR_TINEDGETITLE As String = "TIN edges"
    Public Const STR_TINNODESFEATSTITLE As String = "TIN nodes"
    Public Const STR_TINPEAKSINKSTITLE As String = "TIN peaks and sinks"
    Public Const STR_XYZTOFC As String = "Points to features"
#End Region

End Module
End Namespace
