Namespace My

    ''' <summary>
    ''' The program's user settings: its port settings.
    ''' </summary>
    <Global.System.Configuration.SettingsProvider(GetType(Global.System.Configuration.LocalFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property UpdateSettings() As Boolean
            Get
                Return CType(Me("UpdateSettings"), Boolean)
            End Get
            Set(value As Boolean)
                Me("UpdateSettings") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property PortConfig() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("PortConfig"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set(value As Global.System.Collections.Specialized.StringCollection)
                Me("PortConfig") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.RobotControl.My.MySettings
            Get
                Return Global.RobotControl.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
