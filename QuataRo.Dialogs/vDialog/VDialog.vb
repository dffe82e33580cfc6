Namespace vDialog
''' <summary>
''' A message box built from VDialogButtons: the buttons of a MessageBoxButtons set, the icon and its
''' sound.
''' </summary>
Public NotInheritable Class VDialog

    ''' <summary>
    ''' The class has no public constructor and is used only through the shared Show.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shows the dialog modally. The first button is the default; Escape gives Cancel where the set
    ''' has it, else the single button.
    ''' </summary>
    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        ' The array order is the left-to-right order of the buttons, and its first entry becomes
        ' the accept button; OK and any set not listed give a single OK button.
        Dim results As VDialogResult()
        Select Case buttons
            Case MessageBoxButtons.OKCancel : results = {VDialogResult.OK, VDialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : results = {VDialogResult.Abort, VDialogResult.Retry, VDialogResult.Ignore}
            Case MessageBoxButtons.YesNoCancel : results = {VDialogResult.Yes, VDialogResult.No, VDialogResult.Cancel}
            Case MessageBoxButtons.YesNo : results = {VDialogResult.Yes, VDialogResult.No}
            Case MessageBoxButtons.RetryCancel : results = {VDialogResult.Retry, VDialogResult.Cancel}
            Case Else : results = {VDialogResult.OK}
        End Select

        ' MessageBoxIcon.None matches no case, so the form gets no picture and plays the default
        ' sound; Hand and Stop share Error's value, Asterisk shares Information's and Exclamation
        ' shares Warning's, so those hit the same cases.
        Dim image As Icon = Nothing
        Dim sound As ISound = VDialogSound.Default
        Select Case icon
            Case MessageBoxIcon.Error : image = SystemIcons.Error : sound = VDialogSound.Error
            Case MessageBoxIcon.Question : image = SystemIcons.Question : sound = VDialogSound.Question
            Case MessageBoxIcon.Warning : image = SystemIcons.Warning : sound = VDialogSound.Warning
            Case MessageBoxIcon.Information : image = SystemIcons.Information : sound = VDialogSound.Information
        End Select

        Using frm As New Form
            frm.Text = caption
            frm.FormBorderStyle = FormBorderStyle.FixedDialog
            frm.MinimizeBox = False
            frm.MaximizeBox = False
            frm.ShowInTaskbar = False
            frm.StartPosition = FormStartPosition.CenterScreen

            ' Text starts 12 pixels in without an icon, or at 56 beside one: 12 margin, 32 icon,
            ' 12 gap.
            Dim left As Integer = 12
            If image IsNot Nothing Then
                frm.Controls.Add(New PictureBox With {.Image = image.ToBitmap(), .Location = New Point(12, 12), .Size = New Size(32, 32)})
                left = 56
            End If
            Dim lbl As New Label With {.Text = text, .Location = New Point(left, 12)}
            ' The text wraps at 400 pixels, and the zero height lets the measured height grow with
            ' the lines; 4 pixels are added each way.
            lbl.Size = TextRenderer.MeasureText(text, frm.Font, New Size(400, 0), TextFormatFlags.WordBreak) + New Size(4, 4)
            frm.Controls.Add(lbl)

            ' Buttons go 12 below whichever ends lower, the icon at 44 (12 + 32) or the label.
            Dim top As Integer = Math.Max(44, lbl.Bottom) + 12
            ' Each button takes 81 pixels, 75 wide plus a 6 gap. For three buttons the form is at
            ' least 3 * 81 + 18 = 261 wide; x then starts at 261 - 243 - 6 = 12, the buttons sit
            ' at 12, 93 and 174, and the last ends at 249, leaving 12 on the right.
            Dim width As Integer = Math.Max(lbl.Right + 12, results.Length * 81 + 18)
            Dim x As Integer = width - results.Length * 81 - 6
            For Each b In Array.ConvertAll(results, Function(r) New VDialogButton(r))
                Dim cmd As New Button With {.Text = If(b.UseCustomText, b.Text, b.VDialogResult.ToString()), .Location = New Point(x, top), .Size = New Size(75, 23)}
                ' The DialogResult is found by name, so every VDialogResult used above needs a
                ' DialogResult member of the same name or Parse throws ArgumentException; with it
                ' set, a click closes the modal form with that value.
                cmd.DialogResult = CType([Enum].Parse(GetType(DialogResult), b.VDialogResult.ToString()), DialogResult)
                Dim button = b
                ' Each handler is bound to its own VDialogButton through the local, so its Click
                ' event is raised before the form closes with that button's result.
                AddHandler cmd.Click, Sub(sender, e) button.RaiseClick(sender, e)
                frm.Controls.Add(cmd)
                If frm.AcceptButton Is Nothing Then frm.AcceptButton = cmd
                ' Escape maps to the Cancel button, or to the only button when the set has one.
                If b.VDialogResult = VDialogResult.Cancel OrElse results.Length = 1 Then frm.CancelButton = cmd
                x += 81
            Next
            ' The client height is the button row's top, 23 for the buttons and 12 of margin.
            frm.ClientSize = New Size(width, top + 35)

            ' The sound plays before the form appears; ShowDialog blocks until the form closes,
            ' and the Using then disposes the form and its controls.
            sound.Play()
            Return frm.ShowDialog()
        End Using
    End Function
End Class
End Namespace
