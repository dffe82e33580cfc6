Imports QuataRo.Controls.IPAddressEditor

''' <summary>
''' Pins three behaviors of TextBoxIP: its keystroke filter, the conversion of a slash mask to
''' dotted form on leave, and IsValid for addresses and masks.
''' </summary>
Public Class TextBoxIPTests
    ''' <summary>Feeds keystrokes through the control's own KeyPress rule; a key it lets through replaces the selection.</summary>
    Private Class Box
        Inherits TextBoxIP

        ''' <summary>
        ''' Each key is judged against the text and selection as they stand, so earlier keys and any
        ''' Select call before Type shape what a later key may do.
        ''' </summary>
        Public Function Type(ByVal keys As String) As String
            For Each c As Char In keys
                Dim e As New KeyPressEventArgs(c)
                OnKeyPress(e)
                ' On an empty selection, setting SelectedText inserts at the caret and moves the
                ' caret past it, so the typed text builds up left to right.
                If Not e.Handled Then SelectedText = c
            Next
            Return Text
        End Function

        ''' <summary>
        ''' Setting Text skips the key filter. OnLeave then runs the control's leave handling, which
        ''' is where the mask form changes.
        ''' </summary>
        Public Function LeaveWith(ByVal value As String) As String
            Text = value
            OnLeave(EventArgs.Empty)
            Return Text
        End Function
    End Class

    <Fact>
    Public Sub CompleteAddressIsValid()
        Dim box As New TextBoxIP()
        box.Text = "192.168.1.10"
        Assert.True(box.IsValid)
    End Sub

    <Fact>
    Public Sub TypingAnAddressKeepsIt()
        Assert.Equal("192.168.1.10", New Box().Type("192.168.1.10"))
    End Sub

    <Fact>
    Public Sub DigitPastAnOctetStartsTheNext()
        ' "25" is kept. A 6 would make 256, past an octet, so the control puts a dot before it,
        ' giving "25.6".
        Assert.Equal("25.6", New Box().Type("256"))
    End Sub

    <Fact>
    Public Sub DotsAndLettersAreRefused()
        ' The leading dot, the second dot in a row and the letter are refused, leaving 1, one dot
        ' and 2.
        Assert.Equal("1.2", New Box().Type(".1..a2"))
        ' A fourth dot after four octets is refused.
        Assert.Equal("1.2.3.4", New Box().Type("1.2.3.4."))
    End Sub

    <Fact>
    Public Sub MaskTakesSlashFormUpTo32()
        ' "/32" is taken, and the 4 that would make 324 is refused.
        Assert.Equal("/32", New Box With {.Style = TextBoxIP.enumContentStyle.ipv4Mask}.Type("/324"))
        ' The second 3 would make 33, above 32, so it is refused.
        Assert.Equal("/3", New Box With {.Style = TextBoxIP.enumContentStyle.ipv4Mask}.Type("/33"))
        ' In the default ipv4 style a slash is refused.
        Assert.Equal("1", New Box().Type("1/"))
    End Sub

    <Fact>
    Public Sub MaskDigitWithNoNumberAfterTheSlashIsRefused()
        Dim box As New Box With {.Style = TextBoxIP.enumContentStyle.ipv4Mask}
        box.Type("/24")
        ' With the caret before the slash, the 5 is refused and the text stays "/24".
        box.Select(0, 0)
        Assert.Equal("/24", box.Type("5"))
        ' A 5 typed over the whole selection is refused as well.
        box.SelectAll()
        Assert.Equal("/24", box.Type("5"))
    End Sub

    <Fact>
    Public Sub SlashMaskBecomesDottedOnLeave()
        ' /24 gives 24 leading one bits, 255.255.255.0. /0 gives all zeros.
        Assert.Equal("255.255.255.0", New Box With {.Style = TextBoxIP.enumContentStyle.ipv4Mask}.LeaveWith("/24"))
        Assert.Equal("0.0.0.0", New Box With {.Style = TextBoxIP.enumContentStyle.ipv4Mask}.LeaveWith("/0"))
        ' With UnixStyle the slash form is kept on leave.
        Assert.Equal("/24", New Box With {.Style = TextBoxIP.enumContentStyle.ipv4Mask, .DefaultMaskType = TextBoxIP.enumMaskType.UnixStyle}.LeaveWith("/24"))
    End Sub

    <Theory>
    <InlineData(TextBoxIP.enumContentStyle.ipv4, "1.2.3", False)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4, "1.2.3.256", False)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4, "1.2.3.", False)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4Mask, "255.255.240.0", True)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4Mask, "255.0.255.0", False)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4Mask, "255.255.255.1", False)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4Mask, "255.254.254.0", False)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4Mask, "/24", True)>
    <InlineData(TextBoxIP.enumContentStyle.ipv4Mask, "/33", False)>
    Public Sub IsValidRules(ByVal style As TextBoxIP.enumContentStyle, ByVal text As String, ByVal valid As Boolean)
        ' IsValid is read with no leave event, so a slash mask is judged in its slash form.
        Assert.Equal(valid, New TextBoxIP With {.Style = style, .Text = text}.IsValid())
    End Sub
End Class
