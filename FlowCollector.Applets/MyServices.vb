''' <summary>
''' The one instance that switches the user interface language of this process.
''' </summary>
Friend NotInheritable Class MyServices
    Private Shared ReadOnly m_Instance As New MyServices

    Public Shared Function GetInstance() As MyServices
        Return m_Instance
    End Function

    Public Sub ChangeUICulture(ByVal culture As String)
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(culture)
    End Sub
End Class
