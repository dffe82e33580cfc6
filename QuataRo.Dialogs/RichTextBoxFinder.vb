' Drives a find dialog for one RichTextBox. Show creates the dialog or reuses it, then sets its
' direction and start options. Each Find click turns the dialog's checkboxes and options into
' RichTextBoxFinds flags and picks a start offset. It then searches and selects any match, so the
' next click starts from that match. Close raises FindClosed, and Dispose closes and releases the
' dialog.
Imports System.Windows.Forms

Public Class RichTextBoxFinder : Implements System.IDisposable
    Private _Find As frmFind

    Private _textbox As RichTextBox

    Public DefaultDirection As SearchDirectionHint = SearchDirectionHint.Down
    ''' <summary>
    ''' While True, the first successful search enables the "last found" option and checks it, then
    ''' clears itself.
    ''' </summary>
    Public FirstSearch As Boolean = True

    Public Event FindClosed()


    Public Sub New(ByVal rtfObject As RichTextBox)
        _textbox = rtfObject
    End Sub

    Public Sub Show(ByVal parentForm As Form)
        ' Handlers are attached only when the form is created, so repeated Show calls add no
        ' second search handler. A closed dialog is disposed, so a new one is made.
        If _Find Is Nothing OrElse _Find.IsDisposed Then
            _Find = New frmFind
            AddHandler _Find.cmdFind.Click, AddressOf cmdFind_Click
            AddHandler _Find.cmdClose.Click, AddressOf cmdClose_Click
        End If
        With _Find
            .cmdStop.Visible = False
            .optUp.Checked = DefaultDirection = SearchDirectionHint.Up
            .optDown.Checked = DefaultDirection = SearchDirectionHint.Down
            ' Each Show resets the start option to the current selection.
            .optStartLastFound.Enabled = False
            .optStartCurrent.Checked = True
            .Show(parentForm)
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Find IsNot Nothing Then
            _Find.Close()
            _Find.Dispose()
            _Find = Nothing
        End If
    End Sub

#Region "Event Handlers"

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Nothing converts to zero, so the search starts with no flags set.
        Dim options As RichTextBoxFinds = Nothing
        Dim StartingPoint As Integer = Nothing
        Dim locateResult As Integer = Nothing
        With _Find
            If .chkMatchCase.Checked = True Then options = options Or RichTextBoxFinds.MatchCase
            If .chkWholeWord.Checked = True Then options = options Or RichTextBoxFinds.WholeWord
            If .optUp.Checked = True Then options = options Or RichTextBoxFinds.Reverse

            ' Figure out the starting point.
            If .optStartTop.Checked = True Then
                ' At top of text...'mainly beginning of text.
                If .optDown.Checked Then
                    StartingPoint = 0
                Else
                    ' Searching up from the top begins at the end, so the reverse range covers the
                    ' whole text.
                    StartingPoint = _textbox.TextLength
                End If
            ElseIf .optStartCurrent.Checked = True Then
                ' Current selection.
                If .optDown.Checked Then
                    StartingPoint = _textbox.SelectionStart + _textbox.SelectionLength
                Else
                    StartingPoint = _textbox.SelectionStart
                End If
            ' This acts like the current-selection case: after a hit, the selection is the match,
            ' so repeated clicks step through the matches one by one.
            ElseIf .optStartLastFound.Checked = True Then
                ' Last found text.
                If .optDown.Checked Then
                    StartingPoint = _textbox.SelectionStart + _textbox.SelectionLength
                Else
                    StartingPoint = _textbox.SelectionStart
                End If
            End If

            ' Try to find the text.
            locateResult = 0
            ' Reverse uses the range overload, which searches 0 to StartingPoint backwards. For
            ' example, with a selection at 10 and length 4, down starts at 14 and up searches 0 to
            ' 10.
            If options And RichTextBoxFinds.Reverse Then
                locateResult = _textbox.Find(.txtFindText.Text, 0, StartingPoint, options)
            Else
                locateResult = _textbox.Find(.txtFindText.Text, StartingPoint, options)
            End If

            ' Select the text if we found it.

            If locateResult < 0 Then
                ' Find returns -1 on a miss, and the selection stays as it was.
                MsgBox(MessageText.LangRtfFind, MsgBoxStyle.Exclamation)
            Else
                ' Mono's Find does not select the match itself.
                _textbox.Select(locateResult, .txtFindText.Text.Length)
                If FirstSearch Then
                    FirstSearch = False
                    .optStartLastFound.Enabled = True
                    .optStartLastFound.Checked = True
                End If
            End If
        End With
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _Find.Close()
        ' Listeners hear of the close only through this button.
        RaiseEvent FindClosed()
    End Sub

#End Region


End Class
