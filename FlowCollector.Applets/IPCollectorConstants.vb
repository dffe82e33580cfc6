''' <summary>
''' Tree keys, option names, toolbar keys and link data of the collector settings page.
''' </summary>
Public Module IPCollectorConstants
    ''' <summary>
    ''' Being Const, each value is copied into every assembly that uses it at compile time, so a
    ''' change here needs those assemblies rebuilt.
    ''' </summary>
    Public Const c_CollectorIPRoot As String = "COLLECTOR"
    Public Const c_CollectorIPKey As String = "IPCOLLECTOR"
    Public Const c_CollectorEdition As String = "Edition"
    Public Const c_CollectorIPCfg As String = "IP collector configuration"
    Public Const c_CollectorIPCfgTitle As String = "SERVICE_"
    ''' <summary>
    ''' As text this is not an extension of the previous title: "SERVICEINFO_" does not start with
    ''' "SERVICE_".
    ''' </summary>
    Public Const c_CollectorIPCfgTitleExtended As String = "SERVICEINFO_"
    Public Const c_UIConfigFolder As String = "UIConfig"
    Public Const c_IPCollectorSplitKey As String = "IPSPLIT"
    Public Const c_IPCollectorSaveKey As String = "IPSAVE"
    Public Const c_IPCollectorResetKey As String = "IPRESET"
    Public Const c_IPCollectorSvcMore As String = "MORE"
    Public Const c_IPCollectorSvcStart As String = "START"
    Public Const c_IPCollectorSvcStop As String = "STOP"
End Module
