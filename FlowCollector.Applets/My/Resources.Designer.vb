Option Strict On
Option Explicit On

Namespace My.Resources
    '''<summary>The project's plain texts: config file and service name formats, the save error message.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FlowCollector.Applets.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>The collector's config file for an edition, e.g. fc_Asia.xml.</summary>
        Friend ReadOnly Property CollectorFileName() As String
            Get
                Return ResourceManager.GetString("CollectorFileName")
            End Get
        End Property

        '''<summary>The collector's service name for an edition.</summary>
        Friend ReadOnly Property CollectorServiceName() As String
            Get
                Return ResourceManager.GetString("CollectorServiceName")
            End Get
        End Property

        Friend ReadOnly Property ErrorMessage() As String
            Get
                Return ResourceManager.GetString("ErrorMessage")
            End Get
        End Property
    End Module
End Namespace
