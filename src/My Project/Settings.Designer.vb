Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' The feed's base address; getJSONFromURL sends each request there.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("https://lscluster.hockeytech.com/feed/")>
        Public ReadOnly Property FeedURL() As String
            Get
                Return CType(Me("FeedURL"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.HockeyTechCMD.My.MySettings
            Get
                Return Global.HockeyTechCMD.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
