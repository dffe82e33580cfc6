''' <summary>
''' A TextBox that limits typing and pasting to a dotted IPv4 address or, in mask style, to a subnet
''' mask written either dotted or as "/" followed by a prefix length. OnKeyPress decides each
''' keystroke by building the text as it would be after the key and checking it, and WndProc checks
''' a paste the same way with IsTextValid in partial mode. IsValid checks the current text with
''' IsTextValid and requires four octets. On leaving the control, a "/n" mask is rewritten into
''' dotted form through IPToReadable when DefaultMaskType is WindowsStyle. Style is read on every
''' call, so changing it changes the rules at once.
''' </summary>
Public Class TextBoxIP
    Inherits TextBox

    Public Enum enumContentStyle
        Unknown = 0
        ipv4 = 1
        ipv4Mask = 2
        ipv4Net = 3
    End Enum
    Public Enum enumMaskType
        Any = 0
        WindowsStyle = 1
        UnixStyle = 2
    End Enum

    Private _Style As enumContentStyle = enumContentStyle.ipv4
    Private _DefaultMaskType As enumMaskType = enumMaskType.WindowsStyle

#Region "Windows API"
    Private Const WM_COPY As Integer = &H301
    Private Const WM_CUT As Integer = &H300
    ''' <summary>
    ''' Win32 window message numbers; WndProc compares m.Msg against WM_PASTE.
    ''' </summary>
    Private Const WM_PASTE As Integer = &H302
    Private Const WM_CLEAR As Integer = &H303
    Private Const WM_UNDO As Integer = &H304

    Private Const EM_UNDO As Integer = &HC7
    Private Const EM_CANUNDO As Integer = &HC6
