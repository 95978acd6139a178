Imports System
Imports System.Collections
Imports App.GraphicElements

Namespace SelleNex
<System.ComponentModel.RunInstaller(True)> Public Class GWInstaller
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    Public Sub New()
		MyBase.New
		InitializeComponent
	End Sub

	'Component overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
            If disposing AndAlso Not Components Is Nothing Then
                Components.Dispose()
            End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Component Designer
	Private Components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Components = New System.ComponentModel.Container
	End Sub

#End Region

	Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
		MyBase.Install(stateSaver)
		Dim reg As New System.Runtime.InteropServices.RegistrationServices
		' SetCodeBase records this assembly's file location in its COM registration, so COM
		' clients can load it from the install folder.
		Dim bRegsiterResult As Boolean = reg.RegisterAssembly(Me.GetType.Assembly, System.Runtime.InteropServices.AssemblyRegistrationFlags.SetCodeBase)
		Dim hostVersion As String = ArcMapHelper.GetHostVersion()
		Dim hostFolder As String = ArcMapHelper.GetHostFolder()
		Dim MapApp As String
		' Left returns the whole string when it is shorter than four characters, so a short value
		' passes through unchanged.
		Dim version As String = Left(ArcMapHelper.GetHostVersion(), 4)
		If hostFolder = StringTable.aju(74035) Then
			MapApp = StringTable.aju(238334)
		Else
			MapApp = hostFolder & StringTable.aju(238445)
		End If
		Dim codebase As String = Me.GetType.Assembly.Location
		' The tool receives the installed assembly path; Uninstall builds the same argument with a
		' different middle segment.
		Dim Arguments As String = StringTable.aju(238482) & version & StringTable.aju(238511) & codebase & StringTable.aju(70746)

		' Install returns once the tool has run.
		Using aa As Process = Process.Start(MapApp, Arguments)
			aa.WaitForExit()
		End Using
	End Sub

	Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
		MyBase.Uninstall(savedState)
		Dim reg As New System.Runtime.InteropServices.RegistrationServices
		Dim bUnRegResult As Boolean = reg.UnregisterAssembly(Me.GetType.Assembly)
		Dim hostVersion As String = ArcMapHelper.GetHostVersion()
		Dim hostFolder As String = ArcMapHelper.GetHostFolder()
		Dim MapApp As String
		Dim version As String = Left(ArcMapHelper.GetHostVersion(), 4)
		If hostFolder = StringTable.aju(74035) Then
			MapApp = StringTable.aju(238334)
		Else
			MapApp = hostFolder & StringTable.aju(238445)
		End If
		Dim codebase As String = Me.GetType.Assembly.Location
		' Uses the same assembly path as Install so the tool removes the entry that Install added.
		Dim Arguments As String = StringTable.aju(238482) & version & StringTable.aju(238522) & codebase & StringTable.aju(70746)

		' The tool must finish before the installer removes this assembly.
		Using aa As Process = Process.Start(MapApp, Arguments)
			aa.WaitForExit()
		End Using
	End Sub

End Class
End Namespace
