Imports ESRI.ArcGIS.Geodatabase

Namespace App.GraphicElements
''' <summary>
''' Marks the features of a feature class whose value in one field repeats.
''' </summary>
Module DuplicateChecker

    ''' <summary>
    ''' Writes, into the Integer field sMarkField of pFC (added when it is not there), 1 for each
    ''' marked feature and 0 for the others. With bOnlyIndividual each value's first feature stays
    ''' unmarked and only the ones that repeat it are marked; otherwise every feature whose value
    ''' occurs more than once is marked. Returns False when the field to search is not there or the
    ''' work fails.
    ''' </summary>
    Public Function MarkDuplicates(ByVal pFC As IFeatureClass, ByVal sFieldName As String, ByVal bOnlyIndividual As Boolean, ByVal sMarkField As String) As Boolean
        Try
            Dim iField As Integer = pFC.FindField(sFieldName)
            If iField = -1 Then Return False

            Dim iMark As Integer = pFC.FindField(sMarkField)
            If iMark = -1 Then
                Dim pField As IFieldEdit = New Field
                pField.Name = sMarkField
                pField.Type = esriFieldType.esriFieldTypeInteger
                pFC.AddField(pField)
                iMark = pFC.FindField(sMarkField)
            End If

            ' First pass: how often each value occurs (a missing value counts as one value).
            Dim counts As New Dictionary(Of Object, Integer)
            Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False)
            Dim pFeature As IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                Dim key As Object = If(pFeature.Value(iField), DBNull.Value)
                counts(key) = If(counts.ContainsKey(key), counts(key), 0) + 1
                pFeature = pCursor.NextFeature
            Loop

            ' Second pass: the marks.
            Dim seen As New HashSet(Of Object)
            pCursor = pFC.Update(Nothing, False)
            pFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                Dim key As Object = If(pFeature.Value(iField), DBNull.Value)
                Dim bMark As Boolean
                If bOnlyIndividual Then
                    bMark = Not seen.Add(key)
                Else
                    bMark = counts(key) > 1
                End If
                pFeature.Value(iMark) = If(bMark, 1, 0)
                pCursor.UpdateFeature(pFeature)
                pFeature = pCursor.NextFeature
            Loop
            pCursor.Flush()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
End Namespace
