Imports QuataRo.Controls.IPAddressEditor
Imports QuataRo.Dialogs
Imports QuataRo.Dialogs.vDialog
Imports QuataRo.Dialogs.SQLConnect

''' <summary>
''' Shows the dialog libraries once each: an address box, the find dialog over a text, a VDialog and the SQL connect dialog.
''' </summary>
Public Class DemoForm
    Inherits Form

    Private ReadOnly txtAddress As New TextBoxIP With {.Location = New Point(80, 12), .Size = New Size(160, 20)}
    Private ReadOnly txtText As New RichTextBox With {.Location = New Point(12, 44), .Size = New Size(416, 180),
        .Text = "The find dialog searches this text." & vbLf & "Search up or down, from the top, with match case or whole word."}
    ''' <summary>
    ''' The finder wraps the rich text box created just above; it is disposed on FormClosed, since
    ''' it is not one of the form's controls.
    ''' </summary>
    Private ReadOnly finder As New RichTextBoxFinder(txtText)

    Public Sub New()
        Text = "Dialogs demo"
        ClientSize = New Size(440, 268)
        Dim cmdCheck As New Button With {.Text = "Check", .Location = New Point(248, 10)}
        Dim cmdFind As New Button With {.Text = "Find...", .Location = New Point(12, 234)}
        ' IsValid is read at click time, once for the message and once for the icon, so an
        ' incomplete address gives a warning and a complete one information.
        AddHandler cmdCheck.Click, Sub() VDialog.Show(If(txtAddress.IsValid, "The address is complete.", "The address is not complete."),
                                                      Text, MessageBoxButtons.OK, If(txtAddress.IsValid, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        AddHandler cmdFind.Click, Sub() finder.Show(Me)
        Dim cmdConnect As New Button With {.Text = "Connect...", .Location = New Point(100, 234)}
        AddHandler cmdConnect.Click, Sub()
                                         ' The first command-line argument, if given, becomes the
                                         ' Data Source; otherwise the loopback address with port
                                         ' 1433 is used, in SqlClient's host,port form.
                                         Using dlg As New SQLConnectDialog("Data Source=" & If(My.Application.CommandLineArgs.Count > 0, My.Application.CommandLineArgs(0), "127.0.0.1,1433"))
                                             ' Only an OK result shows the built connection
                                             ' string; the Using disposes the dialog on either
                                             ' result.
                                             If dlg.ShowDialog(Me) = DialogResult.OK Then VDialog.Show(dlg.ConnectionInfo.ConnectionString, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                         End Using
                                     End Sub
        AddHandler FormClosed, Sub() finder.Dispose()
        ' The controls are added last, after the fields have been built, so the finder already
        ' holds txtText.
        Controls.AddRange(New Control() {New Label With {.Text = "Address:", .Location = New Point(12, 15), .AutoSize = True}, txtAddress, cmdCheck, txtText, cmdFind, cmdConnect})
    End Sub
End Class
