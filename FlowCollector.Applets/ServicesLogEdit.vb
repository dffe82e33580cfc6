' Shows a service or collector log file in a rich text box inside a management host, and keeps the
' view current as the file grows. Init registers tree items and reads folder options. Show maps
' the selected tree key to CurrentFile, points the file watcher at it and does a full load. Later
' watcher events call UpdateLogView in append mode, which reads only the bytes past m_curpos. The
' toolbar and the popup menu handlers refresh, clear, save, copy, search or open the folder of
' that same CurrentFile, so Show must run before any of them.
Imports System.IO

Public Class ServicesLogEdit
    Implements IManagementApplet

    Dim mHost As IManagementHost
    Dim LogFolder As String
    Dim CommonFolder As String
    Dim CurrentFile As String

    ''' <summary>
    ''' Byte offset in CurrentFile up to which text has already been loaded. UpdateLogView sets it
    ''' to the file length after each read, and append mode reads from here.
    ''' </summary>
    Private m_curpos As Long = 0 ' curent position in log file.
    ''' <summary>
    ''' Upper limit in bytes for a full load. Only the last m_maxread bytes of a larger file are
    ''' shown.
    ''' </summary>
    Private m_maxread As Long = 640000
    Private m_mode As String
    Private m_currentmode As String

    Private m_textfinder As RichTextBoxFinder

    ''' <summary>
    ''' Default executable name, used in the service log file name. Init replaces it with the host
    ''' option when reading that option succeeds.
    ''' </summary>
    Private m_SvcExecutable As String = StringResolver.ResolveString(1583228386)

    Private m_lastContextKey As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub Init(pSettings As IManagementHost) Implements IManagementApplet.Init
        Try
            Me.mHost = pSettings

            ' An exception anywhere in this block skips the remaining tree items, and the error is
            ' swallowed.
            LogFolder = CStr(mHost.GetOption(StringResolver.ResolveString(1583228547)))
            CommonFolder = CollectorCommonPath.GetCollectorCommonFolder

            mHost.AddTreeSubitem(StringResolver.ResolveString(1583226030), Strings2.ServiceImage, StringResolver.ResolveString(1583226660))
            mHost.AddTreeSubitem(StringResolver.ResolveString(1583225944), Strings2.ServiceImage, StringResolver.ResolveString(1583227214))
            mHost.AddTreeSubitem(StringResolver.ResolveString(1583225971), Strings2.ServiceImage, StringResolver.ResolveString(1583226675))
        Catch
        End Try

        Try
            ' Kept in its own Try so that a failed option read leaves the default executable name
            ' in place.
            m_SvcExecutable = CStr(mHost.GetOption(StringResolver.ResolveString(1583227248)))
        Catch ex As Exception
        End Try
    End Sub

    Public Function ItemClick(Key As String) As Boolean Implements IManagementApplet.ItemClick

    End Function

    Public Function PopupMenu(Key As String) As Boolean Implements IManagementApplet.PopupMenu
        ' Stored for later use. Neither branch below acts on the key.
        m_lastContextKey = Key

        If Key = StringResolver.ResolveString(1583226383) Then
        ElseIf Key Like StringResolver.ResolveString(1583226565) Then
        End If

    End Function

    Public Function ToolbarPressed(Key As String) As Boolean Implements IManagementApplet.ToolbarPressed

        ' Keys are compared after upper-casing. Unknown keys return False so the host can handle
        ' them elsewhere.
        Select Case UCase(Key)
            Case StringResolver.ResolveString(1583228498)
                UpdateLogView(False)
            Case StringResolver.ResolveString(1583225965)
                ' Reuses the menu handler, so the toolbar button also asks for confirmation before
                ' clearing.
                mnuPopupClearLog_Click(Nothing, New EventArgs)
            Case StringResolver.ResolveString(1583225886)
                JumpToFolder()
            Case Else
                Return False
        End Select

        Return True
    End Function

    Public Function TreeAfterLabelEdit(Key As String, ByRef Cancel As Integer, NewString As String) As Boolean

    End Function

    Public Function TreeBeforeLabelEdit(Key As String, Cancel As String) As Boolean

    End Function

    Public Function CanProcess(Key As String) As Boolean Implements IManagementApplet.CanProcess
        ' Accepts the same four key patterns that Show maps to a log file. Two of them are
        ' wildcard matches and two are exact keys.
        If Key Like StringResolver.ResolveString(1583225869) OrElse Key Like StringResolver.ResolveString(1583225893) OrElse Key Like StringResolver.ResolveString(1583225971) OrElse Key Like StringResolver.ResolveString(1583226030) Then
            Return True
        End If

        Return False
    End Function

    Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function

    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return True
    End Function

    Public Function StartSearch(SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        ' Searches backwards through the loaded text. The match index is ignored, and True is
        ' returned even when nothing is found.
        txtLog.Find(SearchText, RichTextBoxFinds.Reverse)
        Return True
    End Function

    Public Function Show(Key As String) As Boolean Implements IManagementApplet.Show
        Try
            If Key Like StringResolver.ResolveString(1583225869) Then
                m_mode = StringResolver.ResolveString(1583226383)
                ' The text after the separator names the log. If the separator is missing, IndexOf
                ' gives -1, idx + 1 is 0, and the whole key is used.
                Dim idx As Integer = Key.IndexOf(StringResolver.ResolveString(1583228138))
                m_currentmode = Key.Substring(idx + 1)
                CurrentFile = Path.Combine(CommonFolder, m_currentmode & StringResolver.ResolveString(1583225822))
            ElseIf Key Like StringResolver.ResolveString(1583225893) Then
                m_mode = StringResolver.ResolveString(1583227214)

                m_currentmode = m_SvcExecutable
                ' This log lives in a different common folder, and its file name is built by
                ' formatting in the executable name.
                CurrentFile = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, String.Format(StringResolver.ResolveString(1583225802), m_SvcExecutable))
            ElseIf Key = StringResolver.ResolveString(1583225971) Then
                m_mode = StringResolver.ResolveString(1583226675)
                m_currentmode = String.Empty
                CurrentFile = Path.Combine(CommonFolder, StringResolver.ResolveString(1583225835))
            ElseIf Key = StringResolver.ResolveString(1583226030) Then
                m_mode = StringResolver.ResolveString(1583226660)
                m_currentmode = String.Empty
                CurrentFile = Path.Combine(CommonFolder, StringResolver.ResolveString(1583225752))
            End If

            ' The watcher is narrowed to this single file, so Changed fires only for the log that
            ' is being shown.
            fsWatch.Path = IO.Path.GetDirectoryName(CurrentFile)
            fsWatch.Filter = IO.Path.GetFileName(CurrentFile)
            fsWatch.EnableRaisingEvents = True

            With mHost
                .AddButton(StringResolver.ResolveString(1583228536), String.Empty, ManagementButtonTypeEnum.Splitter)
                .AddButton(StringResolver.ResolveString(1583225965), Strings2.ClearLogCaption, ManagementButtonTypeEnum.ButtonText)
                .AddButton(StringResolver.ResolveString(1583225886), Strings2.OpenFolderCaption, ManagementButtonTypeEnum.Button)

                ' Full load (append False), which replaces any text from a previously shown log
                ' and resets m_curpos.
                UpdateLogView(False)

                StartHighlighting()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return True
    End Function

    Private Sub UserControl_Hide()
        Dim ltmpstate As New ListViewState

        ltmpstate = Nothing
    End Sub


    Private Sub StartHighlighting()
        Try
        Catch
        End Try
    End Sub

    Private Sub ApplyHighlighting(objListView As BrightIdeasSoftware.ObjectListView, filterText As String)

        ApplyHighlighting(objListView, filterText, StringComparison.CurrentCultureIgnoreCase)
    End Sub

    Private Sub ApplyHighlighting(objListView As BrightIdeasSoftware.ObjectListView, filterText As String, comparison As StringComparison)
        ' A null or empty filterText leaves filter as Nothing. The steps below then clear the
        ' default renderer, the first column's highlight filter and the model filter, which
        ' removes any highlighting.
        Dim filter As BrightIdeasSoftware.TextMatchFilter = Nothing

        If Not String.IsNullOrEmpty(filterText) Then
            filter = New BrightIdeasSoftware.TextMatchFilter(objListView, filterText, comparison)
        End If

        If filter Is Nothing Then
            objListView.DefaultRenderer = Nothing
        Else
            objListView.DefaultRenderer = New BrightIdeasSoftware.HighlightTextRenderer(filter)
            objListView.DefaultRenderer = New BrightIdeasSoftware.HighlightTextRenderer With {.Filter = filter, .UseGdiTextRendering = False}
        End If

        ' The first column may carry its own highlight renderer, so its filter is kept in step
        ' with the default renderer.
        Dim boldRenderer = TryCast(objListView.GetColumn(0).Renderer, BrightIdeasSoftware.HighlightTextRenderer)
        If boldRenderer IsNot Nothing Then boldRenderer.Filter = filter

        objListView.ModelFilter = filter

    End Sub


