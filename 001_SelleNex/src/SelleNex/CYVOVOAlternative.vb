Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CallType
Imports App.GraphicElements
Namespace SelleNex
<ProgId("VelriVan101.CYVOVOAlternative")> _
<ComClass(CYVOVOAlternative.ClassId, CYVOVOAlternative.InterfaceId, CYVOVOAlternative.EventsId)> _
Public NotInheritable Class CYVOVOAlternative
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand


#Region "COM GUIDs"
    Public Const ClassId As String = "9f5c3fb7-9516-46eb-b470-1c8f5f2efc31"
    Public Const InterfaceId As String = "b08562a2-6ba8-4075-9a83-7604af2ca88a"
    Public Const EventsId As String = "9f4ad5ef-cbcb-43fc-b666-43ad45a89948"
#End Region

    Private m_application As ESRI.ArcGIS.Framework.IApplication


    Public Sub New()

        Application.DoEvents()

        MyBase.m_category = gc_commandCat ' localizable text 
        MyBase.m_caption = gc_ethnicCompositionCheckTitleCmd  'localizable text
        MyBase.m_message = gc_groupMessage 'localizable text 
        MyBase.m_toolTip = gc_groupMessage  'localizable text 
        MyBase.m_name = gc_checkEthnicComposition   'unique id, non-localizable 
        'Read the icon set from the resources
        MyBase.m_bitmap = ImageResources.cyvovo_small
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
        CheckValues.Init_Check()

        'Process the code only when registered
        If 2 * CheckValues.gv_FctCheck(5) + CheckValues.gv_FctCheck(2) + CheckValues.gv_FctCheck(9) + 2 * CheckValues.gv_FctCheck(8) <> 28 Then
            m_enabled = False
            Exit Sub
        End If

        If Not hook Is Nothing Then
            m_application = hook
            ' This command and CYVOVOCommand both store the hook in SharedState, so whichever is
            ' created last owns the shared reference.
            SharedState.MxApplication = hook

            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                Dim blnResult As Boolean = False
                'Check if the workspace is edit enabled
                Dim sEdit As String = LicenseStore.gf_WorkspaceEdited()
                ' A non-empty result enables the command at once; only an empty result falls back
                ' to gf_WorkspaceList, whose False result disables it.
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
        End If
    End Sub

    Public Overrides Sub OnClick()
        Try

            Dim frmCheck As EditDialog
            Dim pEd As ESRI.ArcGIS.Editor.IEditor
            pEd = ArcMapHelper.gf_AccessEditor()
            ' The check dialog is refused while an edit session is active, and the user is told
            ' why instead.
            If pEd.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                MsgBox(gc_notAvailableDuringEdit, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            frmCheck = New EditDialog
            'Check if the dialog is open
            If Not frmCheck Is Nothing And Not frmCheck.Disposing Then
                ' ShowDialog is modal, so OnClick returns only after the dialog closes.
                frmCheck.ShowDialog()
                frmCheck.Dispose()
            End If
        Catch ex As System.Exception
            ' Any failure, including a null editor from gf_AccessEditor, ends here with a message
            ' box rather than reaching the host.
            MsgBox(Err.Description & gc_unexpectedError)

        End Try
    End Sub

End Class
End Namespace
