' The program's one user setting, the serial port's name, kept by the framework's settings store.
Namespace My
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        Public Shared ReadOnly Property [Default] As MySettings = Synchronized(New MySettings())

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("COM1")>
        Public Property PortName As String
            Get
                Return Me("PortName")
            End Get
            Set(value As String)
                Me("PortName") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
