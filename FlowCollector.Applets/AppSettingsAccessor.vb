''' <summary>
''' Returns the shared default MySettings instance, giving all callers one settings object.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module AppSettingsAccessor

    Friend Function GetSettings() As My.MySettings
        Return My.MySettings.Default
    End Function
End Module
