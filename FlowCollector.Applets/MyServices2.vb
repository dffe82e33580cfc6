''' <summary>
''' The one instance that switches the user interface language of this process.
''' </summary>
Friend NotInheritable Class MyServices2
    Private Shared ReadOnly m_Instance As New MyServices2

    Public Shared Function GetXInstance() As MyServices2
        Return m_Instance
    End Function

    Public Sub ChangeUICulture(ByVal culture As String)
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(culture)
    End Sub
End Class
