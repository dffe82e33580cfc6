Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New Global.DialogsDemo.DemoForm
        End Sub
    End Class
End Namespace
