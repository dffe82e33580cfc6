'''<summary>
'''  Strongly typed accessor for the message texts in MessageText.resx.
'''</summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module MessageText

    Private resourceMan As Global.System.Resources.ResourceManager

    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Dialogs.MessageText", GetType(MessageText).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend ReadOnly Property LangRtfFind() As String
        Get
            Return ResourceManager.GetString("LangRtfFind")
        End Get
    End Property
End Module
