Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports SelleNex

Namespace App.GraphicElements
''' <summary>
''' The toolbox names of the geoprocessing tools, by the index the factory and the tools use. The
''' name of each is the one LORBEVANFactory.GetFunction creates the tool by.
''' </summary>
Module GPNameFactory

    ''' <summary>
    ''' Returns the function-name object for a tool index (its factory is a LORBEVANFactory), or
    ''' Nothing for an index that names no tool.
    ''' </summary>
    Public Function CreateFunctionName(ByVal index As Integer) As Object
        Dim pName As IGPName = New GPFunctionNameClass
        Select Case index
            Case 84
                pName.Name = "ExportToGoogleEarth"
                pName.DisplayName = "cmdExportToGoogleEarth_label"
            Case 145
                pName.Name = "FieldMarkDuplicates"
                pName.DisplayName = StringTable.GetString(62294)
            Case Else
                Return Nothing
        End Select
        pName.Factory = New LORBEVANFactory
        Return pName
    End Function

    Public Function GetToolboxName(ByVal index As Integer) As Object
        Return CreateFunctionName(index)
    End Function

    Public Function CreateFullName(ByVal index As Integer) As Object
        Return CreateFunctionName(index)
    End Function

End Module
End Namespace
