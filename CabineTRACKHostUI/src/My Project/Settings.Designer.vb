' The stored settings (Settings.settings): DBConnString holds the connection string, encrypted. The
' settings that ship with the program are application-scoped: Mono's provider would write the user-scoped
' ones that keep their defaults back as blanks.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("False")>
        Public Property IsUpgraded As Boolean
            Get
                Return CType(Me("IsUpgraded"), Boolean)
            End Get
            Set(value As Boolean)
                Me("IsUpgraded") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public Property IsClosingState As String
            Get
                Return CType(Me("IsClosingState"), String)
            End Get
            Set(value As String)
                Me("IsClosingState") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("hr42KXl6e6x9Hvwi54cJ/7JZlIygIXFk9z+4m9lepu/k+nLU9pjSpGISnqov7r3l8PLpiMvWGoNCODKCDsIKnFPDEZlxKd+xRAn9MJ6Van4S/rYPu4DuAlFuALHOzYQv6H72JUm5JFZ0Fe5RqKEXZ2c4SwpSehM8lwgf67Vt+/Fll1WPRWRhNg==")>
        Public ReadOnly Property DBConnString As String
            Get
                Return CType(Me("DBConnString"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("NetTcpBinding_ICabineTRACKHostService")>
        Public ReadOnly Property CoreEndpointName As String
            Get
                Return CType(Me("CoreEndpointName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("NetTcpBinding_ICabineTRACKMonitorService")>
        Public ReadOnly Property CoreMonitorEndpointName As String
            Get
                Return CType(Me("CoreMonitorEndpointName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public ReadOnly Property BrokerUsername As String
            Get
                Return CType(Me("BrokerUsername"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public ReadOnly Property BrokerPassword As String
            Get
                Return CType(Me("BrokerPassword"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
