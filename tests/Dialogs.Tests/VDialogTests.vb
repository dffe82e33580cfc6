Imports QuataRo.Dialogs.vDialog

Public Class VDialogTests
    ''' <summary>Shows the dialog while a timer hands the open dialog to act, so the test never waits on a user.</summary>
    Private Function ShowAndDo(ByVal buttons As MessageBoxButtons, ByVal act As Action(Of Form)) As DialogResult
        Using tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick, Sub()
                                     tmr.Stop()
                                     act(Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "vdlg"))
                                 End Sub
            tmr.Start()
            Return VDialog.Show("Go on?", "vdlg", buttons, MessageBoxIcon.Question)
        End Using
    End Function

    <Fact>
    Public Sub ShowGivesTheClickedButtonsResult()
        Assert.Equal(DialogResult.No, ShowAndDo(MessageBoxButtons.YesNoCancel, Sub(f) f.Controls.OfType(Of Button)().Single(Function(b) b.Text = "No").PerformClick()))
    End Sub
End Class
