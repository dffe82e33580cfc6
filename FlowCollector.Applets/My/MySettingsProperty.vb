Namespace My
    ''' <summary>My.Settings: the project's settings instance.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.FlowCollector.Applets.My.MySettings
            Get
                ' The same shared Default instance is returned on every call, so all My.Settings
                ' reads and writes go to one settings object.
                Return Global.FlowCollector.Applets.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
