Namespace My
''' <summary>
''' The plug-in's settings (SettingsAccessor.Settings). It keeps none of its own yet.
''' </summary>
Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

End Class
End Namespace
