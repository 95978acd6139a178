' Adds a COM-registered ArcMap toolbar command whose click opens the btnSaveToFile form as a modal
' dialog. Shared COM hooks add or remove the class's CLSID key in the ArcMap commands category
' when the assembly is registered or unregistered. OnCreate receives the host application and sets
' whether the command is enabled. OnClick builds a fresh form on each click, lets
' ArcMapHelper.SetFormPosition move it into the working area, and disposes it once the dialog
' closes.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports App.GraphicElements


Namespace SelleNex
	<ComClass("ED1CAC19-15D2-4912-9271-5EEC6B6C2396", "6B1BCD13-FEB9-4176-B4B4-D5641C1DE94D", "1076D69D-2BCE-4c7c-947C-71DC7C96DE9D"), ProgId("VelriVan.CYVOVOViewlog")> _
	Public NotInheritable Class CYVOVOViewlog
		Inherits BaseCommand

		#Region "COMClassItem Class Factory"
		''' <summary>
		''' These constants repeat the GUIDs in the ComClass attribute above, and registration keys
		''' on the type's GUID, so a change to one must be made in both places.
		''' </summary>
		Public Const ClassId As String = "ED1CAC19-15D2-4912-9271-5EEC6B6C2396"
		Public Const InterfaceId As String = "6B1BCD13-FEB9-4176-B4B4-D5641C1DE94D"
		Public Const EventsId As String = "1076D69D-2BCE-4c7c-947C-71DC7C96DE9D"

		#Region "Registration"
		<ComRegisterFunction(), ComVisible(False)> _
		Public Shared Sub RegisterFunction(ByVal registerType As Type)
			ArcGISCategoryRegistration(registerType)
		End Sub

		<ComUnregisterFunction(), ComVisible(False)> _
		Public Shared Sub UnregisterFunction(ByVal registerType As Type)
			ArcGISCategoryUnregistration(registerType)
		End Sub

		Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
			' registerType.GUID comes from the class's COM identity, so the key takes the form
			' CLSID\{ClassId}.
			Dim thisRegKey As String = String.Format("CLSID\{0}", registerType.GUID)

			MxCommands.Register(thisRegKey)
		End Sub

		Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
			Dim thisRegKey As String = String.Format("CLSID\{0}", registerType.GUID)

			MxCommands.Unregister(thisRegKey)
		End Sub
		#End Region
		#End Region

		Private m_app As IApplication

		Public Sub New()
			' Caption, message and tooltip all read entry 9 of the shared text table, which yields
			' "View the log".
			MyBase.m_category = "ET GeoWizards"

			MyBase.m_caption = ETSharedFunctions.CYVOVOCommandsTooltips(9)
			MyBase.m_message = ETSharedFunctions.CYVOVOCommandsTooltips(9)
			MyBase.m_toolTip = ETSharedFunctions.CYVOVOCommandsTooltips(9)
			MyBase.m_name = "VelriVan.CYVOVOViewlog"
		End Sub

		Public Overrides Sub OnCreate(ByVal hook As Object)
			If Not hook Is Nothing Then
				m_app = CType(hook, IApplication)
				
				'Disable if it is not ArcMap
				If TypeOf hook Is IMxApplication Then
					MyBase.m_enabled = True
				Else
					MyBase.m_enabled = False
				End If
			End If
		End Sub

		Public Overrides Sub OnClick()
			Dim bts As New btnSaveToFile
			Dim X As Integer
			Dim Y As Integer
			Dim w As Integer
			Dim h As Integer
			Dim setxy As Boolean

			' A new form is created on every click, so each dialog starts from the form's default
			' state.
			If Not bts Is Nothing And Not bts.IsDisposed Then
				'Get current width/height of the form
				w = bts.Width
				h = bts.Height
				
				'Check if form is out of current working area and get new X,Y coordinates
				'for the form. New coordinates are set by ref to X and Y
				setxy = ArcMapHelper.SetFormPosition(X, Y, w, h)
				If setxy Then
					bts.Left = X
					bts.Top = Y
				End If

				' ShowDialog blocks until the form closes, and a form shown this way is not
				' disposed on close, so Dispose here releases it before the method returns.
				bts.ShowDialog()
				bts.Dispose()
			End If
		End Sub

	End Class
End Namespace
