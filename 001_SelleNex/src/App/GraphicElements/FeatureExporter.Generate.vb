Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile

Namespace App.GraphicElements
''' <summary>
''' Creates feature classes from text files.
''' </summary>
Partial Module FeatureExporter

    ''' <summary>
    ''' Creates the shapefile pClassPath from the delimited text file pTextFile and returns it, or
    ''' Nothing when the type is none of the generate wizard's, the file has no data line, the class
    ''' already exists or the host refuses it. The first non-blank line is the header; every further
    ''' non-blank line is split at the separator that pDelimiter names (the tokens of
    ''' GenerateWizard's delimiter guess). Its first two columns are X and Y, the third Z for the 3D
    ''' types. A point type makes one feature a line. Line, polygon and multipoint types take each
    ''' line as a vertex: a run of lines whose other columns are equal makes one feature, closed when
    ''' pClose is set. With pField, the fields of pOption (name to type, length and scale joined by
    ''' the 66437 separator, in the header's column order) take the columns' values.
    ''' </summary>
    Public Function FC_CreateTextToFeatureClass(ByVal pTextFile As String, ByVal pClassPath As String, ByVal pType As String, ByVal pClose As Boolean, ByVal pField As Boolean, ByVal pOption As Dictionary(Of String, String), ByVal pDelimiter As String, ByVal pSpatialReference As ISpatialReference) As IFeatureClass
        Dim pCursor As IFeatureCursor = Nothing
        Try
            Dim hasZ As Boolean
            Dim geomType As esriGeometryType = TextGeometryType(pType, hasZ)
            If geomType = esriGeometryType.esriGeometryNull OrElse Not File.Exists(pTextFile) Then Return Nothing

            Dim sep As String
            If pDelimiter = StringTable.LookupString(144104) Then
                sep = StringTable.LookupString(66437)
            ElseIf pDelimiter = StringTable.LookupString(144115) Then
                sep = StringTable.LookupString(67101)
            Else
                sep = StringTable.LookupString(119758)
            End If
            Dim lines As New List(Of String)
            For Each line As String In File.ReadAllLines(pTextFile)
                If Len(Trim(line)) > 0 Then lines.Add(line)
            Next
            If lines.Count < 2 Then Return Nothing

            '--------------------------------------------
            ' The new class: its fields, then the class itself
            '--------------------------------------------
            Dim pWorkspace As IFeatureWorkspace = CType(New ShapefileWorkspaceFactory().OpenFromFile(Path.GetDirectoryName(pClassPath), 0), IFeatureWorkspace)
            Dim pName As String = Path.GetFileNameWithoutExtension(pClassPath)
            If CType(pWorkspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, pName) Then Return Nothing

            Dim pGeometryDef As IGeometryDefEdit = New GeometryDef
            pGeometryDef.GeometryType = geomType
            pGeometryDef.SpatialReference = If(pSpatialReference, New UnknownCoordinateSystemClass)
            pGeometryDef.HasM = False
            pGeometryDef.HasZ = hasZ

            Dim pFields As IFieldsEdit = New Fields
            Dim pFieldEdit As IFieldEdit = New Field
            pFieldEdit.Name = StringTable.LookupString(66492)
            pFieldEdit.Type = esriFieldType.esriFieldTypeOID
            pFields.AddField(pFieldEdit)
            pFieldEdit = New Field
            pFieldEdit.Name = "SHAPE"
            pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry
            pFieldEdit.GeometryDef = pGeometryDef
            pFields.AddField(pFieldEdit)
            ' One entry a column; Nothing where the column gets no field.
            Dim columnFields As New List(Of IField)
            If pField AndAlso pOption IsNot Nothing Then
                For Each pKey As String In pOption.Keys
                    Dim pFormat() As String = Split(pOption(pKey), StringTable.LookupString(66437))
                    pFieldEdit = New Field
                    pFieldEdit.Name = pKey
                    pFieldEdit.Type = TextFieldType(pFormat(0))
                    pFieldEdit.Length = If(IsNumeric(pFormat(1)), CInt(pFormat(1)), 0)
                    If pFieldEdit.Type <> esriFieldType.esriFieldTypeString Then pFieldEdit.Precision = pFieldEdit.Length
                    If pFieldEdit.Type = esriFieldType.esriFieldTypeDouble OrElse pFieldEdit.Type = esriFieldType.esriFieldTypeSingle Then
                        pFieldEdit.Scale = If(pFormat.Length > 2 AndAlso IsNumeric(pFormat(2)), CInt(pFormat(2)), 0)
                    End If
                    pFields.AddField(pFieldEdit)
                    columnFields.Add(pFieldEdit)
                Next
            End If

            Dim pFC As IFeatureClass = pWorkspace.CreateFeatureClass(pName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")
            If pFC Is Nothing Then Return Nothing

            '--------------------------------------------
            ' One feature a line, or a run of lines a feature
            '--------------------------------------------
            Dim nCoords As Integer = If(hasZ, 3, 2)
            ' The columns' fields are the class's last ones (their names may be cut for the table).
            Dim pFirst As Integer = pFC.Fields.FieldCount - columnFields.Count
            pCursor = pFC.Insert(True)
            Dim pBuffer As IFeatureBuffer = pFC.CreateFeatureBuffer
            Dim pPoints As IPointCollection = Nothing
            Dim pRunKey As String = Nothing
            Dim pRunValues() As String = Nothing
            For i As Integer = 1 To lines.Count
                Dim pValues() As String = Nothing
                Dim pPoint As IPoint = Nothing
                If i < lines.Count Then
                    pValues = Split(lines(i), sep)
                    pPoint = TextPoint(pValues, hasZ)
                    If pPoint Is Nothing Then Continue For
                End If
                Dim pKey As String = If(pValues Is Nothing, Nothing, String.Join(sep, pValues.Skip(nCoords)))
                If geomType = esriGeometryType.esriGeometryPoint Then
                    If pPoint IsNot Nothing Then InsertTextFeature(pCursor, pBuffer, pFirst, pPoint, pValues, columnFields)
                    Continue For
                End If
                ' A run ends at the last line or where the other columns change.
                If pPoints IsNot Nothing AndAlso (pPoint Is Nothing OrElse pKey <> pRunKey) Then
                    If pClose AndAlso pPoints.PointCount > 2 Then pPoints.AddPoint(pPoints.Point(0))
                    InsertTextFeature(pCursor, pBuffer, pFirst, CType(pPoints, IGeometry), pRunValues, columnFields)
                    pPoints = Nothing
                End If
                If pPoint Is Nothing Then Exit For
                If pPoints Is Nothing Then
                    If geomType = esriGeometryType.esriGeometryPolyline Then
                        pPoints = New Polyline
                    ElseIf geomType = esriGeometryType.esriGeometryPolygon Then
                        pPoints = New Polygon
                    Else
                        pPoints = New Multipoint
                    End If
                    CType(pPoints, IZAware).ZAware = hasZ
                    pRunKey = pKey
                    pRunValues = pValues
                End If
                pPoints.AddPoint(pPoint)
            Next
            pCursor.Flush()
            Return pFC
        Catch
            Return Nothing
        Finally
            If pCursor IsNot Nothing Then ArcMapHelper.ReleaseObject(pCursor)
        End Try
    End Function

    ''' <summary>
    ''' The geometry type of one of the generate wizard's type texts, and whether it has Z: the first
    ''' three as the import wizard reads them, the 3D and multipoint ones as the generate wizard names
    ''' its items. esriGeometryNull for any other.
    ''' </summary>
    Private Function TextGeometryType(ByVal pType As String, ByRef hasZ As Boolean) As esriGeometryType
        hasZ = pType = StringTable.LookupString(142529) OrElse pType = StringTable.LookupString(125828) OrElse pType = StringTable.LookupString(142431) OrElse pType = StringTable.LookupString(142503)
        Select Case pType
            Case StringTable.LookupString(16461), StringTable.LookupString(142529)
                Return esriGeometryType.esriGeometryPoint
            Case StringTable.LookupString(9340), StringTable.LookupString(125828)
                Return esriGeometryType.esriGeometryPolyline
            Case StringTable.LookupString(9173), StringTable.LookupString(142431)
                Return esriGeometryType.esriGeometryPolygon
            Case StringTable.LookupString(142469), StringTable.LookupString(142503)
                Return esriGeometryType.esriGeometryMultipoint
        End Select
        Return esriGeometryType.esriGeometryNull
    End Function

    ''' <summary>
    ''' The field type of one of the field grid's type texts: the wizard guesses 68415 for decimals,
    ''' 68428 for long and 68437 for short whole numbers, 68402 for text; 70659 keeps decimals too.
    ''' </summary>
    Private Function TextFieldType(ByVal pType As String) As esriFieldType
        Select Case pType
            Case StringTable.LookupString(68415)
                Return esriFieldType.esriFieldTypeDouble
            Case StringTable.LookupString(70659)
                Return esriFieldType.esriFieldTypeSingle
            Case StringTable.LookupString(68428)
                Return esriFieldType.esriFieldTypeInteger
            Case StringTable.LookupString(68437)
                Return esriFieldType.esriFieldTypeSmallInteger
        End Select
        Return esriFieldType.esriFieldTypeString
    End Function

    ''' <summary>
    ''' The point of a line's first columns, or Nothing when they are not numbers (in the current
    ''' culture, as the wizard's type guess reads them).
    ''' </summary>
    Private Function TextPoint(ByVal pValues() As String, ByVal hasZ As Boolean) As IPoint
        Dim x, y, z As Double
        If pValues.Length < If(hasZ, 3, 2) Then Return Nothing
        If Not Double.TryParse(pValues(0), x) OrElse Not Double.TryParse(pValues(1), y) Then Return Nothing
        If hasZ AndAlso Not Double.TryParse(pValues(2), z) Then Return Nothing
        Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
        pPoint.PutCoords(x, y)
        If hasZ Then
            CType(pPoint, IZAware).ZAware = True
            pPoint.Z = z
        End If
        Return pPoint
    End Function

    ''' <summary>
    ''' Inserts one feature with its shape and its columns' values. A value that does not fit its
    ''' field's type is left empty; text is cut to the field's length.
    ''' </summary>
    Private Sub InsertTextFeature(ByVal pCursor As IFeatureCursor, ByVal pBuffer As IFeatureBuffer, ByVal pFirst As Integer, ByVal pShape As IGeometry, ByVal pValues() As String, ByVal columnFields As List(Of IField))
        pBuffer.Shape = pShape
        For i As Integer = 0 To columnFields.Count - 1
            Dim pIndex As Integer = pFirst + i
            Dim pValue As String = If(i < pValues.Length, Trim(pValues(i)), String.Empty)
            If columnFields(i).Type = esriFieldType.esriFieldTypeString Then
                pBuffer.Value(pIndex) = If(columnFields(i).Length > 0, Left(pValue, columnFields(i).Length), pValue)
            ElseIf IsNumeric(pValue) Then
                pBuffer.Value(pIndex) = CDbl(pValue)
            Else
                pBuffer.Value(pIndex) = DBNull.Value
            End If
        Next
        pCursor.InsertFeature(pBuffer)
    End Sub

End Module
End Namespace
