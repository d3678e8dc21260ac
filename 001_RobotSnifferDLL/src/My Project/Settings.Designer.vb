Namespace My

    ''' <summary>
    ''' The sniffer's user settings: its port settings and the last two ports it used.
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

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPortName1() As String
            Get
                Return CType(Me("LastPortName1"), String)
            End Get
            Set(value As String)
                Me("LastPortName1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPortName2() As String
            Get
                Return CType(Me("LastPortName2"), String)
            End Get
            Set(value As String)
                Me("LastPortName2") = value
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
        Friend ReadOnly Property Settings() As Global.RobotSnifferDLL.My.MySettings
            Get
                Return Global.RobotSnifferDLL.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
