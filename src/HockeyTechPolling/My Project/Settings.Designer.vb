Namespace My

    ' The window's own settings; the rest of MySettings is in src/My Project/Settings.Designer.vb.
    Partial Friend NotInheritable Class MySettings

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property APIKey() As String
            Get
                Return CType(Me("APIKey"), String)
            End Get
            Set
                Me("APIKey") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LeagueID() As String
            Get
                Return CType(Me("LeagueID"), String)
            End Get
            Set
                Me("LeagueID") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property TeamID() As String
            Get
                Return CType(Me("TeamID"), String)
            End Get
            Set
                Me("TeamID") = Value
            End Set
        End Property
    End Class
End Namespace
