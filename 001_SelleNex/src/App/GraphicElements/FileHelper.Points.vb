Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
Partial Module FileHelper

    ''' <summary>
    ''' The file's name without its folder and extension.
    ''' </summary>
    Public Function GetFileNameBase(ByVal sFileName As String) As String
        Return IO.Path.GetFileNameWithoutExtension(sFileName)
    End Function

    ''' <summary>
    ''' A free file name beside sFileName: sBase followed by the first number that names no file
    ''' there yet, with sFileName's extension.
    ''' </summary>
    Public Function AddToFileNameBase(ByVal sBase As String, ByVal sFileName As String) As String
        Dim sFolder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(sFileName))
        Dim sExt As String = IO.Path.GetExtension(sFileName)
        Dim iNumber As Integer = 1
        Do While IO.File.Exists(IO.Path.Combine(sFolder, sBase & iNumber & sExt))
            iNumber += 1
        Loop
        Return IO.Path.Combine(sFolder, sBase & iNumber & sExt)
    End Function

    ''' <summary>
    ''' Creates the feature class at sPath (a shapefile in its folder), replacing one of that name,
    ''' with a shape field of the type sShapeType names (a polyline unless it names a point,
    ''' multipoint or polygon) in the spatial reference, with Z and M as asked. Nothing when it
    ''' cannot be created.
    ''' </summary>
    Public Function NewShapeFeatureClass(ByVal sPath As String, ByVal sShapeFieldName As String, ByVal sShapeType As String, ByVal oSpatRef As ISpatialReference, ByVal sConfigKeyword As String, ByVal bHasZ As Boolean, ByVal bHasM As Boolean) As IFeatureClass
        Dim eType As esriGeometryType = esriGeometryType.esriGeometryPolyline
        If sShapeType = StringTable.GetString(16461) Then
            eType = esriGeometryType.esriGeometryPoint
        ElseIf sShapeType = StringTable.GetString(54210) Then
            eType = esriGeometryType.esriGeometryMultipoint
        ElseIf sShapeType = StringTable.GetString(9173) Then
            eType = esriGeometryType.esriGeometryPolygon
        End If
        Return NewFeatureClass(sPath, sShapeFieldName, eType, oSpatRef, sConfigKeyword, bHasZ, bHasM, New Fields)
    End Function

    ''' <summary>
    ''' Adds the field to the class unless it has one of that name: a short or a long integer, a
    ''' double (as the type names of the point tools' fields say) or else a text, of iLength digits
    ''' or characters and iScale decimals. True when the class has the field.
    ''' </summary>
    Public Function VerifyOrCreateFields(ByVal pFC As IFeatureClass, ByVal sName As String, ByVal sType As String, ByVal iLength As Integer, ByVal iScale As Integer, ByVal sAlias As String, ByVal iDefault As Integer) As Boolean
        If pFC.FindField(sName) >= 0 Then Return True
        Dim oField As IFieldEdit = New FieldClass
        oField.Name = sName
        If sType = StringTable.GetString(64573) Then
            oField.Type = esriFieldType.esriFieldTypeSmallInteger
        ElseIf sType = StringTable.GetString(64599) Then
            oField.Type = esriFieldType.esriFieldTypeInteger
        ElseIf sType = StringTable.GetString(7863) Then
            oField.Type = esriFieldType.esriFieldTypeDouble
        Else
            oField.Type = esriFieldType.esriFieldTypeString
            oField.Length = iLength
        End If
        If oField.Type <> esriFieldType.esriFieldTypeString Then
            oField.Precision = iLength
            oField.Scale = iScale
            oField.DefaultValue = iDefault
        End If
        If sAlias <> "" Then oField.AliasName = sAlias
        pFC.AddField(oField)
        Return pFC.FindField(sName) >= 0
    End Function

    ''' <summary>
    ''' Copies the class, its fields (renamed as dicFieldMap says) and its rows to a new class at
    ''' sPath. Nothing when it cannot be created.
    ''' </summary>
    Public Function CopyFeatureClass(ByVal pFC As IFeatureClass, ByVal sPath As String, ByVal sConfigKeyword As String, ByVal oSpatRef As ISpatialReference, ByVal dicFieldMap As Dictionary(Of String, String), ByVal bHasZ As Boolean, ByVal bHasM As Boolean) As IFeatureClass
        Dim oFields As IFieldsEdit = New Fields
        Dim asNames As New List(Of String)
        For i = 0 To pFC.Fields.FieldCount - 1
            Dim oField As IField = pFC.Fields.Field(i)
            If oField.Type = esriFieldType.esriFieldTypeOID OrElse oField.Type = esriFieldType.esriFieldTypeGeometry Then Continue For
            Dim oCopy As IFieldEdit = New FieldClass
            oCopy.Name = If(dicFieldMap.ContainsKey(oField.Name), dicFieldMap(oField.Name), oField.Name)
            oCopy.Type = oField.Type
            oCopy.Length = oField.Length
            oCopy.Precision = oField.Precision
            oCopy.Scale = oField.Scale
            oFields.AddField(oCopy)
            asNames.Add(oField.Name)
        Next
        Dim oOutFC As IFeatureClass = NewFeatureClass(sPath, pFC.ShapeFieldName, pFC.ShapeType, oSpatRef, sConfigKeyword, bHasZ, bHasM, oFields)
        If oOutFC Is Nothing Then Return Nothing
        Dim oInCursor As IFeatureCursor = pFC.Search(Nothing, False)
        Dim oInsertCursor As IFeatureCursor = oOutFC.Insert(True)
        Dim oBuffer As IFeatureBuffer = oOutFC.CreateFeatureBuffer
        Dim oFeature As IFeature = oInCursor.NextFeature
        Do While oFeature IsNot Nothing
            oBuffer.Shape = oFeature.ShapeCopy
            For Each sName In asNames
                oBuffer.Value(oOutFC.FindField(If(dicFieldMap.ContainsKey(sName), dicFieldMap(sName), sName))) = oFeature.Value(pFC.FindField(sName))
            Next
            oInsertCursor.InsertFeature(oBuffer)
            oFeature = oInCursor.NextFeature
        Loop
        oInsertCursor.Flush()
        ArcMapHelper.ReleaseObject(oInsertCursor)
        ArcMapHelper.ReleaseObject(oInCursor)
        Return oOutFC
    End Function

    ''' <summary>
    ''' Deletes the feature class with its files.
    ''' </summary>
    Public Sub DeleteFeatureClass(ByVal pFC As IFeatureClass)
        CType(pFC, IDataset).Delete()
    End Sub

    ''' <summary>
    ''' Creates a class at sPath (a shapefile in its folder) with the given fields after the object
    ''' ID and the shape field, replacing one of that name. Nothing when it cannot be created.
    ''' </summary>
    Private Function NewFeatureClass(ByVal sPath As String, ByVal sShapeFieldName As String, ByVal eType As esriGeometryType, ByVal oSpatRef As ISpatialReference, ByVal sConfigKeyword As String, ByVal bHasZ As Boolean, ByVal bHasM As Boolean, ByVal oOtherFields As IFields) As IFeatureClass
        Try
            Dim sName As String = IO.Path.GetFileNameWithoutExtension(sPath)
            Dim oWorkspace As IWorkspace = New ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(IO.Path.GetFullPath(sPath)), 0)
            If CType(oWorkspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, sName) Then
                DeleteFeatureClass(CType(oWorkspace, IFeatureWorkspace).OpenFeatureClass(sName))
            End If
            Dim oFields As IFieldsEdit = New Fields
            Dim oOID As IFieldEdit = New FieldClass
            oOID.Name = "FID"
            oOID.Type = esriFieldType.esriFieldTypeOID
            oFields.AddField(oOID)
            Dim oGeomDef As IGeometryDefEdit = New GeometryDef
            oGeomDef.GeometryType = eType
            oGeomDef.HasZ = bHasZ
            oGeomDef.HasM = bHasM
            oGeomDef.SpatialReference = oSpatRef
            Dim oShape As IFieldEdit = New FieldClass
            oShape.Name = sShapeFieldName
            oShape.Type = esriFieldType.esriFieldTypeGeometry
            oShape.GeometryDef = oGeomDef
            oFields.AddField(oShape)
            For i = 0 To oOtherFields.FieldCount - 1
                oFields.AddField(oOtherFields.Field(i))
            Next
            Return CType(oWorkspace, IFeatureWorkspace).CreateFeatureClass(sName, oFields, Nothing, Nothing, esriFeatureType.esriFTSimple, sShapeFieldName, sConfigKeyword)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
End Namespace
