Public Class TextBoxIPTests
    <Fact>
    Public Sub CompleteAddressIsValid()
        Dim box As New QuataRo.Controls.IPAddressEditor.TextBoxIP()
        box.Text = "192.168.1.10"
        Assert.True(box.IsValid)
    End Sub
End Class
