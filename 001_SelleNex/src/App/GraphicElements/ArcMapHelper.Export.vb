Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
''' <summary>
''' Helpers of the Google Earth export: spatial references, the Z test of a layer, the tool's
''' product check and messages.
''' </summary>
Partial Module ArcMapHelper

    ''' <summary>
    ''' True when data in the one reference needs no geographic transformation to the other. The
    ''' host here knows geographic systems only, so that is the same system; an unknown reference
    ''' matches none.
    ''' </summary>
    Public Function ProjectionsEqual(ByVal source As ISpatialReference2, ByVal target As ISpatialReference2) As Boolean
        If TypeOf source Is IUnknownCoordinateSystem OrElse TypeOf target Is IUnknownCoordinateSystem Then Return False
        Return source.FactoryCode = target.FactoryCode
    End Function

    ''' <summary>
    ''' The geographic transformation between two references and its direction. The host here knows
    ''' only WGS84, so there is no transformation to give: Nothing, forward.
    ''' </summary>
    Public Function ProjectionParameters(ByVal source As ISpatialReference2, ByVal target As ISpatialReference2, ByRef direction As Integer) As Object
        direction = 0
        Return Nothing
    End Function

    ''' <summary>
    ''' True when the feature class's shape field holds Z values.
    ''' </summary>
    Public Function HasZAttribute(ByVal pFC As IFeatureClass) As Boolean
        Return pFC.Fields.Field(pFC.FindField(pFC.ShapeFieldName)).GeometryDef.HasZ
    End Function

    ''' <summary>
    ''' The export tools show a progress dialog and message boxes, so they run in the foreground.
    ''' </summary>
    Public Function CanRunInBackground() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Reads the stored licence into CheckValues.Values before a tool reads them, as
    ''' PrepareStandard does.
    ''' </summary>
    Public Sub CheckProduct()
        PrepareStandard()
    End Sub

    ''' <summary>
    ''' Where an error message comes from: a new line and the calling routine.
    ''' </summary>
    Public Function getDebugString() As String
        Return GetNewLine() & New StackTrace(1).GetFrame(0).GetMethod().Name
    End Function

    ''' <summary>
    ''' Shows a message without a title.
    ''' </summary>
    Public Function ShowMessage(ByVal message As String) As Boolean
        Return DialogHelper.ShowMessage(message, String.Empty, True)
    End Function

End Module
End Namespace
