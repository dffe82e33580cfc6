''' <summary>The console's part as the tests play it: options from a table, buttons and tree items noted.</summary>
Friend Class TestHost
    Implements IManagementHost
    ''' <summary>
    ''' GetOption indexes this table, so any key that is not listed throws KeyNotFoundException and
    ''' fails the test. Edition is Tests, the same word as in the fc_Tests.xml settings file the
    ''' tests use.
    ''' </summary>
    Public ReadOnly Options As New Dictionary(Of String, Object) From {{"COLLECTOR", "COLLECTOR"}, {"Edition", "Tests"}, {"RemoveEnabledProtocolCodes", ""}, {"1583228547", ""}, {"1583227248", ""}}
    Public ReadOnly Buttons As New List(Of String)

    ''' <summary>
    ''' Only keys are noted, and text and type are ignored; RemoveButton takes out the first
    ''' matching key.
    ''' </summary>
    Public Sub AddButton(Key As String, Text As String, Optional Buttontype As ManagementButtonTypeEnum = ManagementButtonTypeEnum.Button) Implements IManagementHost.AddButton
        Buttons.Add(Key)
    End Sub
    Public Sub RemoveButton(Key As String) Implements IManagementHost.RemoveButton
        Buttons.Remove(Key)
    End Sub
    Public Function GetOption(key As String) As Object Implements IManagementHost.GetOption
        Return Options(key)
    End Function
    ''' <summary>
    ''' There is no tree, so selecting and adding nodes do nothing.
    ''' </summary>
    Public Sub SelectNode(key As String) Implements IManagementHost.SelectNode
    End Sub
    Public Sub AddTreeSubitem(Key As String, Text As String, Optional ParentKey As String = "") Implements IManagementHost.AddTreeSubitem
    End Sub
End Class

''' <summary>
''' Each page through the applet as the host drives it. The applets name their files under the
''' machine's common application data folder; the files a test touches are put back afterwards.
''' </summary>
Public Class AppletsTests
    Implements IDisposable

    ''' <summary>
    ''' Shared, so the folder path is worked out once for the class, while the file paths below are
    ''' per instance.
    ''' </summary>
    Private Shared ReadOnly Common As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "1583225061")
    Private ReadOnly SettingsFile As String = Path.Combine(Common, "fc_Tests.xml")
    Private ReadOnly AggregatorFile As String = Path.Combine(Common, "fc2.xml")
    Private ReadOnly LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "1583225033", "1583225835")
    ''' <summary>
    ''' Each path maps to its bytes from before the test, or Nothing when the file did not exist.
    ''' </summary>
    Private ReadOnly m_Saved As New Dictionary(Of String, Byte())
    ''' <summary>
    ''' Pages are placed on this form and shown, so their controls have handles before Init and Show
    ''' run.
    ''' </summary>
    Private ReadOnly m_Form As New Form

    Public Sub New()
        ' xUnit builds a new instance for each test, so the snapshot is taken before every test;
        ' creating the directories lets both the test writes and the restore in Dispose succeed.
        For Each f In {SettingsFile, AggregatorFile, LogFile}
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            m_Saved(f) = If(File.Exists(f), File.ReadAllBytes(f), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' The form and its pages are disposed before the files are put back; files that did not exist
    ''' are deleted, and File.Delete does not throw when they are already gone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
        For Each pair In m_Saved
            If pair.Value Is Nothing Then File.Delete(pair.Key) Else File.WriteAllBytes(pair.Key, pair.Value)
        Next
    End Sub

    ''' <summary>
    ''' T must be a Control to sit on the form, an applet for Init and Show, and have a
    ''' parameterless constructor for New T; each call uses a new TestHost that the test cannot
    ''' reach.
    ''' </summary>
    Private Function Open(Of T As {Control, IManagementApplet, New})(key As String) As T
        Dim applet As New T With {.Dock = DockStyle.Fill}
        m_Form.Controls.Add(applet)
        m_Form.Show()
        applet.Init(New TestHost)
        ' The call goes through the interface, so it reaches the applet's Show(key) and not
        ' Control.Show.
        CType(applet, IManagementApplet).Show(key)
        Return applet
    End Function

    Private Shared Function Box(page As Control, name As String) As Control
        ' The search covers all descendants by Name; when none is found, indexing the empty array
        ' throws IndexOutOfRangeException and fails the test.
        Return page.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Depth-first, each control is yielded before its children, so nested containers in a dialog
    ''' are counted too.
    ''' </summary>
    Private Shared Iterator Function All(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In All(child)
                Yield grandChild
            Next
        Next
    End Function

    ''' <summary>Runs show; the first modal dialog that it opens is handed to answer, which closes it.</summary>
    Private Shared Sub WithDialog(show As Action, answer As Action(Of Form))
        ' The Tick event marks this as the Windows Forms timer, so its ticks run on the UI thread
        ' inside the message loop of the modal dialog that show opens, once every 100 ms.
        Using poll As New Timer With {.Interval = 100}
            AddHandler poll.Tick, Sub()
                                      ' m_Form is shown modelessly, so it is never picked; the
                                      ' handle check skips a modal form that is not yet on screen.
                                      Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso f.IsHandleCreated)
                                      If dialog Is Nothing Then Return
                                      ' The timer stops before answer runs, so a later tick cannot
                                      ' hand over the same dialog again; answer must close it, or
                                      ' show never returns.
                                      poll.Stop()
                                      answer(dialog)
                                  End Sub
            poll.Start()
            ' show blocks in the modal loop; once it returns, the Using disposes the timer, even
            ' if no dialog was found.
            show()
        End Using
    End Sub

    <Fact>
    Public Sub SettingsPage_SavesTheEditedValuesAndKeepsTheFlowSources()
        ' MaxBinFileSize is held in bytes and shown in megabytes: 5 * 1048576 = 5242880 appears as
        ' "5", and saving "10" must give 10 * 1048576 = 10485760.
        Dim config As New FlowCollectorConfig With {.Ports = "2055", .MaxBinFileSize = 5 * 1048576L}
        config.FlowSources = New List(Of FlowSource) From {New FlowSource With {.Address = "127.0.0.1", .Description = "router", .IsActive = True}}
        Serializer.ToXMLFile(config, SettingsFile)

        Dim page = Open(Of IPCollectorEdit)("IPCOLLECTOR")
        Assert.Equal("2055", Box(page, "txtPort").Text)
        Assert.Equal("5", Box(page, "txtMaxLogSize").Text)
        Box(page, "txtPort").Text = "2055,9995"
        Box(page, "txtMaxLogSize").Text = "10"
        Assert.True(page.ToolbarPressed("ipsave"))

        Dim saved = Serializer.FromXMLFile(Of FlowCollectorConfig)(New FlowCollectorConfig, SettingsFile)
        Assert.Equal("2055,9995", saved.Ports)
        Assert.Equal(10485760L, saved.MaxBinFileSize)
        ' Only the "Asia" edition aggregates to SQL Server.
        Assert.Equal(FlowCollectorConfig.AggregatorTypeEnum.File, saved.AggregateType)
        ' The flow sources are not on the page, so the save must carry the list over from the file
        ' unchanged.
        Assert.Equal("127.0.0.1", Assert.Single(saved.FlowSources).Address)
    End Sub

    Private Sub WriteAggregatorFile(interval As Integer, ParamArray fields As String())
        Dim options As New StandaloneAggregatorConfiguration With {.AggregateKeyFields = New List(Of String)(fields)}
        Serializer.ToXMLFile(New FlowCollectorConfig With {.DatabaseFlushInterval = interval, .AggregatorSpecialOptions = Serializer.ToXML(options)}, AggregatorFile)
    End Sub

    <Fact>
    Public Sub AggregationPage_SavesTheIntervalAndTheCheckedFields()
        ' The first name of TemplateType is taken, so the field is one the enum really has.
        Dim field As String = [Enum].GetNames(GetType(TemplateType))(0)
        ' The aggregator options are stored as XML text inside the config, and they are read back
        ' the same way below.
        WriteAggregatorFile(60, field)
        Dim page = Open(Of AggregatorEdit)("SETT_AGGREGATOR")
        Assert.Equal("60", Box(page, "txtDatabaseSaveInterval").Text)
        Box(page, "txtDatabaseSaveInterval").Text = "300"
        Assert.True(page.ToolbarPressed("Save"))

        Dim saved = Serializer.FromXMLFile(Of FlowCollectorConfig)(New FlowCollectorConfig, AggregatorFile)
        Assert.Equal(300, saved.DatabaseFlushInterval)
        Dim options = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(New StandaloneAggregatorConfiguration, saved.AggregatorSpecialOptions)
        Assert.Equal({field}, options.AggregateKeyFields.ToArray)
    End Sub

    <Fact>
    Public Sub AggregationPage_AnUnreadableFileIsLeftAsItIs()
        ' The file is cut short inside its first element, so it cannot be read as XML; the page
        ' must report that in a modal dialog and leave the text as it was.
        File.WriteAllText(AggregatorFile, "<FlowCollectorConfig")
        Dim page = Open(Of AggregatorEdit)("SETT_AGGREGATOR")
        Box(page, "txtDatabaseSaveInterval").Text = "300"
        Dim told As Boolean = False
        ' ToolbarPressed's result is dropped here; told turns True only if a modal dialog opened
        ' during the call.
        WithDialog(Sub() page.ToolbarPressed("SAVE"), Sub(d)
                                                           told = True
                                                           d.Close()
                                                       End Sub)
        Assert.True(told)
        Assert.Equal("<FlowCollectorConfig", File.ReadAllText(AggregatorFile))
    End Sub

    <Fact>
    Public Sub AggregationPage_AnIntervalThatIsNoNumberWritesNothing()
        ' No fields are given, so the key field list is empty and only the interval matters.
        WriteAggregatorFile(60)
        Dim before = File.ReadAllBytes(AggregatorFile)
        Dim page = Open(Of AggregatorEdit)("SETT_AGGREGATOR")
        Box(page, "txtDatabaseSaveInterval").Text = "soon"
        ' The exception has to leave ToolbarPressed itself, and the byte comparison then shows
        ' that nothing was written, not even in part.
        Assert.Throws(Of FormatException)(Function() page.ToolbarPressed("SAVE"))
        Assert.Equal(before, File.ReadAllBytes(AggregatorFile))
    End Sub

    ''' <summary>Types each character into the box as a keystroke does (WM_CHAR through its window procedure).</summary>
    Private Shared Sub Type(target As Control, text As String)
        ' WndProc is protected on Control, so it is reached through reflection; invoking it
        ' directly runs the KeyPress handling at once instead of through the message queue, and
        ' target.Handle creates the window if it has none.
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        For Each c In text
            wndProc.Invoke(target, {Message.Create(target.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
        Next
    End Sub

    <Fact>
    Public Sub DigitBoxes_RefuseALetterAndKeepADigit()
        Serializer.ToXMLFile(New FlowCollectorConfig With {.Ports = "2055"}, SettingsFile)
        WriteAggregatorFile(60)
        For Each target In {Box(Open(Of IPCollectorEdit)("IPCOLLECTOR"), "txtMaxLogSize"), Box(Open(Of AggregatorEdit)("SETT_AGGREGATOR"), "txtDatabaseSaveInterval")}
            ' The box is emptied so only the typed text remains: the letter in "x7" must be
            ' refused and the digit kept.
            target.Text = ""
            Type(target, "x7")
            Assert.Equal("7", target.Text)
        Next
    End Sub

    ''' <summary>
    ''' Messages are pumped so that work the page posts to the UI thread can run; after 10 seconds
    ''' it stops without failing, and the assert that follows reports the result.
    ''' </summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim until = DateTime.Now.AddSeconds(10)
        Do Until condition() OrElse DateTime.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    <Fact>
    Public Sub LogViewer_AppendsWhatTheLogGainsAndReloadsWhenItShrinks()
        File.WriteAllText(LogFile, "first" & vbLf)
        Dim page = Open(Of ServicesLogEdit)("1583225971")
        Dim log = Box(page, "txtLog")
        Assert.Equal("first" & vbLf, log.Text)

        ' The file only grows here, so the viewer must add the new line after the first one.
        File.AppendAllText(LogFile, "second" & vbLf)
        WaitFor(Function() log.Text.Contains("second"))
        Assert.Equal("first" & vbLf & "second" & vbLf, log.Text)

        ' The new content is 4 bytes against the 13 before, so the file has shrunk and the viewer
        ' must reload it instead of appending.
        File.WriteAllText(LogFile, "new" & vbLf)
        WaitFor(Function() Not log.Text.Contains("first"))
        Assert.Equal("new" & vbLf, log.Text)
    End Sub

    <Fact>
    Public Sub LogViewer_ReloadShowsOnlyTheLast640000Bytes()
        File.WriteAllText(LogFile, "x")
        Dim page = Open(Of ServicesLogEdit)("1583225971")
        ' The file is 740000 bytes; a reload keeps only the last 640000, all of them "b", and
        ' drops the 100000 "a" characters.
        File.WriteAllText(LogFile, New String("a"c, 100000) & New String("b"c, 640000))
        Assert.True(page.ToolbarPressed("1583228498"))
        Assert.Equal(New String("b"c, 640000), Box(page, "txtLog").Text)
    End Sub

    <Fact>
    Public Sub SQLLogin_ConvertsToAdoAndBack()
        Dim login As New SQLLogin With {.ConnectionString = "Data Source=srv;Initial Catalog=flows;User ID=collector;Password=pw", .Driver = 0}
        Dim ado As String = login.ToADO()
        ' The expected prefix is NetToAdo's SQLOLEDB output: the provider is put first and the
        ' builder's keywords follow in their own order.
        Assert.StartsWith("Provider=SQLOLEDB.1;Data Source=srv;Initial Catalog=flows;User ID=collector;Password=pw", ado)
        login.FromAdo(ado)
        ' The expected string is AdoToNet's layout when an Initial Catalog is present: a fixed key
        ' order, empty Encrypt and TrustServerCertificate, and no Integrated Security because the
        ' input had none.
        Assert.Equal("Data Source=srv;User Id=collector;Password=pw;Encrypt=;Initial Catalog=flows;TrustServerCertificate=;", login.ConnectionString)
    End Sub

    <Fact>
    Public Sub SQLLogin_ShownTwice_AddsItsExtraRowsOnce()
        Dim login As New SQLLogin With {.DriverVisible = True, .AutoConnectVisible = True}
        login.Create("Data Source=127.0.0.1,1;Initial Catalog=flows;User ID=collector;Password=pw")
        Dim seen As New List(Of String)
        For i = 1 To 2
            WithDialog(Sub() login.ShowDialog(), Sub(d)
                                                     ' The height and the number of combo boxes and check
                                                     ' boxes are noted for each showing; if they match,
                                                     ' the second showing added no extra rows.
                                                     seen.Add(d.Height & "/" & All(d).OfType(Of ComboBox)().Count() & "/" & All(d).OfType(Of CheckBox)().Count())
                                                     ' Setting DialogResult on a modal form closes it and
                                                     ' lets ShowDialog return.
                                                     d.DialogResult = DialogResult.Cancel
                                                 End Sub)
        Next
        login.Dispose()
        Assert.Equal(seen(0), seen(1))
    End Sub

    <Fact>
    Public Sub SQLLogin_DecodeGivesBackTheEncodedPassword()
        Dim login As New SQLLogin
        ' A fixed salt makes the round trip repeatable, and the "ä" checks that a non-ASCII
        ' character survives it.
        Dim salt As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}
        Dim secret As String = login.Encode("pässword", "phrase", salt)
        ' The encoded text must differ from the plain password, and decoding it with the same
        ' phrase and salt must give the password back.
        Assert.NotEqual("pässword", secret)
        Assert.Equal("pässword", login.Decode(secret, "phrase", salt))
    End Sub
End Class
