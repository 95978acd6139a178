' This geoprocessing tool takes a feature layer, one field of that layer and a dropdown choice,
' and hands the layer's feature class to DuplicateChecker.MarkDuplicates to mark duplicate values
' of that field. ParameterInfo defines four parameters: input layer, field, choice and a derived
' output layer. Validate checks user values against those definitions, then clones the input's
' description and adds an integer field to the clone so that the derived output shows it. Execute
' reads the same four positions, unpacks any variables, runs a license check and then calls
' MarkDuplicates. Both methods reuse m_pInputParam and m_paramvalues as shared state.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports App.GraphicElements


Namespace SelleNex


Public Class LORBEVANFieldMarkDuplicates
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction

    ''' <summary>
    ''' Scratch holder for the unpacked value of whichever parameter is being handled; each step in
    ''' Validate and Execute overwrites it, so its value between steps means nothing.
    ''' </summary>
    Dim m_pInputParam As IGPValue
    ''' <summary>
    ''' Validate fills this from ParameterInfo on its first call and uses it as the definitions for
    ''' InternalValidate; Execute overwrites it with the runtime values, so any later Validate
    ''' compares against those instead.
    ''' </summary>
    Dim m_paramvalues As IArray
    ''' <summary>
    ''' One utilities instance serves all unpacking, decoding, existence checks and packing in this
    ''' class.
    ''' </summary>
    Dim m_gpUtilities3 As GPUtilities = New GPUtilitiesClass()


    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return StringTable.GetString(62294)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(GPNameFactory.CreateFullName(145), IName)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1560
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The application folder and the table string are joined directly, with no separator
            ' inserted between them.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(171730)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(212083)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(7630)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the tool on the framework's default dialog.
            Return Nothing
        End Get
    End Property


    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No parameter gets a custom renderer.
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Reports licensed unconditionally; the real license test is the arithmetic check inside
        ' Execute.
        Return True
    End Function

    ''' <summary>
    ''' The order of this array fixes the positions 0 to 3 that Validate and Execute read by index,
    ''' so reordering parameters breaks both methods.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim pDomain2 As IGPCodedValueDomain

            Dim outputClass As New UIDClass
            Try

                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass()

                'param 0
                Dim inputfc As IGPParameterEdit2 = New GPParameterClass()
                Dim inputfcType As IGPDataType = New GPFeatureLayerTypeClass()

                inputfc.DataType = inputfcType
                inputfc.Value = New GPFeatureLayer()
                inputfc.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputfc.DisplayName = StringTable.GetString(198539)
                ' Parameters 1 and 2 name this same string as their dependency, so the input
                ' layer's Name and those dependencies must use the same table entry.
                inputfc.Name = StringTable.GetString(198566)
                inputfc.Enabled = True
                inputfc.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(inputfc)

                'param 1
                Dim param1 As IGPParameterEdit2 = New GPParameterClass
                param1.DataType = New FieldTypeClass
                Dim pFieldDomain As IGPFieldDomain = New GPFieldDomainClass
                ' Only fields of the listed types appear in the picker; geometry, object ID and
                ' other types are excluded.
                pFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeString)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeDate)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeBlob)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeXML)
                param1.Domain = pFieldDomain

                param1.Value = New ESRI.ArcGIS.Geodatabase.Field
                param1.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param1.DisplayName = StringTable.GetString(212140)
                param1.Enabled = True
                param1.AddDependency(StringTable.GetString(198566))
                param1.Name = StringTable.GetString(212163)
                param1.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' outputClass is a fresh UIDClass with no value assigned.
                param1.ControlCLSID = outputClass
                parameterArray.Add(param1)

                'param 2
                Dim param2 As IGPParameterEdit2 = New GPParameterClass
                param2.DataType = New GPStringTypeClass
                param2.Value = New GPString
                param2.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param2.DisplayName = StringTable.GetString(212180)
                param2.Enabled = True
                param2.Name = StringTable.GetString(212203)
                param2.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                param2.AddDependency(StringTable.GetString(198566))

                'build the domain of the dropdown box
                pDomain2 = New GPCodedValueDomainClass
                pDomain2.AddStringCode(StringTable.GetString(212226), StringTable.GetString(212226))
                pDomain2.AddStringCode(StringTable.GetString(148610), StringTable.GetString(148610))
                ' Each code's value equals its name, and the empty code allows a blank choice,
                ' which Execute treats the same as any choice other than the first code.
                pDomain2.AddStringCode("", "")

                param2.Domain = pDomain2

                parameterArray.Add(param2)

                'param 3
                Dim param3 As IGPParameterEdit2 = New GPParameterClass
                param3.DataType = New GPFeatureLayerTypeClass()
                param3.Value = New GPFeatureLayer()
                param3.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                param3.DisplayName = StringTable.GetString(198593)
                param3.Enabled = True
                param3.Name = StringTable.GetString(198634)
                ' A derived parameter is not entered by the user; Validate packs the modified
                ' clone into it.
                param3.ParameterType = esriGPParameterType.esriGPParameterTypeDerived
                parameterArray.Add(param3)

                Return parameterArray
            Catch ex As Exception
                ' On any exception the property returns Nothing, and Validate's use of that result
                ' then throws and ends in its Catch.
                Return Nothing
            End Try

        End Get

    End Property


    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim j As Integer
        Dim pTable As IDETable
        Dim pTempValue As IGPValue

        Dim pGPMessages As IGPMessages = New GPMessagesClass
        Dim pFields As IFieldsEdit
        Dim pField As IFieldEdit
        Dim sName As String
        Dim sTmp As String

        Dim aParam As IGPParameter
        Dim aValueParam As IGPParameter
        Dim sFieldNameTmp As String
        Dim newParamValues As IClone

        Dim iIndex As Integer

        Dim pOutputGPValueTmp As IGPValue

        'init
        pTempValue = Nothing
        sFieldNameTmp = String.Empty
        newParamValues = Nothing
        pOutputGPValueTmp = Nothing

        Try

            Call ArcMapHelper.PrepareStandard()

            ' The definitions are built only on the first call and then reused.
            If m_paramvalues Is Nothing Then
                m_paramvalues = IGPFunction_ParameterInfo
            End If

            ' InternalValidate compares the runtime values with the definitions; its messages are
            ' returned unless an exception follows.
            pGPMessages = m_gpUtilities3.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            For j = 0 To m_paramvalues.Count - 1

                aParam = CType(m_paramvalues.Element(j), IGPParameter)
                aValueParam = CType(paramvalues.Element(j), IGPParameter)
                ' Unpacking resolves variables to their underlying values before they are
                ' inspected.
                m_pInputParam = m_gpUtilities3.UnpackGPValue(aValueParam)

                If j = 0 Then
                    If Not m_pInputParam.IsEmpty Then
                        If m_gpUtilities3.Exists(m_pInputParam) Then
                            If m_gpUtilities3.Exists(m_pInputParam) Then
                                sTmp = m_pInputParam.GetAsText
                                If sTmp.Contains(StringTable.GetString(53820)) Then
                                    sTmp = PathNormalizer.Normalize(sTmp)
                                End If
                                pOutputGPValueTmp = m_pInputParam
                            End If
                        End If

                        ' The clone runs whenever the input is not empty, even if the existence
                        ' checks fail, and the field added below changes only the copy, not the
                        ' input layer's own description.
                        newParamValues = CType(m_pInputParam, IClone)
                        pTempValue = CType(newParamValues.Clone, IGPValue)
                    End If

                ElseIf j = 1 Then
                    ' Runs only when index 0 produced a clone and a field is chosen; the new
                    ' field's name starts with the chosen field's name.
                    ' Both sides of And are always evaluated, and both are safe when empty.
                    sFieldNameTmp = m_pInputParam.GetAsText
                    If Not pTempValue Is Nothing And sFieldNameTmp <> String.Empty Then
                        pTable = m_gpUtilities3.DecodeDETable(pTempValue)
                        sName = m_pInputParam.GetAsText

                        pFields = CType(pTable.Fields, IFieldsEdit)

                        ' A new field is added only when FindField returns -1, the not-found
                        ' result; if the chosen field is X, the added field is named X followed by
                        ' this same suffix string.
                        iIndex = pFields.FindField(StringTable.GetString(212231))

                        If iIndex = -1 Then

                            pField = New ESRI.ArcGIS.Geodatabase.Field
                            pField.Name = sFieldNameTmp & StringTable.GetString(212231)
                            ' The added field is always an integer field.
                            pField.Type = esriFieldType.esriFieldTypeInteger
                            pFields.AddField(pField)

                        End If

                        ' The clone with the extra field is packed into the derived output parameter.
                        aParam = CType(paramvalues.Element(3), IGPParameter)

                        ' The edited field collection is assigned back to the cloned table before
                        ' packing.
                        pTable.Fields = pFields

                        m_gpUtilities3.PackGPValue(pTempValue, aParam)

                    End If
                ElseIf j = 2 Then

                ElseIf j = 3 Then
                    If Not m_pInputParam.IsEmpty Then
                        sFieldNameTmp = m_pInputParam.GetAsText
                    End If

                End If
            Next j

            Return pGPMessages

        Catch ex As Exception
            ' Error severity 2 wraps Err.Description between two table strings; any messages
            ' InternalValidate already produced stay in the returned collection.
            pGPMessages.AddError(2, StringTable.GetString(198106) & Err.Description & StringTable.GetString(198113))

            Return pGPMessages
        End Try

    End Function
    ''' <summary>
    ''' Runs the tool with the runtime values, which appear in the same positions that ParameterInfo
    ''' defined.
    ''' </summary>
    Private Overloads Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
    ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
    ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, _
    ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) _
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim b As Boolean

        Dim pFCActual As IFeatureClass = Nothing 'existing file that should be searched

        Dim pParam As IGPParameter
        Dim bOnlyIndividual As Boolean
        Dim sFieldSearch As String
        Dim sFeedback As String

        Try

            ' From here on the cached definitions are replaced by these runtime values.
            m_paramvalues = paramvalues

            pParam = CType(m_paramvalues.Element(0), IGPParameter)
            m_pInputParam = pParam.Value

            'Set input GPValues
            If TypeOf m_pInputParam Is IGPVariable Then
                ' A value may arrive as a variable, for example from a model, and is unpacked to
                ' reach the real value; the same step repeats for parameters 1 and 2.
                m_pInputParam = m_gpUtilities3.UnpackGPValue(m_pInputParam)
            End If
            ' The feature class comes back through the ByRef argument pFCActual, which starts as
            ' Nothing.
            m_gpUtilities3.DecodeFeatureLayer(m_pInputParam, pFCActual, Nothing)

            pParam = m_paramvalues.Element(1)
            m_pInputParam = pParam.Value
            If TypeOf m_pInputParam Is IGPVariable Then
                m_pInputParam = m_gpUtilities3.UnpackGPValue(m_pInputParam)
            End If
            sFieldSearch = m_pInputParam.GetAsText

            pParam = m_paramvalues.Element(2)
            m_pInputParam = pParam.Value
            If TypeOf m_pInputParam Is IGPVariable Then
                m_pInputParam = m_gpUtilities3.UnpackGPValue(m_pInputParam)
            End If
            ' Blank text gives False, text equal to the first dropdown code gives True, and any
            ' other text, including the second code, gives False.
            If Len(m_pInputParam.GetAsText) = 0 Then
                bOnlyIndividual = False
            ElseIf m_pInputParam.GetAsText = StringTable.GetString(212226) Then
                bOnlyIndividual = True
            Else
                bOnlyIndividual = False
            End If

            'Check the availability of the license
            If 2 * CheckValues.Values(5) + CheckValues.Values(2) + CheckValues.Values(9) <> 10 Then
                b = ArcMapHelper.ShowLicensingMessage(StringTable.GetString(148))
                Exit Sub
            End If


            sFeedback = String.Empty
            ' MarkDuplicates reports success as a Boolean; False becomes a severity-2 error built
            ' from a table string and sFeedback, which is still empty at that point.
            b = DuplicateChecker.MarkDuplicates(pFCActual, sFieldSearch, bOnlyIndividual, StringTable.GetString(62337))
            If b = False Then
                message.AddError(2, StringTable.GetString(212244) & sFeedback)
                Exit Sub
            End If

        Catch ex As Exception
            ' Any exception while reading parameters or marking duplicates is reported as a
            ' severity-2 error carrying Err.Description.
            message.AddError(2, StringTable.GetString(212337) & Err.Description)
        End Try

    End Sub

End Class

End Namespace