#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Style() As enumContentStyle
        Get
            Return _Style
        End Get
        Set(ByVal value As enumContentStyle)
            _Style = value
        End Set
    End Property

    Public Property DefaultMaskType() As enumMaskType
        Get
            Return _DefaultMaskType
        End Get
        Set(ByVal value As enumMaskType)
            _DefaultMaskType = value
        End Set
    End Property

    Public Property IP() As String
        Get

        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public Property Mask() As String
        Get

        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Counts needle within haystack from startat through endat, both inclusive, after clamping
    ''' endat to the last index; null or empty text gives 0. For example, "1.2.3" with startat 0 and
    ''' endat 65000 clamps endat to 4 and returns 2.
    ''' </summary>
    Private Function GetCharsCount(ByVal haystack As String, ByVal needle As Char, Optional ByVal startat As Integer = 0, Optional ByVal endat As Integer = 65000) As Integer
        If String.IsNullOrEmpty(haystack) Then Return 0

        If startat < 0 Then startat = 0
        If endat > haystack.Length - 1 Then endat = haystack.Length - 1
        If endat < startat Then endat = startat

        Dim i As Integer
        Dim Result As Integer

        For i = startat To endat
            If haystack(i) = needle Then
                Result += 1
            End If
        Next

        Return Result
    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Me.Style
            Case enumContentStyle.ipv4, enumContentStyle.ipv4Mask
                ' A leading "/" means the field holds a prefix length, not octets.
                If Me.Text.StartsWith("/") Then
                    ' Control keys such as Backspace are left for the base TextBox to handle.
                    If Char.IsControl(e.KeyChar) Then

                    ElseIf Char.IsDigit(e.KeyChar) Then
                        ' Builds the text as it would be after this keystroke replaces the
                        ' selection, then allows "/" plus at most two digits, up to 32. A digit
                        ' before the slash, or over the whole text, leaves no number after it.
                        Dim newText As String = Me.Text.Substring(0, Me.SelectionStart) & e.KeyChar.ToString & Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)
                        If Not IsNumeric(newText.Substring(1)) OrElse CInt(newText.Substring(1)) > 32 OrElse newText.Length > 3 Then
                            e.Handled = True
                        End If
                    Else
                        e.Handled = True
                    End If
                Else

                    ' A dot is refused when three already exist, at the very start, or directly
                    ' after another dot, so no octet can be empty.
                    If e.KeyChar = "." Then
                        If GetCharsCount(Me.Text, "."c, 0, 65000) = 3 Then
                            e.Handled = True
                        ElseIf Me.SelectionStart = 0 Then
                            e.Handled = True
                        ElseIf Me.Text(Me.SelectionStart - 1) = "." Then
                            e.Handled = True
                        End If
                    ElseIf Char.IsDigit(e.KeyChar) Then
                        Dim newText As String = Me.Text.Substring(0, Me.SelectionStart) & e.KeyChar.ToString & Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)
                        Dim octets = newText.Split("."c)
                        ' Dots counted from index 0 through the caret position tell which octet
                        ' received the digit. For example, "12.3" with the caret at 4 and key "4"
                        ' gives "12.34", one dot, so octets(1) = "34".
                        Dim octetIndex As Integer = GetCharsCount(newText, "."c, 0, Me.SelectionStart)
                        If CInt(octets(octetIndex)) > 255 OrElse octets(octetIndex).Length > 3 Then
                            ' When the octet would overflow at the end of the text and fewer than
                            ' three dots exist, a dot is appended first and the key is not marked
                            ' handled, so the digit starts the next octet: "25" plus "6" becomes
                            ' "25.6".
                            If GetCharsCount(newText, "."c, 0, 65000) < 3 And Me.SelectionStart = Me.TextLength Then
                                Me.AppendText(".")
                            Else
                                e.Handled = True
                            End If
                        End If
                    Else
                        If Char.IsControl(e.KeyChar) Then
                            'NOP
                        Else
                            ' The slash is allowed only in mask style, at position 0, while the
                            ' text has neither slash nor dot; it switches the field into
                            ' prefix-length mode.
                            If Me.Style = enumContentStyle.ipv4Mask AndAlso e.KeyChar = "/" AndAlso Me.SelectionStart = 0 AndAlso Not Me.Text.Contains("/") AndAlso Not Me.Text.Contains(".") Then
                                'ok
                            Else
                                e.Handled = True
                            End If

                        End If
                    End If
                End If

            Case enumContentStyle.ipv4Net

        End Select
    End Sub

    Private Function IPToReadable(ByVal ip As UInt32) As String

        Dim part1 As UInt32 = ip \ 256 \ 256 \ 256
        Dim part2 As UInt32 = (ip - part1 * 256 * 256 * 256) \ 256 \ 256
        Dim part3 As UInt32 = (ip - part1 * 256 * 256 * 256 - part2 * 256 * 256) \ 256
        Dim part4 As UInt32 = (ip - part1 * 256 * 256 * 256 - part2 * 256 * 256 - part3 * 256)

        Return part1 & "." & part2 & "." & part3 & "." & part4
    End Function

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        ' Only a mask typed as "/n" with a numeric rest is converted, and only when WindowsStyle
        ' is the default mask type.
        If Me.Style = enumContentStyle.ipv4Mask AndAlso Me.DefaultMaskType = enumMaskType.WindowsStyle AndAlso Me.Text.StartsWith("/") AndAlso IsNumeric(Me.Text.Substring(1)) Then
            Dim bits As Integer = CInt(Me.Text.Substring(1))
            ' Zero needs its own case because VB masks a UInteger shift count to five bits, so
            ' shifting by 32 would leave all bits set.
            If bits <= 0 Then
                Me.Text = IPToReadable(0)
            Else
                Me.Text = IPToReadable(UInt32.MaxValue << (32 - bits))
            End If
        End If
        ' The base call comes after the rewrite, so Leave handlers see the dotted form.
        MyBase.OnLeave(e)
    End Sub
    Public Function IsValid() As Boolean
        ' Nothing makes IsTextValid check the control's own text, and True demands all four
        ' octets.
        Return IsTextValid(Nothing, True)
    End Function
    ''' <summary>
    ''' Returns True on the first element between the array bounds that equals str.
    ''' </summary>
    Private Function ArrayContains(ByVal values As Array, ByVal str As String) As Boolean
        For i As Integer = values.GetLowerBound(0) To values.GetUpperBound(0)
            If values(i) = str Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' With NeedCompleted False, fewer than four octets pass, which lets a paste form a partial
    ''' address. An empty octet fails IsNumeric, so "1.2." is rejected. Styles without a case here
    ''' return True.
    ''' </summary>
    Private Function IsTextValid(Optional ByVal Text As String = Nothing, Optional ByVal NeedCompleted As Boolean = False) As Boolean
        If Text Is Nothing Then Text = Me.Text
        Dim octets() As String = Text.Split("."c)

        Select Case Me.Style
            Case enumContentStyle.ipv4
                If octets.Length > 4 Then Return False
                If NeedCompleted And octets.Length <> 4 Then Return False
                For Each str In octets
                    If Not IsNumeric(str) OrElse str.Length > 3 OrElse CInt(str) > 255 OrElse CInt(str) < 0 Then Return False
                Next
            Case enumContentStyle.ipv4Mask
                If Text.StartsWith("/") Then
                    Dim s = Text.Substring(1)
                    ' A prefix must be a whole number from 0 to 32.
                    If Not IsNumeric(s) OrElse CInt(s) > 32 OrElse CInt(s) < 0 Then Return False
                Else

                    ' The only octet values a contiguous mask can hold.
                    Dim maskOctets() As String = New String() {"255", "254", "252", "248", "240", "224", "192", "128", "0"}


                    If octets.Length > 4 Then Return False
                    If NeedCompleted And octets.Length <> 4 Then Return False
                    ' A 255 is accepted only before the first octet that is not 255, and after that
                    ' octet only 0.
                    Dim check255 As Boolean = True

                    For Each str In octets
                        If Not IsNumeric(str) OrElse str.Length > 3 _
                        OrElse Not ArrayContains(maskOctets, str) Then
                            Return False
                        Else
                            If str = "255" Then
                                If Not check255 Then Return False
                            Else
                                If Not check255 AndAlso str <> "0" Then Return False
                                check255 = False
                            End If
                        End If
                    Next
                End If
        End Select
        Return True

    End Function
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Select Case m.Msg
            Case WM_PASTE
                Dim pastedText As String = System.Windows.Forms.Clipboard.GetText()
                ' The clipboard text replaces the current selection, so the check sees the text
                ' exactly as it would be after the paste.
                Dim NewText As String = Me.Text.Substring(0, Me.SelectionStart) & pastedText & Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)

                ' Only a valid result is handed to the base control; otherwise the message goes no
                ' further and nothing is pasted.
                If IsTextValid(NewText, False) Then
                    MyBase.WndProc(m)
                Else

                End If

            Case Else
                ' Every other message gets the default TextBox handling.
                MyBase.WndProc(m)
        End Select

    End Sub
End Class
