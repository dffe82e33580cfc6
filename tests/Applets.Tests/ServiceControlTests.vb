''' <summary>
''' ServiceInstallerAPI over the sc stand-in (stubs/sc, put on PATH here, its table in a temp folder),
''' running the collector, and the service control page, whose links follow the status.
''' </summary>
Public Class ServiceControlTests
    Implements IDisposable

    ' The collector's page key and the service name that Show gives it: hidden strings give their ids.
    ' (The profile page stops in Show: its display name's format is a hidden string, Nothing here.)
    Private Const PageKey As String = "1583226675"
    Private Const Name As String = "1583226612"
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(ServiceControlTests).Assembly.Location), "..", "..", "..", ".."))
    Private Shared ReadOnly Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "FlowCollector")
    Private ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "fctest_sc_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Form As New Form

    Public Sub New()
        Dim sc As String = Path.Combine(Root, "stubs", "sc")
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(sc & ":") Then Environment.SetEnvironmentVariable("PATH", sc & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("SC_STUB_HOME", Home)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
        ' Deleting stops the service if a failed test left it running.
        ServiceInstallerAPI.UnInstallService(Name)
        Environment.SetEnvironmentVariable("SC_STUB_HOME", Nothing)
        If Directory.Exists(Home) Then Directory.Delete(Home, True)
        For Each f In {Path.Combine(Folder, Name & "X0X"), Path.Combine(Folder, Name & ".log"), Path.Combine(Path.GetTempPath(), "CoreFxPipe_" & Name)}
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub ServiceInstallerAPI_DrivesTheCollectorThroughSc_AndThePageLinksFollowTheStatus()
        Dim port As Integer = FreePort(), newPort As Integer = FreePort()
        Dim config As New FlowCollectorConfig With {.Ports = port.ToString, .BinLogPath = Path.Combine(Home, "bin"), .ConnectionString = "Data Source=tcp:127.0.0.1,1;Connect Timeout=1"}
        Directory.CreateDirectory(Folder)
        Serializer.ToXMLFile(config, Path.Combine(Folder, Name & "X0X"))
        Dim page As New ServicesController With {.Dock = DockStyle.Fill}
        m_Form.Controls.Add(page)
        m_Form.Show()
        page.Init(New TestHost)
        CType(page, IManagementApplet).Show(PageKey)

        ' Install, start and configure links; this page is no profile's, so configure stays enabled.
        Assert.Equal({True, False, True}, Links(page))
        Assert.False(ServiceInstallerAPI.ServiceSendSignal(Name, 129))
        Dim commandLine As String = Chr(34) & Path.Combine(Root, "FlowCollector", "bin", "Debug", "FlowCollector.exe") & Chr(34) & " " & Name
        Assert.True(ServiceInstallerAPI.InstallService(commandLine, Name, Nothing, Nothing, Nothing, Nothing))
        Assert.False(ServiceInstallerAPI.InstallService(commandLine, Name, Nothing, Nothing, Nothing, Nothing))
        Assert.Equal(System.ServiceProcess.ServiceControllerStatus.Stopped, ServiceInstallerAPI.ServiceStatus(Name))
        Assert.Equal({True, True, True}, Links(page))
        ' An installed service's account is shown, and the system account box locked.
        Assert.Equal("LocalSystem", Find(page, "txtUserAccount").Text)
        Assert.False(Find(page, "chkSystemAccount").Enabled)

        Click(Find(page, "lnkStart"))
        Assert.True(ServiceInstallerAPI.IsServiceRunning(Name))
        ' Running: no uninstall; the start link now stops.
        Assert.Equal({False, True, True}, Links(page))

        ' Command 129 reaches the service through its pipe: the reload opens the new port.
        config.Ports = newPort.ToString
        Serializer.ToXMLFile(config, Path.Combine(Folder, Name & "X0X"))
        Assert.True(ServiceInstallerAPI.ServiceSendSignal(Name, 129))
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not Listening(newPort) AndAlso clock.Elapsed.TotalSeconds < 30
            Threading.Thread.Sleep(100)
        End While
        Assert.True(Listening(newPort))

        Click(Find(page, "lnkStart"))
        Assert.Equal(System.ServiceProcess.ServiceControllerStatus.Stopped, ServiceInstallerAPI.ServiceStatus(Name))
        Assert.False(ServiceInstallerAPI.ServiceSendSignal(Name, 129))
        Assert.True(ServiceInstallerAPI.UnInstallService(Name))
        Assert.False(ServiceInstallerAPI.IsServiceInstalled(Name))
        Assert.Equal({True, False, True}, Links(page))
    End Sub

    <Fact>
    Public Sub Install_WithoutTheSystemAccount_TakesTheAccountTypedIn()
        Dim page As New ServicesController With {.Dock = DockStyle.Fill}
        m_Form.Controls.Add(page)
        m_Form.Show()
        page.Init(New TestHost)
        CType(page, IManagementApplet).Show(PageKey)
        CType(Find(page, "chkSystemAccount"), CheckBox).Checked = False
        Find(page, "txtUserAccount").Text = "collector"
        Find(page, "txtUserPassword").Text = "secret"
        Click(Find(page, "lnkInstall"))
        Assert.Equal("collector", ServiceInstallerAPI.GetServiceUsername(Name))
    End Sub

    ''' <summary>Enabled of the install, start and configure links after the page's refresh button.</summary>
    Private Shared Function Links(page As ServicesController) As Boolean()
        page.ToolbarPressed("1583228498")
        Return {Find(page, "lnkInstall").Enabled, Find(page, "lnkStart").Enabled, Find(page, "lnkConfigure").Enabled}
    End Function

    Private Shared Function Find(page As Control, name As String) As Control
        Return page.Controls.Find(name, True)(0)
    End Function

    ''' <summary>Clicks a link as the user would: its LinkClicked event reaches the page's handler.</summary>
    Private Shared Sub Click(link As Control)
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(Nothing)})
    End Sub

    Private Shared Function FreePort() As Integer
        Using probe As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
            Return CType(probe.Client.LocalEndPoint, Net.IPEndPoint).Port
        End Using
    End Function

    ''' <summary>Whether a UDP socket of this machine is bound to the port (Mono's sockets share ports, so a bind tells nothing).</summary>
    Private Shared Function Listening(port As Integer) As Boolean
        Return File.ReadAllText("/proc/net/udp").Contains(":" & port.ToString("X4") & " 00000000:0000")
    End Function
End Class
