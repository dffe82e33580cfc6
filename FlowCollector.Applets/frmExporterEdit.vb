''' <summary>
''' Limits the address box to characters an IP address can contain and enables OK only while the
''' text parses as an IP address.
''' </summary>
Public Class frmExporterEdit

    Private Sub KeyPressCapturer(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddress.KeyPress

        ' Digits and uppercase A–Z pass. Everything else is blocked unless a later check re-allows
        ' it, as with backspace, "." and ":". Lowercase letters stay blocked.
        If Asc(e.KeyChar) < &H30 OrElse Asc(e.KeyChar) > &H39 Then
            If e.KeyChar > "Z" OrElse e.KeyChar < "A" Then
                e.Handled = True
            End If
        End If

        If Asc(e.KeyChar) = &H8 Then
            e.Handled = False
        End If

        If e.KeyChar = "." OrElse e.KeyChar = ":" Then
            e.Handled = False
        End If

    End Sub


    ''' <summary>
    ''' No Handles clause, so this runs only if wired elsewhere.
    ''' </summary>
    Private Sub SelectAllAddress(ByVal sender As Object, ByVal e As System.EventArgs)

        txtAddress.SelectAll()

    End Sub

    Private Sub txtCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAddress.TextChanged

        Dim dummy As System.Net.IPAddress = System.Net.IPAddress.Any

        cmdOK.Enabled = System.Net.IPAddress.TryParse(txtAddress.Text, dummy)

    End Sub

    ''' <summary>The binding source the address and description boxes are bound to.</summary>
    Public Function GetDataItemSource() As BindingSource
        Return DataItem
    End Function
End Class
