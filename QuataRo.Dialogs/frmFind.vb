' Adds empty members to the find dialog; its search work comes from handlers attached elsewhere.
Imports System.Windows.Forms

Partial Public Class frmFind

    Public Overloads Sub ShowDialogTextBox(ByVal textbox As System.Windows.Forms.TextBox)

    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click

    End Sub
End Class
