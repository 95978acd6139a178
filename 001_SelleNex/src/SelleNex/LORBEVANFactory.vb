' Exposes two geoprocessing tools to ArcGIS through a COM-visible function factory. COM
' registration adds the class to the geoprocessing factory category; ArcGIS then asks it for tool
' names and, by name string, for tool objects. GetFunction, GetFunctionName and GetFunctionNames
' must all agree on the same two tools, so adding a tool means updating all three.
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
<Guid("88CFD6D9-325D-4fc9-8FBD-4887B006EB92")> _
<ComVisible(True)> _
Public Class LORBEVANFactory
    Implements IGPFunctionFactory
    ' Register function to register the GP Functions with ArcGIS Runtimes
    <ComRegisterFunction()> _
    Private Shared Sub Reg(regKey As [String])

        GPFunctionFactories.Register(regKey)
    End Sub

    ' Unregister function to unregister the GP Functions with ArcGIS Runtimes
    <ComUnregisterFunction()> _
    Private Shared Sub Unreg(regKey As [String])

        GPFunctionFactories.Unregister(regKey)
    End Sub

    Public ReadOnly Property [Alias]() As String Implements IGPFunctionFactory.Alias
        Get
            Return "NorlaTros2"
        End Get
    End Property
    Public ReadOnly Property CLSID() As UID Implements IGPFunctionFactory.CLSID
        Get
            Dim uid As UID = New UIDClass()
            ' The "B" format yields the braced GUID string taken from the Guid attribute, so the
            ' reported CLSID matches the registered class.
            uid.Value = Me.[GetType]().GUID.ToString("B")
            Return uid
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements IGPFunctionFactory.Name
        Get
            Return "NorlaTros2"
        End Get
    End Property

    Public Function GetFunction(Name As String) As IGPFunction Implements IGPFunctionFactory.GetFunction
        Dim gpFun As IGPFunction = Nothing
        ' Any unrecognised name falls through to Nothing rather than raising an error.
        Select Case Name
            Case "ExportToGoogleEarth"
                ' A new tool object is created on every call; none is cached.
                gpFun = New LORBEVANExportToGoogleEarth()
            Case "FieldMarkDuplicates"
                gpFun = New LORBEVANFieldMarkDuplicates()
            Case Else
                gpFun = Nothing
        End Select
        Return gpFun
    End Function
    Public Function GetFunctionEnvironments() As IEnumGPEnvironment Implements IGPFunctionFactory.GetFunctionEnvironments
        ' Returning Nothing means the factory declares no environments of its own for its tools.
        Return Nothing
    End Function
    Public Function GetFunctionName(Name As String) As IGPName Implements IGPFunctionFactory.GetFunctionName
        Dim fname As IGPName = Nothing
        Select Case Name
            Case "ExportToGoogleEarth"
                ' Each integer argument here must match the one passed for the same tool in
                ' GetFunctionNames.
                fname = CType(GPNameFactory.CreateFunctionName(84), IGPName)
            Case "FieldMarkDuplicates"
                fname = CType(GPNameFactory.CreateFunctionName(145), IGPName)
            Case Else
                fname = Nothing
        End Select
        Return fname
    End Function
    Public Function GetFunctionNames() As IEnumGPName Implements IGPFunctionFactory.GetFunctionNames
        ' The enumeration is filled through its IArray interface, then cast back to the
        ' enumeration type callers expect.
        Dim names As IArray = New EnumGPNameClass()
        names.Add(GPNameFactory.CreateFunctionName(84))
        names.Add(GPNameFactory.CreateFunctionName(145))
        Return DirectCast(names, IEnumGPName)
    End Function
End Class
End Namespace
