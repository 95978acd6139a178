Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CallType
Imports App.GraphicElements
Namespace SelleNex
''' <summary>
''' The Guid here must stay identical to ClassId below, and the class must keep BaseCommand as its
''' base, or ArcMap will no longer find the command under its registered identity.
''' </summary>
<ProgId("VelriVan.CYVOVOAbout"), ComClass("ac658b72-0dbd-43cc-9e19-0a49915cfa83", CYVOVOAbout.InterfaceId, CYVOVOAbout.EventsId)> _
Public NotInheritable Class CYVOVOAbout
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "ac658b72-0dbd-43cc-9e19-0a49915cfa83"
    Public Const InterfaceId As String = "20b43b78-9aa5-46b1-81d8-331651e945d5"
    Public Const EventsId As String = "12043a94-3017-4c63-a5f7-4c33491d12fa"
#End Region

    Private m_application As ESRI.ArcGIS.Framework.IApplication

    Public Sub New()

        MyBase.m_category = gc_commandCat ' localizable text 
        MyBase.m_caption = gc_ProductAbout  'localizable text
        MyBase.m_message = gc_ProductAbout 'localizable text 
        MyBase.m_toolTip = gc_ProductAbout  'localizable text 
        MyBase.m_name = gc_aboutName   'unique id, non-localizable 
        
    End Sub

#Region "COM Registration Function(s)"
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute(), _
     System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support 
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call 

    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute(), _
     System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support 
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call 

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Registration and unregistration build the key from the same format string and GUID, so
        ' the two methods must change together or unregistering will leave the old entry behind.
        Dim regKey As String = String.Format(gc_regkeyName, registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(gc_regkeyName, registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        
        ' Init_Check must run before gv_FctCheck is read, because the sum below depends on the
        ' values it sets.
        CheckValues.Init_Check()
        'Process the code only when registered
        If 2 * CheckValues.gv_FctCheck(5) + CheckValues.gv_FctCheck(2) + CheckValues.gv_FctCheck(9) + 2 * CheckValues.gv_FctCheck(8) <> 28 Then
            ' When the weighted check sum is not 28, the command stays disabled and m_application
            ' is never assigned.
            m_enabled = False
            Exit Sub
        End If
        ' A Nothing hook leaves m_enabled at whatever the base class set.
        If Not hook Is Nothing Then
            m_application = hook

            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If

        End If
        
    End Sub

    Public Overrides Sub OnClick()
        Dim iLeft, iTop As Integer
        Dim x, y As Integer
        Dim blnFits As Boolean

        Dim s_Localcode As String
        Dim s_Version As String

        Dim sUserName As String = String.Empty
        Dim sOrgName As String = String.Empty


        ' A new InfoDialog is built on every click, so the ".1.1" suffix is appended only once per
        ' display.
        With New InfoDialog
            If RuntimeFlags.gv_AddinInUse Then
                s_Localcode = LicenseStore.ReadSetting(StringTable.GetString(64))
                s_Version = LicenseStore.ReadSetting(StringTable.GetString(81))

                .lblVersion.Text = .lblVersion.Text & ".1.1"

                .lblOrganization.Visible = False
                .TextBox1.Visible = False
                .lblWarning.Visible = False

                'Check if the code is numeric
                If Not IsNumeric(s_Localcode) Then
                    ' CInt below would throw on a non-numeric setting, so any such value is
                    ' replaced with "0".
                    s_Localcode = "0"
                End If
                If ConfigReader.CheckTab(ConfigReader.FixTab(gc_productName, StringTable.GetString(175), s_Version, CInt(s_Localcode))) Then
                    .lblMVP.Text = StringTable.GetString(184)
                Else
                    .lblMVP.Text = StringTable.GetString(257)
                End If
            Else
                'Load the registry saved user-data
                ConfigReader.GetProductData(sUserName, sOrgName)
                ' In this branch the name labels and warning are shown; the other branch hides
                ' them, so both must set Visible explicitly.
                .lblOrganization.Text = sUserName
                .TextBox1.Text = sOrgName
                .lblMVP.Text = StringTable.GetString(282)
                .lblOrganization.Visible = True
                .TextBox1.Visible = True
                .lblWarning.Visible = True
            End If

            x = .Width
            y = .Height

            blnFits = ArcMapHelper.SetFormPosition(iLeft, iTop, x, y)

            ' The computed position is applied only when SetFormPosition reports that the form
            ' fits; otherwise the form keeps its designed position.
            If blnFits Then
                .Left = iLeft
                .Top = iTop
            End If
            .ShowDialog()
            .Dispose()
        End With

    End Sub



End Class
End Namespace