#Region "Log viewing logic"

    Private Sub UpdateLogView(append As Boolean)

        Dim bytes() As Byte
        ' True when the caret is on the last line. After new text is added, the caret is then
        ' moved to the end so the view keeps following the log; otherwise the user's position is
        ' left alone.
        Dim enableMomentumScroll As Boolean = txtLog.GetLineFromCharIndex(txtLog.SelectionStart) = txtLog.GetLineFromCharIndex(txtLog.TextLength)


        Try

            ' FileShare.ReadWrite allows the file to be opened while the service still has it open
            ' for writing.
            Using fs = File.Open(CurrentFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

                If append Then
                    ' read upto maximum length from the end.
                    If fs.Length >= m_curpos Then
                        fs.Seek(m_curpos, SeekOrigin.Begin)
                    Else
                        If fs.Length > Me.m_maxread Then
                            fs.Seek(fs.Length - m_maxread, SeekOrigin.Begin)
                        End If
                        ' The file is now shorter than the stored offset, for example after it was
                        ' cleared. Its tail is reloaded and replaces the shown text.
                        append = False ' push new text
                    End If
                Else
                    If fs.Length > Me.m_maxread Then
                        ' Example: for a 1,000,000-byte file, reading starts at 360,000 and reads
                        ' 640,000 bytes.
                        fs.Seek(fs.Length - m_maxread, SeekOrigin.Begin)
                    End If
                End If

                ' The buffer is sized to the bytes between the current position and the end of the
                ' file. When nothing is new it is empty, and an empty string is appended.
                ReDim bytes(CInt(fs.Length - fs.Position) - 1)
                fs.Read(bytes, 0, bytes.Length)
                m_curpos = fs.Length
            End Using

            If Not append Then
                txtLog.ResetText()
            End If
            ' Bytes are decoded with the system default code page, which matches how the clear-log
            ' handler writes its line.
            txtLog.AppendText(System.Text.Encoding.Default.GetString(bytes))

            If enableMomentumScroll Then
                txtLog.SelectionStart = txtLog.TextLength
            End If

            lblNoInfo.Visible = False

            Exit Sub
        Catch ex As Exception
            ' Read failures are not raised. The error is shown in the info label instead, and the
            ' label is hidden again after the next successful read.
            lblNoInfo.Text = Strings2.LogReadError & StringResolver.ResolveString(1583225779) & ex.Message
            lblNoInfo.Visible = True
        End Try

    End Sub

    Private Sub fsWatch_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsWatch.Changed
        ' Each change to the watched file adds only the bytes past m_curpos.
        UpdateLogView(True)
    End Sub


#End Region

#Region "Property Form: File menu"


    ''' <summary> Refresh log. </summary>
    Private Sub mnuPopupRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupRefresh.Click
        UpdateLogView(False)
    End Sub
#End Region

#Region "Property Form: Edit menu"

    Private Sub mnuPopupCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupCopy.Click
        Try
            ' Copies the current selection in the text box, and any failure is ignored.
            txtLog.Copy()
        Catch
        End Try
    End Sub

    Private Sub mnuPopupSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupSave.Click
        Dim f As New SaveFileDialog

        f.Filter = Strings2.LogFileFilter

        With f

            If .ShowDialog = DialogResult.OK Then
                Try
                    ' Saves the text as currently shown. For large logs this may be only the last
                    ' m_maxread bytes, not the whole file.
                    txtLog.SaveFile(.FileName, RichTextBoxStreamType.PlainText)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If

        End With
    End Sub

    Private Sub mnuPopupClearLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupClearLog.Click
        If MessageBox.Show(Strings2.ClearLogQuestion, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                ' The watcher is turned off while the file is rewritten, so the write does not set
                ' off an append. Finally turns it back on even if the write fails.
                fsWatch.EnableRaisingEvents = False
                ' Replaces the whole file with a single timestamped line. The full reload that
                ' follows then shows just that line.
                IO.File.WriteAllBytes(CurrentFile, System.Text.Encoding.Default.GetBytes(String.Format(Strings2.LogClearedFormat & StringResolver.ResolveString(1583225779), DateTime.Now)))
                UpdateLogView(False)
            Catch ex1 As Exception
                MsgBox(ex1.Message)
            Finally
                fsWatch.EnableRaisingEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles the configuration menu item by letting the user choose the log font, starting from
    ''' the current one.
    ''' </summary>
    Private Sub mnuPopupFont_Click(sender As System.Object, e As System.EventArgs) Handles mnuPopupConfiguration.Click
        Dim dlg As New FontDialog

        With dlg
            .Font = txtLog.Font
            If .ShowDialog() = DialogResult.OK Then
                txtLog.Font = .Font
            End If
        End With
    End Sub

    Private Sub mnuPopupFind_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupFind.Click
        ' A single finder is created on first use and reused, so its state carries over between
        ' Find clicks.
        If m_textfinder Is Nothing Then
            m_textfinder = New RichTextBoxFinder(txtLog)
        End If

        m_textfinder.Show(ParentForm)
    End Sub

#End Region

#Region "Property Form: Config menu"


#End Region


#Region "other procedures"

    Private Sub ScrollToCurrentLine()
        Dim upleft As Point = New System.Drawing.Point(0, 0)

        Dim topLeftIndex As Integer = txtLog.GetCharIndexFromPosition(upleft)
        Dim bottomRightIndex As Integer = txtLog.GetCharIndexFromPosition(CType(txtLog.Size, System.Drawing.Point))

        Dim seekText As String = txtLog.Text.Substring(topLeftIndex, bottomRightIndex - topLeftIndex)
        Dim lines() As String = seekText.Split(ControlChars.Cr)

        Dim line As Integer = txtLog.GetLineFromCharIndex(topLeftIndex)
        For Each val As String In lines
            If val.Contains(StringResolver.ResolveString(1583225786)) Then
            End If
            line += 1
        Next
    End Sub

    Private Sub JumpToFolder()
        ' Opens the folder of the current log through the shell. Errors, such as a missing folder,
        ' are ignored.
        Dim tmplogfolder = IO.Path.GetDirectoryName(CurrentFile)

        Try
            Process.Start(tmplogfolder)
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
