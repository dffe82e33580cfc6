''' <summary>
''' Drives the find dialog of RichTextBoxFinder over a real RichTextBox and checks where each Find
''' click leaves the selection start. The Find helper builds the form, places the caret, sets the
''' default direction and opens the dialog. It then lets the test set options, types each search
''' word and clicks Find, collecting SelectionStart after every click. The finder's position carries
''' from one click to the next, which the two-word cases depend on.
''' </summary>
Public Class FindDialogTests
    ''' <summary>Shows the find dialog over a RichTextBox holding text, sets it up and clicks Find once per entry of what.</summary>
    Private Function Find(ByVal text As String, ByVal selStart As Integer, ByVal direction As SearchDirectionHint,
                          ByVal setup As Action(Of frmFind), ParamArray what() As String) As Integer()
        ' All three are disposed at the end, so every call starts with a fresh box and finder.
        Using host As New Form, box As New RichTextBox With {.Text = text}, finder As New RichTextBoxFinder(box)
            host.Controls.Add(box)
            host.Show()
            ' A zero-length selection puts the caret at selStart, where the search begins unless
            ' optStartTop is checked.
            box.Select(selStart, 0)
            finder.DefaultDirection = direction
            finder.Show(host)
            ' Single throws if no frmFind is open, or if more than one is, so a dialog left over
            ' from another test would fail here.
            Dim dlg = Application.OpenForms.OfType(Of frmFind)().Single()
            If setup IsNot Nothing Then setup(dlg)
            ' Select is lazy. ToArray forces the clicks to run now, while the box and finder are
            ' still alive inside the Using block.
            Return what.Select(Function(w)
                                   dlg.txtFindText.Text = w
                                   dlg.cmdFind.PerformClick()
                                   Return box.SelectionStart
                               End Function).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub FindsDownAndGoesOnFromTheLastMatch()
        ' Going down from 0, "beta" is found at 6. The second click goes on past that match to 17
        ' instead of finding 6 again.
        Assert.Equal({6, 17}, Find("alpha beta alpha beta", 0, SearchDirectionHint.Down, Nothing, "beta", "beta"))
    End Sub

    <Fact>
    Public Sub FindsUpFromTheSelection()
        ' Going up from 21, the end of the text, the nearer "alpha" at 11 comes first, then the
        ' one at 0.
        Assert.Equal({11, 0}, Find("alpha beta alpha beta", 21, SearchDirectionHint.Up, Nothing, "alpha", "alpha"))
    End Sub

    <Fact>
    Public Sub StartsFromTheTop()
        ' With the caret at 8, a downward search would find 11; optStartTop makes it begin at 0.
        Assert.Equal({0}, Find("alpha beta alpha", 8, SearchDirectionHint.Down, Sub(d) d.optStartTop.Checked = True, "alpha"))
    End Sub

    <Fact>
    Public Sub ShowsAgainAfterItWasClosed()
        Using host As New Form, box As New RichTextBox With {.Text = "alpha"}, finder As New RichTextBoxFinder(box)
            host.Controls.Add(box)
            host.Show()
            finder.Show(host)
            ' After cmdClose closes the dialog, the second Show must bring up one visible frmFind
            ' again.
            Application.OpenForms.OfType(Of frmFind)().Single().cmdClose.PerformClick()
            finder.Show(host)
            Assert.True(Application.OpenForms.OfType(Of frmFind)().Single().Visible)
        End Using
    End Sub

    <Fact>
    Public Sub MatchesCase()
        ' With match case on, "Beta" at 0 is skipped and "beta" at 5 is found.
        Assert.Equal({5}, Find("Beta beta", 0, SearchDirectionHint.Down, Sub(d) d.chkMatchCase.Checked = True, "beta"))
    End Sub

    <Fact>
    Public Sub MatchesWholeWord()
        ' "alphabet" at 0 contains "alpha" but not as a whole word, so the match is at 9.
        Assert.Equal({9}, Find("alphabet alpha", 0, SearchDirectionHint.Down, Sub(d) d.chkWholeWord.Checked = True, "alpha"))
    End Sub
End Class
