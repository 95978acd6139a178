Imports ESRI.ArcGIS.Geodatabase

Namespace App.GraphicElements
Partial Module ElementTools

    ''' <summary>
    ''' Reports an error of the graphics helpers: the message goes to the plug-in's log under the
    ''' routine's name (sInfos), and into a message box only when bShowMsgBox is set. Returns True
    ''' once the error has been logged.
    ''' </summary>
    Public Function ETErrorHandler(ByVal sErrorMsg As String, ByVal sInfos As String, ByVal bShowMsgBox As Boolean) As Boolean
        Dim bAppendLF As Boolean = False
        Dim bLogged As Boolean = BriveLia.tCommon.ET_WriteLogEntry(sErrorMsg, sInfos, bAppendLF)
        If bShowMsgBox Then DialogHelper.ShowMessage(sErrorMsg, sInfos, False)
        Return bLogged
    End Function

    ''' <summary>
    ''' True when the feature class's shapes carry Z values (its shape field's geometry definition
    ''' has Z).
    ''' </summary>
    Public Function fl_Is3D(ByVal pFtrClass As IFeatureClass) As Boolean
        Dim pField As IField = pFtrClass.Fields.Field(pFtrClass.FindField(pFtrClass.ShapeFieldName))
        Return pField.GeometryDef IsNot Nothing AndAlso pField.GeometryDef.HasZ
    End Function

End Module
End Namespace
