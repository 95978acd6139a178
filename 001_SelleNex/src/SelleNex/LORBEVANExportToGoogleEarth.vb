' Defines a geoprocessing tool that exports the features of one feature layer to a KML file, or to
' a KMZ archive holding a doc.kml, with styling, labeling and altitude options. ParameterInfo
' builds an ordered list of eighteen parameters, and Validate and Execute both reach them only by
' index, so that order is the contract between all three. Validate turns dependent parameters on
' or off from the input's geometry type and the chosen option strings, and checks the output
' folder and extension. Execute unpacks each value, applies defaults, works out the WGS84
' transformation and the field lists, and fills a LayerExportOptions bag that WriteKMLDocument
' streams out feature by feature through ArcMapHelper's writers. The fields pParams,
' pTheDataObject and m_bHasZ carry state between these calls, and getColor turns the colour option
' strings into RGB values.
Imports System.IO
Imports System.Xml
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports App.GraphicElements

Namespace SelleNex
''' <summary>
''' Implements IGPFunction so the geoprocessing framework can ask for parameters, validate them and
''' run the export, and IGPToolBackground so the framework can ask whether the tool may run in
''' background processing.
''' </summary>
Public Class LORBEVANExportToGoogleEarth
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region "class data"

    'class variables
    Private pTheDataObject As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Parameter list used by Validate. It is filled lazily from ParameterInfo on the first
    ''' Validate call and replaced by the run-time values in Execute, so after a run Validate reads
    ''' those values as its parameter definitions.
    ''' </summary>
    Private pParams As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' A single GPUtilities instance shared by Validate and Execute for unpacking, packing,
    ''' existence checks, decoding layers and deleting outputs.
    ''' </summary>
    Private pGPUt As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilities
    ''' <summary>
    ''' Set while Validate handles the input layer (index 0) and read later in the same pass when
    ''' index 5 is handled. If the layer is empty or does not exist, the value from an earlier
    ''' Validate call is kept.
    ''' </summary>
    Private m_bHasZ As Boolean = False

#End Region

#Region "GP Background Tool Properties"
    ''' <summary>
    ''' The getter defers to ArcMapHelper. The setter ignores whatever the framework assigns, so the
    ''' reported value always comes from the helper.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcMapHelper.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
#End Region

