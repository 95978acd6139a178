Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports Microsoft.VisualBasic.CallType
Imports App.GraphicElements

Namespace SelleNex
<ProgId("VelriVan.CYVOVOCommand"), ComClass("2258066f-27c7-4cc4-8ffc-d321a661dc6a", CYVOVOCommand.InterfaceId, CYVOVOCommand.EventsId)> _
Public NotInheritable Class CYVOVOCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    Implements ESRI.ArcGIS.SystemUI.IToolControl


#Region "COM GUIDs"
    Public Const ClassId As String = "2258066f-27c7-4cc4-8ffc-d321a661dc6a"
    Public Const InterfaceId As String = "b3e4613e-87e5-4606-9824-8af44a15f8be"
    Public Const EventsId As String = "eb7e279d-f3ea-4d3e-830c-25858c3731c2"
#End Region

    Private m_application As ESRI.ArcGIS.Framework.IApplication
    Public Sub New()
        Application.DoEvents()

        MyBase.m_category = gc_commandCat ' localizable text 
        MyBase.m_caption = gc_commandCat  'localizable text
        MyBase.m_message = gc_groupMessage 'localizable text 
        MyBase.m_toolTip = gc_groupMessage  'localizable text 
        MyBase.m_name = gc_ButtonName   'unique id, non-localizable 

    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunctionAttribute(), _
     ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support 
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call 

    End Sub

    <ComUnregisterFunctionAttribute(), _
     ComVisibleAttribute(False)> _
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

    ''' <summary>
    ''' Unlike the other commands, OnCreate has no registration check; that check is made in hWnd
    ''' instead.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        If hook Is Nothing Then
            Return
        End If
        m_application = hook
        SharedState.MxApplication = hook

        ' Hooks other than IMxApplication leave the command disabled.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            Dim blnResult As Boolean = False
            'Check if the workspace is edit enabled
            Dim sEdit As String = LicenseStore.gf_WorkspaceEdited()
            If sEdit = String.Empty Then
                blnResult = LicenseStore.gf_WorkspaceList()
                If blnResult Then
                    m_enabled = True
                Else
                    m_enabled = False
                End If
            Else
                m_enabled = True
            End If

        Else
            m_enabled = False

        End If
    End Sub

    Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
        Get

            ArcMapHelper.InitControlCheck()

            ' InitControlCheck must run first. When this sum is not 10, returning 0 gives the host
            ' no window handle, so no control is shown.
            If 2 * CheckValues.gv_ControlCheck(5) + CheckValues.gv_ControlCheck(2) + CheckValues.gv_ControlCheck(9) <> 10 Then
                Return 0
            End If

            Dim iFormHandle As Integer = SharedState.CommandForm.Handle.ToInt32
            ' The handle returned belongs to the drop-down button, not to the form that contains
            ' it, so the button is the control placed on the toolbar.
            Return SharedState.CommandForm.btnDropDown.Handle.ToInt32
        End Get
    End Property

    ''' <summary>
    ''' The control accepts only toolbars, so it cannot be dropped onto menus or context menus.
    ''' </summary>
    Friend Function OnDrop(ByVal barType As esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
        'Return true if your control has been drop on the specified CommandBar, 
        'false otherwise 
        Return barType = esriCmdBarType.esriCmdBarTypeToolbar
    End Function

    Sub OnFocus(ByVal complete As ICompletionNotify) Implements IToolControl.OnFocus

    End Sub
    ''' <summary>
    ''' This always reports enabled, so the m_enabled value set in OnCreate does not affect this
    ''' property.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub OnClick()

    End Sub


End Class
End Namespace