#Region "IGPFunction Members"

    ''' <summary>
    ''' Returns a fixed key string rather than display text. The framework shows whatever this
    ''' returns.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "cmdExportToGoogleEarth_label"
        End Get
    End Property
    ''' <summary>
    ''' The toolbox name comes from GPNameFactory using a fixed id. The result is cast to IName
    ''' because that is the type the interface requires.
    ''' </summary>
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(GPNameFactory.GetToolboxName(84), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property
    ''' <summary>
    ''' Fixed topic id inside the help file returned by HelpFile.
    ''' </summary>
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1140
        End Get
    End Property
    ''' <summary>
    ''' The help file path is built from the application's install directory, so the .chm must sit
    ''' in a Help subfolder beside the executable.
    ''' </summary>
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & "\Help\LORBEVANWizards.chm"
        End Get
    End Property
    ''' <summary>
    ''' MetadataFile and Name both return constant strings. Name is the identifier the tool is
    ''' registered and called by.
    ''' </summary>
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "ETExportToGoogleEarth.xml"
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETExportToGoogleEarth"
        End Get
    End Property
    ''' <summary>
    ''' Returning Nothing means this tool supplies no custom dialog class.
    ''' </summary>
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' No custom renderer is supplied for any parameter.
    ''' </summary>
    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    ''' <summary>
    ''' Licensing is delegated entirely to ConfigReader. When it returns False the framework treats
    ''' the tool as unlicensed.
    ''' </summary>
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return ConfigReader.IsLicensed()
    End Function

    ''' <summary>
    ''' Builds a new array of eighteen parameter definitions on every call. Their position in the
    ''' array (0 input layer, 1 output file, 2 document name, 3 label field, 4 label scale, 5
    ''' transparency option, 6 Z field, 7 fly position, 8 label units, 9 altitude mode, 10 extrude,
    ''' 11 line colour, 12 fill colour, 13 line width, 14 label/extrude flag, 15 label symbol, 16
    ''' symbol scale, 17 decimal places) is what Validate and Execute rely on.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray _
        Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo

        Get
            Dim pParamArray As ESRI.ArcGIS.esriSystem.IArray
            Dim pParam As IGPParameterEdit
            Dim pUID As New ESRI.ArcGIS.esriSystem.UID

            ' Any exception while building the list makes the property return Nothing. Validate
            ' then fails on pParams.Count and reports through its own Catch.
            Try
                ' The same UID object is later assigned as the ControlCLSID of both field
                ' parameters (indices 3 and 6).
                pUID.Value = "{D587BDE8-206A-11D2-9F24-00805FC7171D}"
                pParamArray = New ESRI.ArcGIS.esriSystem.Array

                ' Input Layer
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 0 is the required input feature layer. The field parameters below declare
                ' a dependency on its Name, so their field lists are drawn from this layer.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "cmbExportToGoogleEarth_Input_DisplayName"
                pParam.Name = "cmbExportToGoogleEarth_Input_Name"
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)

                ' Output File
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 1 is a required output file parameter. Validate checks its folder and
                ' requires a .kml or .kmz ending.
                pParam.DataType = New ESRI.ArcGIS.DataSourcesFile.DEFileType
                pParam.Value = New ESRI.ArcGIS.DataSourcesFile.DEFile
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "cmbExportToGoogleEarth_OutputFile_DisplayName"
                pParam.Enabled = True
                pParam.Name = "cmbExportToGoogleEarth_OutputFile_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)

                ' Document Name
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 2 is an optional document name string. Its DisplayName and Name are the
                ' same key.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "cmbExportToGoogleEarth_DocName_Name"
                pParam.Enabled = True
                pParam.Name = "cmbExportToGoogleEarth_DocName_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                ' Field to use for Label
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                ' Index 3 is the optional label field. Its field domain allows small integer,
                ' integer, single, double and string fields.
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                Dim domCoded As ESRI.ArcGIS.Geodatabase.IGPCodedValueDomain
                Dim fdom2 As IGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString)
                pParam.Domain = CType(fdom2, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParam.Value = New ESRI.ArcGIS.Geodatabase.Field
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_LabelField_DisplayName"
                pParam.Enabled = True
                ' The dependency name must match the Name of parameter 0 exactly, or the field
                ' list would not be tied to the input layer.
                pParam.AddDependency("cmbExportToGoogleEarth_Input_Name")
                pParam.Name = "param_LabelField_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParam.ControlCLSID = pUID
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 4 is an optional long restricted to 0–100 inclusive, with empty values
                ' disallowed by the domain. Execute reads it as intTransparency and passes it to
                ' HexColor for both colours.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPLongType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPLong
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "cmbExportToGoogleEarth_LabelScale_DisplayName"
                pParam.Enabled = True
                pParam.Name = "cmbExportToGoogleEarth_LabelScale_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Dim labelPercent As ESRI.ArcGIS.Geoprocessing.IGPNumericDomain = New ESRI.ArcGIS.Geoprocessing.GPNumericDomain
                labelPercent.AllowEmpty = False
                labelPercent.LowLimit = 0
                labelPercent.LowLimitInclusive = True
                ' SetHighLimit(True, 100) makes the upper bound inclusive, so 100 is accepted and
                ' 101 is rejected.
                labelPercent.SetHighLimit(True, 100)
                pParam.Domain = CType(labelPercent, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 5 holds the transparency option. Validate uses its value to enable
                ' parameters 6–10, and Execute copies it into layerZFrom, which WriteKMLDocument
                ' uses to choose altitude handling.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_strTransparency_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_strTransparency_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                domCoded = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                domCoded.AddStringCode("re_None", "re_None")
                domCoded.AddStringCode("obsc_Low_Transparency", "obsc_Low_Transparency")
                domCoded.AddStringCode("obsc_Medium_Transparency", "obsc_Medium_Transparency")
                domCoded.AddStringCode("obsc_High_Transparency", "obsc_High_Transparency")
                pParam.Domain = CType(domCoded, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Index 6 is an optional field parameter tied to the input layer. Unlike index 3,
                ' its domain leaves out string fields, so only numeric fields can be chosen.
                ' Execute passes its name as layerZValue when the low option is chosen.
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                fdom2 = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
                fdom2.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
                pParam.Domain = CType(fdom2, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParam.Value = New ESRI.ArcGIS.Geodatabase.Field
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_ParamZ_DisplayName"
                pParam.Enabled = True
                pParam.AddDependency("cmbExportToGoogleEarth_Input_Name")
                pParam.Name = "param_ParamZ_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParam.ControlCLSID = pUID
                pParamArray.Add(pParam)

                ' Index 7 is an optional double. Execute defaults it to 0 when it is not numeric,
                ' and it becomes the fly-to altitude when the medium option is chosen.
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_FlyPosition_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_FlyPosition_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 8 is the label units option (feet or kilometres). Execute substitutes
                ' re_Feet when it is empty.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_LabelUnits_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_LabelUnits_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                domCoded = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                domCoded.AddStringCode("re_Feet", "re_Feet")
                domCoded.AddStringCode("re_Kilometers", "re_Kilometers")
                pParam.Domain = CType(domCoded, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                ' Altitude Mode
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 9 is the altitude mode option. Execute substitutes obsc_Clamped when
                ' empty, and WriteKMLDocument maps the two codes to different KML altitude
                ' settings.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_AltitudeMode_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_AltitudeMode_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                domCoded = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                domCoded.AddStringCode("obsc_Clamped", "obsc_Clamped")
                domCoded.AddStringCode("obsc_Relative", "obsc_Relative")
                pParam.Domain = CType(domCoded, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 10 is the extrude flag. It only has an effect in WriteKMLDocument when the
                ' altitude mode is clamped or relative.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPBooleanType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPBoolean
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_StyleExtruded_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_StyleExtruded_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                ' Line Color
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 11 is the line colour. Its codes must match the strings getColor tests;
                ' any other value falls back to gray there.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_LineColor_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_LineColor_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                domCoded = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                domCoded.AddStringCode("re_White", "re_White")
                domCoded.AddStringCode("obsc_Green_Line", "obsc_Green_Line")
                domCoded.AddStringCode("re_Blue", "re_Blue")
                domCoded.AddStringCode("re_Red", "re_Red")
                domCoded.AddStringCode("obsc_CyanLine", "obsc_CyanLine")
                domCoded.AddStringCode("re_Magenta", "re_Magenta")
                domCoded.AddStringCode("obsc_Yellow_Line", "obsc_Yellow_Line")
                domCoded.AddStringCode("re_Gray", "re_Gray")
                domCoded.AddStringCode("re_Black", "re_Black")
                pParam.Domain = CType(domCoded, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                ' Fill Color
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 12 is the fill colour, with the same codes as the line colour. Validate
                ' disables it for polyline input.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_FillColor_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_FillColor_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                domCoded = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                domCoded.AddStringCode("re_White", "re_White")
                domCoded.AddStringCode("obsc_Green_Line", "obsc_Green_Line")
                domCoded.AddStringCode("re_Blue", "re_Blue")
                domCoded.AddStringCode("re_Red", "re_Red")
                domCoded.AddStringCode("obsc_CyanLine", "obsc_CyanLine")
                domCoded.AddStringCode("re_Magenta", "re_Magenta")
                domCoded.AddStringCode("obsc_Yellow_Line", "obsc_Yellow_Line")
                domCoded.AddStringCode("re_Gray", "re_Gray")
                domCoded.AddStringCode("re_Black", "re_Black")
                pParam.Domain = CType(domCoded, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                ' Line Width
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 13 is the line width. Execute defaults it to 1.0 when it is not numeric,
                ' and it goes into the style string for polyline and polygon layers.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_LineWidth_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_LineWidth_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 14 is a Boolean whose Name differs from index 10 only in letter case.
                ' Execute reads it as bLabel, and Validate uses it to turn indices 15 and 16 on or
                ' off.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPBooleanType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPBoolean
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_styleExtruded_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_styleExtruded_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 15 is the label symbol choice. It starts disabled, becomes available only
                ' when index 14 is true, and Execute substitutes param_LabelSymbol_03 when it is
                ' empty.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_LabelSymbol_DisplayName"
                pParam.Enabled = False
                pParam.Name = "param_LabelSymbol_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                domCoded = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                domCoded.AddStringCode("param_LabelSymbol_01", "param_LabelSymbol_01")
                domCoded.AddStringCode("param_LabelSymbol_02", "param_LabelSymbol_02")
                domCoded.AddStringCode("param_LabelSymbol_03", "param_LabelSymbol_03")
                domCoded.AddStringCode("param_LabelSymbol_04", "param_LabelSymbol_04")
                domCoded.AddStringCode("param_LabelSymbol_05", "param_LabelSymbol_05")
                domCoded.AddStringCode("param_LabelSymbol_06", "param_LabelSymbol_06")
                domCoded.AddStringCode("param_LabelSymbol_07", "param_LabelSymbol_07")
                domCoded.AddStringCode("param_LabelSymbol_08", "param_LabelSymbol_08")
                domCoded.AddStringCode("param_LabelSymbol_09", "param_LabelSymbol_09")
                domCoded.AddStringCode("param_LabelSymbol_10", "param_LabelSymbol_10")
                domCoded.AddStringCode("re_None", "re_None")
                domCoded.AddStringCode("param_LabelSymbol_11", "param_LabelSymbol_11")
                pParam.Domain = CType(domCoded, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 16 is the symbol scale. It is disabled at first like index 15, and Execute
                ' defaults it to 1.0. For point layers it replaces the line width in the style
                ' string.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_LabelSymbolScale_DisplayName"
                pParam.Enabled = False
                pParam.Name = "param_LabelSymbolScale_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                ' Decimal Places
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass

                ' Index 17 is the number of decimal places for written coordinates. Here the
                ' domain allows empty, and Execute then uses 6.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPLongType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPLong
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "param_decimalplaces_DisplayName"
                pParam.Enabled = True
                pParam.Name = "param_decimalplaces_Name"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                labelPercent = New ESRI.ArcGIS.Geoprocessing.GPNumericDomain
                labelPercent.AllowEmpty = True
                labelPercent.LowLimit = 0
                labelPercent.LowLimitInclusive = True
                ' Inclusive upper bound of 15, so the accepted range is 0–15.
                labelPercent.SetHighLimit(True, 15)
                pParam.Domain = CType(labelPercent, ESRI.ArcGIS.Geodatabase.IGPDomain)
                pParamArray.Add(pParam)

                Return pParamArray

            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Runs the framework's internal validation first, then walks every parameter by index to apply
    ''' tool-specific rules. Rules for non-empty values turn dependent parameters on or off and
    ''' check the output path; rules for empty values require companion parameters for two
    ''' transparency options. Messages are matched to parameters by the same index.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
     ByVal updateValues As Boolean, ByVal envMgr As _
    ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages _
        Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim pFC As IFeatureClass = Nothing
        Dim pMessages As IGPMessages = New GPMessages()

        Try
            ' Product check from ArcMapHelper runs before anything else. An exception from it
            ' lands in the Catch below.
            ArcMapHelper.CheckProduct()

            ' Parameter definitions are built only once per instance and reused on later Validate
            ' calls.
            If pParams Is Nothing Then
                pParams = ParameterInfo
            End If

            ' validate parameters
            pMessages = pGPUt.InternalValidate(pParams, paramvalues, updateValues, True, envMgr)

            ' p indexes both the definitions and the current values, so both arrays must share the
            ' ParameterInfo order.
            For p = 0 To (pParams.Count - 1)
                Dim inParam As IGPParameter = pParams.Element(p)
                Dim inValue As IGPParameter = paramvalues.Element(p)
                ' Every value is unpacked into the shared field, and the branches below read the
                ' current parameter's value from it.
                pTheDataObject = pGPUt.UnpackGPValue(inValue)
                ' get the equivalent error message
                Dim pMsg As IGPMessage = pMessages.GetMessage(p)
                ' Parameters that have a value go through the first branch. Empty ones go through
                ' the Else branch, which only checks indices 6 and 7.
                If Not (pTheDataObject.IsEmpty) Then
                    ' Input layer. Indices 11–14 are switched by geometry type: polygons enable
                    ' all four, polylines disable only the fill colour (12), and points or
                    ' multipoints disable all four. Other shape types leave them as they were.
                    If p = 0 Then
                        If pGPUt.Exists(pTheDataObject) Then
                            'Check the shape type of Input Layer 
                            Dim pLayerName2 As String = pTheDataObject.GetAsText()
                            If pLayerName2.Contains(";") Then
                                pLayerName2 = PathNormalizer.UnEscapeSemiColon(pLayerName2)
                            End If
                            ' DecodeFeatureLayer fills pFC by reference. The shape type and Z
                            ' check below both depend on it.
                            pGPUt.DecodeFeatureLayer(pTheDataObject, pFC, Nothing)
                            If pFC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                                Dim pParamEdit As IGPParameterEdit
                                pParamEdit = paramvalues.Element(11)
                                pParamEdit.Enabled = True
                                pParamEdit = paramvalues.Element(12)
                                pParamEdit.Enabled = True
                                pParamEdit = paramvalues.Element(13)
                                pParamEdit.Enabled = True
                                pParamEdit = paramvalues.Element(14)
                                pParamEdit.Enabled = True
                            ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                                Dim pParamEdit As IGPParameterEdit
                                pParamEdit = paramvalues.Element(11)
                                pParamEdit.Enabled = True
                                pParamEdit = paramvalues.Element(12)
                                pParamEdit.Enabled = False
                                pParamEdit = paramvalues.Element(13)
                                pParamEdit.Enabled = True
                                pParamEdit = paramvalues.Element(14)
                                pParamEdit.Enabled = True
                            ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPoint Or pFC.ShapeType = esriGeometryType.esriGeometryMultipoint Then
                                Dim pParamEdit As IGPParameterEdit
                                pParamEdit = paramvalues.Element(11)
                                pParamEdit.Enabled = False
                                pParamEdit = paramvalues.Element(12)
                                pParamEdit.Enabled = False
                                pParamEdit = paramvalues.Element(13)
                                pParamEdit.Enabled = False
                                pParamEdit = paramvalues.Element(14)
                                Dim pensureVisble As IGPBoolean = New ESRI.ArcGIS.Geoprocessing.GPBoolean
                                pensureVisble.Value = True
                                pGPUt.PackGPValue(CType(pensureVisble, ESRI.ArcGIS.Geodatabase.IGPValue), CType(paramvalues.Element(14), ESRI.ArcGIS.Geoprocessing.IGPParameter))
                                pParamEdit.Enabled = False
                            End If
                            ' Recorded here so the low-transparency rule at index 5 later in this
                            ' same loop can check that the layer has Z values.
                            m_bHasZ = ArcMapHelper.HasZAttribute(pFC)
                        End If
                    ElseIf p = 1 Then
                        'Out File Name
                        Dim pFileName As String = pTheDataObject.GetAsText()
                        ' A semicolon in the path text is unescaped before the path is inspected.
                        If pFileName.Contains(";") Then
                            pFileName = PathNormalizer.UnEscapeSemiColon(pFileName)
                        End If
                        Dim sParamName As String = FileHelper.CleanName(pFileName)
                        ' GetDirectoryInfo is given the full file path, and Parent then gives the
                        ' folder it would be written into, e.g. a path ending in \out\roads.kmz
                        ' yields the out folder.
                        Dim pFileInfo As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(pFileName)
                        pFileInfo = pFileInfo.Parent
                        If pFileInfo.Exists Then
                            ' A read-only or missing folder replaces the message for this
                            ' parameter with an error and returns at once, so the parameters after
                            ' index 1 get no tool-specific checks on this pass.
                            If (pFileInfo.Attributes And FileAttributes.ReadOnly) > 0 Then
                                pMessages.ReplaceError(p, 2, inParam.DisplayName & " Parameter: Path " & pFileInfo.Name & " is read only")
                                Return pMessages
                            End If
                        Else
                            pMessages.ReplaceError(p, 2, inParam.DisplayName & " Parameter: Path " & pFileInfo.Name & " does not exist")
                            Return pMessages
                        End If

                        'check if file exists, warning message
                        Dim pTemp As String = UCase(Right(pFileName, 4))
                        ' Only the last four characters are compared after upper-casing, so
                        ' "Roads.Kml" passes as .KML while "roads.kmz2" fails.
                        If pTemp <> ".KMZ" And pTemp <> ".KML" Then
                            pMessages.ReplaceError(p, 2, "Output name must end in .kmz or .kml")
                        Else
                            ' An existing output is only a warning here. Execute decides whether
                            ' to delete it, based on the overwrite environment setting.
                            If pGPUt.Exists(pTheDataObject) Then
                                pMessages.ReplaceWarning(p, "Output file already exists and will be overwritten ")
                            End If
                        End If
                    ElseIf p = 2 Then
                    ElseIf p = 3 Then
                    ElseIf p = 4 Then
                    ElseIf p = 5 Then
                        ' The transparency option controls indices 6–10. re_None disables 6 and 7,
                        ' low enables only 6 of that pair, medium enables only 7, and high
                        ' disables all five. Any other text leaves their states unchanged.
                        Dim stext As String
                        stext = pTheDataObject.GetAsText()
                        If stext = "re_None" Then
                            Dim pParam As IGPParameterEdit
                            pParam = paramvalues.Element(6)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(7)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(8)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(9)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(10)
                            pParam.Enabled = True

                        ElseIf stext = "obsc_Low_Transparency" Then
                            Dim pParam As IGPParameterEdit
                            pParam = paramvalues.Element(6)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(7)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(8)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(9)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(10)
                            pParam.Enabled = True

                            ' The low option requires Z values on the input layer, which is
                            ' decided by m_bHasZ from the index 0 check.
                            If m_bHasZ = False Then
                                pMessages.ReplaceError(p, 2, "Layer does not contain Z values.  Low transparency option only works with feature classes that contain Z values.")
                            End If
                        ElseIf stext = "obsc_Medium_Transparency" Then
                            Dim pParam As IGPParameterEdit
                            pParam = paramvalues.Element(6)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(7)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(8)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(9)
                            pParam.Enabled = True
                            pParam = paramvalues.Element(10)
                            pParam.Enabled = True
                        ElseIf stext = "obsc_High_Transparency" Then
                            Dim pParam As IGPParameterEdit
                            pParam = paramvalues.Element(6)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(7)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(8)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(9)
                            pParam.Enabled = False
                            pParam = paramvalues.Element(10)
                            pParam.Enabled = False
                        End If
                    ElseIf p = 6 Then
                    ElseIf p = 7 Then
                    ElseIf p = 8 Then
                    ElseIf p = 9 Then
                    ElseIf p = 10 Then
                    ElseIf p = 11 Then
                        'Line Color
                    ElseIf p = 12 Then
                        'Fill Color
                    ElseIf p = 13 Then
                        'Line Width
                    ElseIf p = 14 Then
                        ' The value must implement IGPBoolean; if the cast fails, the Catch turns
                        ' it into a general error message. True enables the label symbol (15) and
                        ' symbol scale (16), False disables both.
                        Dim pBool As IGPBoolean = pTheDataObject
                        Dim bValue As Boolean = pBool.Value
                        If bValue = True Then
                            Dim pParam2 As IGPParameterEdit
                            pParam2 = paramvalues.Element(15)
                            pParam2.Enabled = True
                            pParam2 = paramvalues.Element(16)
                            pParam2.Enabled = True
                        Else
                            Dim pParam2 As IGPParameterEdit
                            pParam2 = paramvalues.Element(15)
                            pParam2.Enabled = False

                            pParam2 = paramvalues.Element(16)
                            pParam2.Enabled = False
                        End If
                    ElseIf p = 15 Then
                    ElseIf p = 16 Then
                    ElseIf p = 17 Then
                        'Decimal Places
                    End If
                Else
                    ' An empty index 6 is an error only when index 5 is the low option. An empty
                    ' index 7 is an error only when index 5 is the medium option. Index 5's value
                    ' is unpacked again here because pTheDataObject now holds the empty value.
                    If p = 6 Then
                        Dim paramInfo2 As IGPParameter = paramvalues.Element(5)
                        Dim pValue2 As IGPValue = pGPUt.UnpackGPValue(paramInfo2)
                        Dim pLayerName3 As String = pValue2.GetAsText()
                        If pLayerName3 = "obsc_Low_Transparency" Then
                            pMessages.ReplaceError(p, 2, inParam.DisplayName & " Transparency is Medium, 1:250,000")
                        End If

                    ElseIf p = 7 Then
                        Dim paramInfo2 As IGPParameter = paramvalues.Element(5)
                        Dim pValue2 As IGPValue = pGPUt.UnpackGPValue(paramInfo2)
                        Dim pLayerName3 As String = pValue2.GetAsText()
                        If pLayerName3 = "obsc_Medium_Transparency" Then
                            pMessages.ReplaceError(p, 2, inParam.DisplayName & " Transparency is Medium, 1:250,000")
                        End If
                    End If
                End If
            Next

            Return pMessages
        Catch
            ' Any exception is reported as one general error that includes Err.Description, and
            ' the messages gathered so far are returned.
            pMessages.AddError(2, "An error occured. " & Err.Description & " (Function.Validate)")
            Return pMessages
        End Try

    End Function

    ''' <summary>
    ''' Reads all eighteen values by index, applies defaults, checks the output and the spatial
    ''' reference, describes the layer in a LayerExportOptions bag, runs the version and setup
    ''' checks, and hands everything to WriteKMLDocument. Failures are reported through the message
    ''' object. A few early exits (unknown coordinate system, version or setup check) leave without
    ''' adding a geoprocessing message.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As _
        ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim direction As Integer
        Dim bExtrude As Boolean
        Dim pBool As IGPBoolean
        Dim bLabel As Boolean
        Dim dLineWidth As Double
        Dim intTransparency As Integer
        Dim dFlyPosition As Double
        Dim pFC As IFeatureClass = Nothing

        Try
            ' The run-time values replace the cached definitions, so later Validate calls on this
            ' instance read these values as pParams.
            pParams = paramvalues

            ' Input Feature Layer
            Dim param As IGPParameter = pParams.Element(0)
            pTheDataObject = param.Value
            ' Values supplied as variables are unpacked to their underlying GP value before use.
            ' The same pattern repeats for every parameter below.
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' pFC is filled by reference from the input layer and is used for the rest of Execute
            ' and by WriteKMLDocument.
            pGPUt.DecodeFeatureLayer(pTheDataObject, pFC, Nothing)

            ' Output File Location
            param = pParams.Element(1)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            Dim pOutFileName As String = pTheDataObject.GetAsText()

            'Check to see if the output location and name is valid
            Dim gpSettings As IGeoProcessorSettings = envMgr
            ' An existing output is deleted only when the overwrite environment option is on.
            ' Otherwise an error is added and the tool stops before writing anything.
            If pGPUt.Exists(pTheDataObject) Then
                If gpSettings.OverwriteOutput = True Then
                    message.AddWarning(pOutFileName & " already exists and will be overwritten")
                    pGPUt.Delete(pTheDataObject)
                Else
                    message.AddError(2, pOutFileName & " already exists. Use the Overwrite geoprocessing environment option to overwrite its contents.")
                    Exit Sub
                End If
            End If

            ' Document Name
            param = pParams.Element(2)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' The document name is read but not used later in this method.
            Dim pDocumentName As String = pTheDataObject.GetAsText()

            ' Field to use for Label
            param = pParams.Element(3)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' The label field's name text becomes layerNameField. An empty value passes through
            ' unchanged.
            Dim pLabel As String = pTheDataObject.GetAsText()

            param = pParams.Element(4)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Index 4 becomes intTransparency. Empty or non-numeric text gives 0; e.g. "40" gives
            ' 40.
            If IsNumeric(pTheDataObject.GetAsText) = True Then
                intTransparency = CInt(pTheDataObject.GetAsText())
            Else
                intTransparency = 0
            End If

            param = pParams.Element(5)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' This option string drives both layerZFrom and the choice of layerZValue further
            ' down.
            Dim strTransparency As String = pTheDataObject.GetAsText()

            param = pParams.Element(6)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Name of the field chosen at index 6. It is used only when the low option is
            ' selected.
            Dim strZ_Value As String = pTheDataObject.GetAsText()

            param = pParams.Element(7)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Fly position parsed as a double, with 0 for empty or non-numeric text.
            If IsNumeric(pTheDataObject.GetAsText()) = True Then
                dFlyPosition = CDbl(pTheDataObject.GetAsText())
            Else
                dFlyPosition = 0
            End If

            param = pParams.Element(8)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Empty units fall back to re_Feet below.
            Dim strZ_Units As String = pTheDataObject.GetAsText()

            ' by default
            If strZ_Units = String.Empty Then
                strZ_Units = "re_Feet"
            End If

            ' Altitude Mode
            param = pParams.Element(9)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Empty altitude mode falls back to obsc_Clamped, which WriteKMLDocument maps to
            ' obsc_ClampLower.
            Dim strAltitude As String = pTheDataObject.GetAsText()

            ' by default
            If strAltitude = String.Empty Then
                strAltitude = "obsc_Clamped"
            End If

            param = pParams.Element(10)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Index 10 must unpack to an IGPBoolean. A failed cast goes to the Catch and is
            ' reported as error 0001.
            pBool = pTheDataObject
            bExtrude = pBool.Value

            ' Line Color
            param = pParams.Element(11)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Line colour and fill colour default to re_Blue and re_Gray when empty. Both are
            ' turned into colours by getColor further down.
            Dim strLineColor As String = pTheDataObject.GetAsText()

            ' by default
            If strLineColor = String.Empty Then
                strLineColor = "re_Blue"
            End If

            ' Fill Color
            param = pParams.Element(12)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            Dim strFillColor As String = pTheDataObject.GetAsText()

            ' by default
            If strFillColor = String.Empty Then
                strFillColor = "re_Gray"
            End If

            ' Line Width
            param = pParams.Element(13)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Width parsed as a double, with 1.0 when empty or non-numeric.
            If IsNumeric(pTheDataObject.GetAsText()) Then
                dLineWidth = CDbl(pTheDataObject.GetAsText())
            Else
                dLineWidth = 1.0
            End If

            param = pParams.Element(14)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            ' Index 14 becomes bLabel in the export options.
            pBool = pTheDataObject
            bLabel = pBool.Value

            param = pParams.Element(15)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            Dim strLabelSymbol As String = pTheDataObject.GetAsText()

            ' by default
            If strLabelSymbol = String.Empty Then
                ' Empty label symbol falls back to the third entry of the symbol domain.
                strLabelSymbol = "param_LabelSymbol_03"
            End If

            param = pParams.Element(16)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            Dim dSymbolScale As Double
            ' Symbol scale parsed as a double, with 1.0 when empty or non-numeric.
            If IsNumeric(pTheDataObject.GetAsText()) Then
                dSymbolScale = CDbl(pTheDataObject.GetAsText())
            Else
                dSymbolScale = 1.0
            End If

            ' Decimal Places
            param = pParams.Element(17)
            pTheDataObject = param.Value
            If TypeOf pTheDataObject Is IGPVariable Then
                pTheDataObject = pGPUt.UnpackGPValue(pTheDataObject)
            End If
            Dim intdecimalplaces As Integer
            ' Empty text gives 6 decimal places; "3" gives 3. Non-empty text that is not an
            ' integer makes CInt throw, which the Catch reports as error 0001.
            If Len(pTheDataObject.GetAsText()) = 0 Then
                intdecimalplaces = 6
            Else
                intdecimalplaces = CInt(pTheDataObject.GetAsText())
            End If

            ' options of the exported layer
            Dim bagLayer As New ArcMapHelper.LayerExportOptions
            Dim strLayerType As String = String.Empty

            ' The layer name written as the KML folder name is the feature class alias.
            bagLayer.layerName = pFC.AliasName

            ' layerType is a code chosen by geometry type: point, polyline, polygon and multipoint
            ' each get their own string. Any other shape type leaves it empty, and then no style
            ' entry is added below.
            If pFC.ShapeType = esriGeometryType.esriGeometryPoint Then
                strLayerType = "param_StyleLabels_DisplayName"
            ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                strLayerType = "obsc_HexGon"
            ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                strLayerType = "re_None"
            ElseIf pFC.ShapeType = esriGeometryType.esriGeometryMultipoint Then
                strLayerType = "obsc_SquareArrow"
            End If

            bagLayer.layerType = strLayerType
            bagLayer.layerFC = pFC

            'spatial Refer
            Dim pDataset As IGeoDataset = pFC
            ' The layer's spatial reference is kept in the bag. If it is missing or unknown, the
            ' method stops further down.
            Dim pSpaRef As ISpatialReference2 = DirectCast(pDataset.SpatialReference, ISpatialReference2)

            bagLayer.spatialReference = pSpaRef

            Dim pSpatialEnv As SpatialReferenceEnvironment = New SpatialReferenceEnvironment
            Dim pGeoCoordSys As IGeographicCoordinateSystem
            ' Target system is WGS 1984. SetFalseOriginAndUnits(-180, -90, 1000000) puts the XY
            ' origin at the corner of the degree range with 1,000,000 storage units per degree,
            ' i.e. a resolution of 0.000001 degree.
            pGeoCoordSys = pSpatialEnv.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
            Dim pSpatRef As ISpatialReference2
            pSpatRef = pGeoCoordSys
            pSpatRef.SetFalseOriginAndUnits(-180, -90, 1000000)

            ' check for unknown coordinate system
            If pSpaRef Is Nothing Then
                ' Missing or unknown coordinate systems end the tool here without any message and
                ' without writing an output file.
                Exit Sub
            ElseIf TypeOf pSpaRef Is IUnknownCoordinateSystem Then
                Exit Sub
            End If

            ' project into WGS84
            If pSpaRef.FactoryCode = pSpatRef.FactoryCode Then
                ' no transformation needed
                bagLayer.transParam = Nothing
                bagLayer.projectionType = "cmbGeoTrans_none_Name"
            Else
                ' Equal factory codes mean the data is already WGS84. Otherwise a transformation
                ' is stored only when ProjectionsEqual reports a difference; if it reports the same,
                ' projectionType is custom and transParam stays Nothing.
                If Not ArcMapHelper.ProjectionsEqual(pSpaRef, pSpatRef) Then
                    ' geodetic transformation needed
                    bagLayer.transParam = ArcMapHelper.ProjectionParameters(pSpaRef, pSpatRef, direction)
                    bagLayer.projectionType = "cmbGeoTrans_predefined_Name"
                    bagLayer.transDirection = direction
                Else
                    bagLayer.transParam = Nothing
                    bagLayer.projectionType = "cmbGeoTrans_custom_Name"
                End If
            End If

            ' Check the shape field for Z values
            Dim strOIDFieldName As String = pFC.ShapeFieldName
            ' The shape field is looked up by name to read its GeometryDef. That definition, not
            ' m_bHasZ, decides the hasZ flag sent to the writer.
            Dim oFields As IFields = pFC.Fields
            Dim intZFld As Integer = oFields.FindField(strOIDFieldName)
            Dim oField As IField = oFields.Field(intZFld)

            Dim geometryDef As IGeometryDef = oField.GeometryDef

            If geometryDef.HasZ = True Then
                bagLayer.hasZ = True
            Else
                bagLayer.hasZ = False
            End If

            ' Get the Field names
            bagLayer.layerFields = New List(Of String)
            bagLayer.numFields = New List(Of String)
            ' Collects attribute field names for the writer. Blob, geometry and date fields are
            ' skipped, and the rest go into layerFields.
            For i = 0 To oFields.FieldCount - 1
                oField = oFields.Field(i)

                If oField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob _
                    And oField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry _
                    And oField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate _
                    Then
                    bagLayer.layerFields.Add(oField.Name)
                    ' esriFieldType orders small integer, integer, single and double before
                    ' string, so only those four numeric types are added to numFields as well.
                    If oField.Type < ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then
                        bagLayer.numFields.Add(oField.Name)
                    End If

                End If
            Next

            ' The label field and transparency settings go into the bag. layerZValue holds the fly
            ' position text for the medium option, the Z field name for the low option, and
            ' nothing otherwise.
            bagLayer.layerNameField = pLabel
            bagLayer.layerTransparency = intTransparency
            bagLayer.layerZFrom = strTransparency
            If strTransparency = "obsc_Medium_Transparency" Then
                bagLayer.layerZValue = dFlyPosition.ToString()
            ElseIf strTransparency = "obsc_Low_Transparency" Then
                bagLayer.layerZValue = strZ_Value
            End If
            bagLayer.layerZUnits = strZ_Units
            bagLayer.settingAltitude = strAltitude
            bagLayer.bExtrude = bExtrude
            bagLayer.bLabel = bLabel
            bagLayer.labelSymbol = strLabelSymbol
            bagLayer.labelScale = dSymbolScale

            'Line Type and Line Color
            Dim pStyleCollection As Dictionary(Of String, String) = New Dictionary(Of String, String)
            ' The style dictionary always has this first entry. A second entry, keyed by the value
            ' of the first, holds "lineHex,fillHex,width" and is added only for point, polyline
            ' and polygon layers.
            pStyleCollection.Add("obsc_White_Line", "cmbGeoTrans_custom_Name")

            'LineColor
            Dim pColor As ESRI.ArcGIS.Display.IColor
            ' Both colour strings go through getColor, so an unknown code becomes gray rather than
            ' an error.
            pColor = getColor(strLineColor)

            'Fill pColor
            Dim pFillColor As ESRI.ArcGIS.Display.IColor
            pFillColor = getColor(strFillColor)

            ' Both hex strings use the same intTransparency value from index 4.
            Dim strLineColor2 As String = ArcMapHelper.HexColor(pColor, intTransparency)
            Dim strFillColor2 As String = ArcMapHelper.HexColor(pFillColor, intTransparency)

            Dim strLineWidth As String
            ' For point layers the third part of the style string is the symbol scale. For
            ' polyline and polygon layers it is the line width; e.g. blue, gray and width 2 give
            ' "<blue hex>,<gray hex>,2". Only one branch runs, so the key is never added twice.
            If strLayerType = "param_StyleLabels_DisplayName" Then
                strLineWidth = CStr(dSymbolScale)
                pStyleCollection.Add("cmbGeoTrans_custom_Name", strLineColor2 & "," & strFillColor2 & "," & strLineWidth)
            ElseIf strLayerType = "obsc_HexGon" Then
                strLineWidth = CStr(dLineWidth)
                pStyleCollection.Add("cmbGeoTrans_custom_Name", strLineColor2 & "," & strFillColor2 & "," & strLineWidth)
            ElseIf strLayerType = "re_None" Then
                strLineWidth = CStr(dLineWidth)
                pStyleCollection.Add("cmbGeoTrans_custom_Name", strLineColor2 & "," & strFillColor2 & "," & strLineWidth)
            End If
            ' Style
            bagLayer.styleDictionary = pStyleCollection

            ' verify correct tool version
            If Not (2 * CheckValues.Values(5) + CheckValues.Values(2) + CheckValues.Values(9) = 10) Then
                ' Reached when the CheckValues arithmetic does not equal 10. The user sees the
                ' msgOldVersion message and the tool ends without a geoprocessing error.
                Dim bMessage As Boolean = ArcMapHelper.ShowMessage("msgOldVersion")
                Exit Sub
            End If

            'verify setup
            If Not ConfigReader.VerifySetup(ConfigReader.ReadSetup()) Then
                ' A failed setup verification shows the same message and also ends without writing
                ' output.
                ArcMapHelper.ShowMessage("msgOldVersion")
                Exit Sub
            End If

            Dim msg2 As String = String.Empty

            ' A False result from the writer is reported as error 0302. msg2 is still empty at
            ' this point, so only the code is shown.
            If Not WriteKMLDocument(pFC, pOutFileName, bagLayer, intdecimalplaces) Then
                message.AddError(2, "0302 " & msg2)
                Exit Sub
            End If
        Catch
            message.AddError(2, "0001  An error occured while executing the tool." & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the KML for every feature of pFC to resultsPath, or for a KMZ writes doc.kml into a
    ''' fresh temp folder and zips it to resultsPath. Returns True on success and False if any
    ''' exception occurs; the feature cursor is released in every case.
    ''' </summary>
    Private Function WriteKMLDocument(ByRef pFC As IFeatureClass, ByVal resultsPath As String, ByRef layerBag As ArcMapHelper.LayerExportOptions, ByVal inIntDecimalPlaces As Integer) As Boolean
        Dim progressDialog2 As ESRI.ArcGIS.Framework.IProgressDialog2 = Nothing
        Dim kmlDoc As XmlTextWriter = Nothing
        Dim shapeFeatCursor As IFeatureCursor = Nothing
        Try
            Dim resultsFileLocation As String = String.Empty

            ' Get file location and extension
            Dim resultsExt As String = UCase(Right(resultsPath, 3))
            Dim kmlPath As String
            ' Only the last three characters decide the format, upper-cased, so both "out.KMZ" and
            ' "out.kmz" are zipped. Any other ending is written directly as KML text to
            ' resultsPath.
            If resultsExt = "KMZ" Then
                ' KMZ: zip file with kml inside
                Dim tempFolder As String = LicenseStore.TempFolder()
                Dim zipFileInfo As FileInfo = My.Computer.FileSystem.GetFileInfo(resultsPath)
                ' The temp folder is named after the output file without its four-character
                ' extension; e.g. roads.kmz gives a folder named roads under LicenseStore's temp
                ' folder.
                resultsFileLocation = tempFolder & "\" & Left(zipFileInfo.Name, Len(zipFileInfo.Name) - 4)
                Dim i As Integer = 1
                ' If that folder already exists, numbers are appended starting at 1 (roads1,
                ' roads2, …) until a free name is found. A run never writes into a folder left by
                ' another run.
                If My.Computer.FileSystem.DirectoryExists(resultsFileLocation) Then
                    ' if directory exists create next numbered folder
                    Dim resultsLocation As String = resultsFileLocation & i.ToString
                    While My.Computer.FileSystem.DirectoryExists(resultsLocation)
                        i += 1
                        resultsLocation = resultsFileLocation & i.ToString
                    End While
                    ' kmlPath then points at doc.kml inside the new folder. This folder is deleted
                    ' after zipping.
                    My.Computer.FileSystem.CreateDirectory(resultsLocation)
                    resultsFileLocation = resultsLocation
                Else
                    My.Computer.FileSystem.CreateDirectory(resultsFileLocation)
                End If

                ' results file name
                kmlPath = resultsFileLocation & "\doc.kml"
            Else
                kmlPath = resultsPath
            End If

            Dim pSpatialEnv As SpatialReferenceEnvironment
            Dim geoCoordSys As IGeographicCoordinateSystem
            Dim spatRef As ISpatialReference2
            ' A second WGS84 reference with the same settings as in Execute is passed to
            ' WriteKMLFeatures for each feature.
            pSpatialEnv = New SpatialReferenceEnvironment
            geoCoordSys = pSpatialEnv.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
            spatRef = geoCoordSys
            spatRef.SetFalseOriginAndUnits(-180, -90, 1000000)

            Dim cancelTracker As ESRI.ArcGIS.esriSystem.ITrackCancel
            cancelTracker = New ESRI.ArcGIS.Display.CancelTracker
            ' The cancel tracker polls at most every 10 milliseconds. The same tracker is given to
            ' the progress dialog, so its cancel button sets what Continue() returns.
            cancelTracker.CheckTime = 10
            Dim progressDialogFact As ESRI.ArcGIS.Framework.IProgressDialogFactory
            progressDialogFact = New ESRI.ArcGIS.Framework.ProgressDialogFactory
            progressDialog2 = progressDialogFact.Create(cancelTracker, 0)

            Dim title As String
            title = "dlgSpaRef_msg"
            ' The title and description are fixed key strings, shown as they are.
            With progressDialog2
                .CancelEnabled = True
                .Title = title
                .Description = "SaveAs_text"
                .Animation = ESRI.ArcGIS.Framework.esriProgressAnimationTypes.esriProgressSpiral
            End With

            Dim bContinue As Boolean = True
            ' Opening the writer creates or overwrites kmlPath with UTF-8 encoding. From here on
            ' the Catch must close it to release the file.
            kmlDoc = New XmlTextWriter(kmlPath, System.Text.Encoding.UTF8)

            ' create new xml 
            kmlDoc.Formatting = System.Xml.Formatting.Indented
            kmlDoc.WriteStartDocument()

            ' Kml
            kmlDoc.WriteStartElement("kml")
            ' The KML 2.2 namespace is written as a plain attribute on the root element.
            kmlDoc.WriteAttributeString("xmlns", "http://www.opengis.net/kml/2.2")

            ' start document element
            kmlDoc.WriteStartElement("Document")
            ' Document carries a fixed name, open flag and description, independent of the
            ' document name parameter.
            kmlDoc.WriteElementString("name", "Exported from LORBEVANExportToGoogleEarth")
            kmlDoc.WriteElementString("open", "1")
            kmlDoc.WriteElementString("description", "Google Earth export ")

            ' Write out the Schema
            Dim pSchemaDic As Dictionary(Of String, String)
            ' The default schema dictionary and the layer bag together decide the schema written.
            ' The style goes out before any feature so that features can refer to it.
            pSchemaDic = ArcMapHelper.GetDefaultSchema()
            ArcMapHelper.WriteKMLSchema(layerBag, kmlDoc, pSchemaDic)

            ArcMapHelper.WriteKMLStyle(layerBag, kmlDoc)

            Dim flyToAltitude As Double = 0.0
            Dim strAltitudeMode As String = String.Empty
            Dim strExtrudeFlag As String = "0"
            Dim strGroundFlag As String = "0"

            ' Only the medium option sets a fly-to altitude. layerZValue holds
            ' dFlyPosition.ToString() there, so e.g. 1500 round-trips to 1500.0; otherwise the
            ' altitude stays 0.
            If layerBag.layerZFrom = "obsc_Medium_Transparency" Then
                flyToAltitude = CDbl(layerBag.layerZValue)
            End If

            ' The high option, or any altitude setting other than the two known ones, uses the
            ' third mode and sets strGroundFlag. Clamped and relative set strExtrudeFlag only when
            ' extrusion is on.
            If layerBag.layerZFrom <> "obsc_High_Transparency" Then
                If layerBag.settingAltitude = "obsc_Clamped" Then
                    strAltitudeMode = "obsc_ClampLower"
                    If layerBag.bExtrude Then
                        strExtrudeFlag = "1"
                    End If
                ElseIf layerBag.settingAltitude = "obsc_Relative" Then
                    strAltitudeMode = "obsc_Weight"
                    If layerBag.bExtrude Then
                        strExtrudeFlag = "1"
                    End If
                Else
                    strAltitudeMode = "param_Folder_Name"
                    strGroundFlag = "1"
                End If
            Else
                strAltitudeMode = "param_Folder_Name"
                strGroundFlag = "1"
            End If

            Dim shapeFeature As IFeature
            Dim featureCount As Integer = 0

            ' iterate through layers features and write them to the document
            shapeFeatCursor = pFC.Search(Nothing, False)
            ' All features are written into one Folder named after the layer alias, closed by
            ' default.
            kmlDoc.WriteStartElement("Folder")
            kmlDoc.WriteElementString("name", layerBag.layerName)
            kmlDoc.WriteElementString("open", "0")

            ' The progressor's range is the feature count with no filter, and it advances one step
            ' per feature.
            Dim lFeatCount As Integer = pFC.FeatureCount(Nothing)
            Dim pStepProgressor As IStepProgressor = CType(progressDialog2, IStepProgressor)
            With pStepProgressor
                .MinRange = 0
                .MaxRange = lFeatCount
                .StepValue = 1
            End With

            Dim featurename As String = pFC.AliasName

            ' The cursor is non-recycling (Search(Nothing, False)), so each feature object handed
            ' to the writer is a separate instance.
            shapeFeature = shapeFeatCursor.NextFeature
            Do Until shapeFeature Is Nothing
                ' update the progress dialog
                pStepProgressor.Message = CStr(featureCount) & "pbFeat_msg" & CStr(lFeatCount) & "..."
                ' The step is taken before the cancel check. On cancel the loop just stops: the
                ' folder and document are closed, the file or archive is still produced with the
                ' features written so far, and the method returns True.
                bContinue = cancelTracker.Continue()

                ' increment step progressor
                pStepProgressor.Step()

                If Not bContinue Then
                    Exit Do
                End If

                ' Each feature is written with the shared altitude mode and flags, the
                ' decimal-place count and the WGS84 reference. An exception here goes to the Catch
                ' and the method returns False.
                ArcMapHelper.WriteKMLFeatures(shapeFeature, layerBag, kmlDoc, inIntDecimalPlaces, flyToAltitude, strAltitudeMode, strExtrudeFlag, strGroundFlag, featurename, spatRef)

                ' next feature
                shapeFeature = shapeFeatCursor.NextFeature
                ' featureCount is raised after writing, so the progress message shows how many
                ' features were finished before the current one.
                featureCount += 1
            Loop

            ' Close folder
            kmlDoc.WriteEndElement()

            ' close Document
            kmlDoc.WriteEndElement()

            ' flush to end of doc
            kmlDoc.Flush()
            ' The writer is closed before zipping, so doc.kml is complete on disk when it is added
            ' to the archive.
            kmlDoc.Close()

            'kmz
            If resultsExt = "KMZ" Then
                ' create kmlZip file
                Dim kmlZipFile As ESRI.ArcGIS.esriSystem.IZipArchive = New ESRI.ArcGIS.esriSystem.ZipArchive()
                ' CreateArchive targets resultsPath directly; Execute has already deleted any
                ' existing file there when overwrite was on.
                kmlZipFile.CreateArchive(resultsPath)
                kmlZipFile.AddFile(kmlPath)
                kmlZipFile.CloseArchive()
                ' delete temp kml file path folder
                My.Computer.FileSystem.DeleteDirectory(resultsFileLocation, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            ' Reached only on success. The dialog is hidden here or in the Catch, so it does not
            ' stay on screen in either case.
            progressDialog2.HideDialog()
            Return True
        Catch
            ' On failure the writer is closed so the partial file is not left locked. For KMZ
            ' output the temp folder is not removed on this path.
            If kmlDoc IsNot Nothing Then kmlDoc.Close()
            If progressDialog2 IsNot Nothing Then progressDialog2.HideDialog()
            Return False
        Finally
            ' The cursor is released even on failure. It may still be Nothing if the exception
            ' came before Search.
            ArcMapHelper.ReleaseObject(shapeFeatCursor)
        End Try
    End Function

#End Region

#Region "Property Functions"
    ''' <summary>
    ''' Maps a colour code to an RgbColor using VB's RGB function. The codes match the line and fill
    ''' colour domains of parameters 11 and 12.
    ''' </summary>
    Private Function getColor(ByVal value As String) As ESRI.ArcGIS.Display.IColor
        ' create the Color
        Dim pColor As IColor
        pColor = New RgbColor
        ' Each code gets a fixed colour; e.g. obsc_CyanLine gives RGB(0, 255, 255). Both re_Gray
        ' and any unrecognised or empty code give mid gray (128, 128, 128).
        If value = "re_White" Then
            pColor.RGB = RGB(255, 255, 255)
        ElseIf value = "re_Red" Then
            pColor.RGB = RGB(255, 0, 0)
        ElseIf value = "obsc_Green_Line" Then
            pColor.RGB = RGB(0, 255, 0)
        ElseIf value = "re_Blue" Then
            pColor.RGB = RGB(0, 0, 255)
        ElseIf value = "obsc_CyanLine" Then
            pColor.RGB = RGB(0, 255, 255)
        ElseIf value = "re_Magenta" Then
            pColor.RGB = RGB(255, 0, 255)
        ElseIf value = "obsc_Yellow_Line" Then
            pColor.RGB = RGB(255, 255, 0)
        ElseIf value = "re_Black" Then
            pColor.RGB = RGB(0, 0, 0)
        ElseIf value = "re_Gray" Then
            'Gray Color
            pColor.RGB = RGB(128, 128, 128)
        Else
            'Gray Color
            pColor.RGB = RGB(128, 128, 128)
        End If
        ' A new RgbColor is created on every call, so the line and fill colours in Execute are
        ' separate objects.
        Return pColor
    End Function

#End Region

End Class
End Namespace
