' Shows one Windows service, chosen by the host key, and reports its state, and lets the user
' install, uninstall, start or stop it and pick the account it runs under. Init registers tree
' items with the host and reads options. When the process is not elevated, Init hides the action
' panel and shows a restart link instead. Show maps a key accepted by CanProcess to the node key,
' service name, command line and display name held in fields, then refreshes the view and starts a
' timer. Each tick, and a matching toolbar key, calls RefreshServiceState, which rereads the
' service status and derives link texts, enabled flags and credential controls from it.
Imports System.IO
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components.UAC.VistaTools
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Text
Imports QuataRo.FlowCollector.Configuration.ConfigurationOperations
Imports QuataRo.FlowCollector.Configuration
Imports QuataRo.FlowCollector.Configuration.Configuration
Imports QuataRo.FlowCollector.Configuration.REnumerations

Public Class ServicesController
    Implements IManagementApplet

    ''' <summary>
    ''' Base of the host node paths built by the configure and log link handlers; set by Show for
    ''' each branch.
    ''' </summary>
    Private vvNodeKey As String
    Private vvServiceName As String
    Private vvProfileName As String
    Private vvCommandLine As String
    Private vvDisplayName As String
    Private vvShortDescription As String
    ''' <summary>
    ''' Only Show's last branch sets this to True; RefreshServiceState reads it to decide whether
    ''' the configure link can be used while the service runs.
    ''' </summary>
    Private IsAppletForProfile As Boolean = False
    Private mHost As IManagementHost
    Private ServiceType As String
    ''' <summary>
    ''' Set in Init from the elevation check; true when the process runs without elevation.
    ''' </summary>
    Private mNotElevated As Boolean
    ''' <summary>
    ''' Read from a host option in Init; Show's second branch builds the service name and profile
    ''' name from it, so Init must run before Show.
    ''' </summary>
    Private vvSVCExecutable As String
    Private Sub vvFixGroupSizes()
        Try
        Catch
        End Try
    End Sub
    Private Sub tmrRefreshStatus_Tick( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs _
     ) Handles RefreshStatusTimer.Tick
        ' The timer is started by Show, so the displayed status is polled for as long as the page
        ' is shown.
        RefreshServiceState()
    End Sub


    Private Sub lnkConfigure_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ConfigureLink.LinkClicked
        ' For profile keys, Show sets vvNodeKey to this same resolved value, so the link
        ' does nothing on profile pages.
        If vvNodeKey = StringResolver.ResolveString(1583226383) Then Exit Sub
        Try
            ' "/" and the name are appended only for a non-empty vvProfileName. Any failure while
            ' selecting the node is ignored.
            Dim userstr As String = vvNodeKey & StringResolver.ResolveString(1583226269) & If(vvProfileName.Length > 0, "/" & vvProfileName, String.Empty)
            ' The host moves to the built node path; the Try around it keeps a bad path from
            ' reaching the user.
            mHost.SelectNode(userstr)
        Catch : End Try
    End Sub
    Private Sub vvInstallClick(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles InstallLink.LinkClicked
        ' A single link both installs and uninstalls, depending on whether the service exists when
        ' clicked.
        If ServiceInstallerAPI.IsServiceInstalled(vvServiceName) Then

            ' Uninstall only happens when the user answers Yes to the Strings2.oe prompt.
            If MsgBox(Strings2.oe(), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ServiceInstallerAPI.UnInstallService(vvServiceName)

            End If
        Else


            Dim ResultaccessRight As Integer

            If SystemAccountCheck.Checked = False Then
                If String.Compare(UserAccountBox.Text, StringResolver.ResolveString(1583226319), True) = 0 Then
                    ResultaccessRight = 0
                Else
                    ResultaccessRight = 1

                End If
            End If
            ' Add the privilege before continuing with the install
            WindowsAccountRights.SetLogonAsServicePrivelege(UserAccountBox.Text)

            ' Without the system account the service runs under the account and password typed in.
            ServiceInstallerAPI.InstallService(vvCommandLine, vvServiceName, vvDisplayName, If(SystemAccountCheck.Checked, Nothing, UserAccountBox.Text), If(SystemAccountCheck.Checked, Nothing, UserPasswordBox.Text), Nothing)

        End If
    End Sub

    Private Sub RefreshServiceState()

        ' Show must run first, because vvProfileName is dereferenced here and must not be Nothing.
        ProfileNameLabel.Text = vvProfileName
        ProfileDescrLabel.Visible = (vvProfileName.Length > 0)

        'unpack service status value to determine progn state 
        Dim vServiceStatus As ServiceControllerStatus = ServiceInstallerAPI.ServiceStatus(vvServiceName)
        ' Every case below assigns this, so the empty default is only a starting value.
        Dim vServiceState As String = String.Empty

        Select Case vServiceStatus

            Case ServiceControllerStatus.Stopped
                vServiceState = Strings2.oc()
            Case ServiceControllerStatus.StopPending
                vServiceState = Strings2.od()
            Case ServiceControllerStatus.Running
                vServiceState = Strings2.oa()
            Case ServiceControllerStatus.StartPending
                vServiceState = Strings2.ob()
            Case ServiceControllerStatus.Paused
                vServiceState = Strings2.ny()
            Case ServiceControllerStatus.PausePending
                vServiceState = Strings2.nz()
            Case ServiceControllerStatus.ContinuePending
                vServiceState = Strings2.nw()
            ' Status -1 is outside the enum, so it lands here; the same branch also enables the
            ' system account check box and lets the credentials panel follow it.
            Case Else
                vServiceState = Strings2.nx()

                'Check if this setup requires credentials
                SystemAccountCheck.Enabled = True
                CredentialsPanel.Enabled = Not SystemAccountCheck.Checked

        End Select

        'Update Credentials if the service is installed
        If Not vServiceStatus = -1 Then
            ' For any value other than -1 the credential controls are locked and refilled from the
            ' service's configured account, overriding what the Case Else set.
            CredentialsPanel.Enabled = False
            SystemAccountCheck.Enabled = False
            UserAccountBox.Text = ServiceInstallerAPI.GetServiceUsername(vvServiceName)
            ' The check box is ticked only on an exact, case-sensitive match of the stored account
            ' name with the resolved string.
            SystemAccountCheck.Checked = (UserAccountBox.Text.CompareTo(StringResolver.ResolveString(1583226365)) = 0)

        End If

        StateLabel.Text = vServiceState

        Dim enableExecutionControl = False

        ' A pending state (continue, stop, start or pause) leaves enableExecutionControl False, so
        ' every action link is disabled until the service settles.
        If vServiceStatus = ServiceControllerStatus.ContinuePending Or _
                vServiceStatus = ServiceControllerStatus.StopPending Or _
                 vServiceStatus = ServiceControllerStatus.StartPending Or _
                 vServiceStatus = ServiceControllerStatus.PausePending Then
        Else : enableExecutionControl = True


        End If
        If vServiceStatus = ServiceControllerStatus.Running Then
            StartLink.Text = Strings2.nu
        Else
            StartLink.Text = Strings2.nt

        End If

        ' -1 chooses the Strings2.ns text; any other status chooses Strings2.nv, matching the
        ' install or uninstall behaviour of the click handler.
        If vServiceStatus = -1 Then
            InstallLink.Text = Strings2.ns
        Else : InstallLink.Text = Strings2.nv
        End If
        ' Uninstall is blocked while the service runs, so the service must be stopped first.
        InstallLink.Enabled = enableExecutionControl And Not (vServiceStatus = ServiceControllerStatus.Running)

        StartLink.Enabled = (enableExecutionControl = True) And Not (vServiceStatus = -1)
        ' And binds tighter than Or, so this is Not IsAppletForProfile Or (not running And not
        ' pending): non-profile pages always enable the link; profile pages enable it only when
        ' the service is settled and not running.
        ConfigureLink.Enabled = Not (IsAppletForProfile) Or Not (vServiceStatus = ServiceControllerStatus.Running) And enableExecutionControl


    End Sub

    Private Sub chkSystemAccount_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SystemAccountCheck.CheckedChanged
        ' Typed credentials apply only when the system account is not used.
        CredentialsPanel.Enabled = Not SystemAccountCheck.Checked
    End Sub

    Private Sub lnkShowLog_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShowLogLink.LinkClicked
        Dim nodepath As String
        Try
            ' Built like the configure path but with a different suffix; a non-empty profile name
            ' adds "/" and the name, and any failure is ignored.
            nodepath = vvNodeKey & StringResolver.ResolveString(1583226347) & If(vvProfileName.Length > 0, "/" & vvProfileName, String.Empty)

            mHost.SelectNode(nodepath)


        Catch : End Try
    End Sub

    Private Sub lnkStartLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles StartLink.LinkClicked
        ' The same link toggles: a running service is stopped, otherwise a start is tried and any
        ' start error is shown in a message box.
        If ServiceInstallerAPI.IsServiceRunning(vvServiceName) Then
            ServiceInstallerAPI.StopService(vvServiceName)
        Else
            Try
                ServiceInstallerAPI.StartService(vvServiceName)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If
    End Sub

    Private Sub txtUserPassword_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserPasswordBox.Enter
        ' Selecting all text on focus lets a new password replace the old one.
        Me.UserPasswordBox.SelectAll()
    End Sub


    Private Sub txtUserAccount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UserAccountBox.KeyPress, UserPasswordBox.KeyPress

        Dim keyChars(0) As Char
        keyChars(0) = e.KeyChar
        ' The first byte of the UTF-16 little-endian encoding is the low byte of the character, so
        ' each key is replaced by Chr of that byte; for example U+0141 has low byte 0x41 and
        ' becomes "A", while plain ASCII keys stay unchanged.
        Dim theKeyConverted As Char = Chr(Encoding.Unicode.GetBytes(keyChars)(0))
        If Not e.KeyChar = theKeyConverted Then e.KeyChar = theKeyConverted
    End Sub
    Private Sub btnBrowse_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) _
                            Handles BrowseButton.Click
        Try
            Dim iBrowser As tsADUsersBrowser.BrowserClass = _
                New tsADUsersBrowser.BrowserClassClass
            Dim arrSelecteduser As Array

            ' The browser is shown over this control's window and returns the chosen objects as an
            ' array.
            arrSelecteduser = iBrowser.GetObjects(Me.Handle)
            For Each sItem In arrSelecteduser


                Dim ksItem As String = sItem.ToString
                Dim arrName() As String
                arrName = ksItem.Split("/")
                ' Paths with fewer than three parts leave the box unchanged; for "x/y/z" the last
                ' two parts give "y\z".
                If arrName.Length > 2 Then
                    UserAccountBox.Text = arrName(arrName.GetUpperBound(0) - 1) & "\" & arrName(arrName.GetUpperBound(0))
                End If

                ' Only the first selected object is used.
                Exit For

            Next


        Catch ex As Exception

        End Try

    End Sub

    Private Sub lnkRestartProcessLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles RestartLink.LinkClicked
        UAC.VistaTools.RestartElevated()
    End Sub

    Public Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init
        mHost = pSettings
        ' Three tree subitems are registered, keyed by the same resolved strings that CanProcess
        ' and Show compare against for the service nodes.
        mHost.AddTreeSubitem(StringResolver.ResolveString(1583226675) _
                               , Strings2.kn() _
                               , String.Empty)
        mHost.AddTreeSubitem(StringResolver.ResolveString(1583227214) _
                      , Strings2.ht() _
                      , String.Empty)
        mHost.AddTreeSubitem(StringResolver.ResolveString(1583226660) _
                     , Strings2.dq() _
                     , String.Empty)

        ' Any failure while reading options or checking elevation is swallowed, leaving the panels
        ' as they were.
        Try
            Me.ServiceType = CStr(mHost.GetOption(StringResolver.ResolveString(1583228547)))

            Me.vvSVCExecutable = CStr(mHost.GetOption(StringResolver.ResolveString(1583227248)))

            ' NOT running in elevated mode
            mNotElevated = Not UAC.VistaTools.IsElevated
            ' Without elevation the service actions are hidden and only the restart link, with the
            ' UAC shield image, is offered.
            If mNotElevated Then
                Me.ActionPanel.Visible = False
                Me.RestartLink.Visible = True
                Me.ShieldPicture.Image = UAC.VistaTools.GetUacShieldImage
            Else
                Me.ActionPanel.Visible = True
                Me.RestartLink.Visible = False
            End If

        Catch e As Exception

        End Try

    End Sub

    Public Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick
        ' Item clicks and popup menus are not handled here, so False is returned for every key.
        Return False
    End Function

    Public Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu
        Return False

    End Function

    Public Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' The key is uppercased before matching, so only the resolved string is compared as given.
        Dim strKey As String = UCase(Key)

        Select Case strKey
            Case StringResolver.ResolveString(1583228498)

                RefreshServiceState()


            Case Else

                Return False

        End Select

        ' True is returned only for the refresh key; every other key returns False from the Case
        ' Else.
        Return True
    End Function



    Public Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess
        ' Exact equality is used for two keys and Like pattern matching for the others, the same
        ' tests Show uses to pick its branch.
        Return Key = StringResolver.ResolveString(1583226675) Or _
               Key Like StringResolver.ResolveString(1583226581) Or _
               Key = StringResolver.ResolveString(1583226660) Or _
               Key Like StringResolver.ResolveString(1583226565)
    End Function

    Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function

    Public Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show
        Try
            ' The branches are tried in order and the first match wins; a key matching none leaves
            ' every field as the previous Show call set it.
            If Key = StringResolver.ResolveString(1583226675) Then
                Me.vvNodeKey = StringResolver.ResolveString(1583226675)
                Me.vvServiceName = StringResolver.ResolveString(1583226612)
                Me.vvProfileName = String.Empty
                ' The executable path is taken from the folder of the running application and
                ' wrapped in quotes so spaces in the path keep it as one argument.
                Me.vvCommandLine = Chr(34) & Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), StringResolver.ResolveString(1583226604)) & Chr(34)
                Me.vvDisplayName = Strings2.kp()
                Me.vvShortDescription = Strings2.ko()

                Me.ServiceTipLabel.Text = Strings2.kq()
                Me.IsAppletForProfile = False

            ElseIf Key Like StringResolver.ResolveString(1583226581) Then
                Me.vvNodeKey = StringResolver.ResolveString(1583227214)
                Me.vvServiceName = String.Format(StringResolver.ResolveString(1583228362), vvSVCExecutable)
                ' vvProfileName is non-empty here, so the configure and log paths get "/" and this
                ' name appended.
                Me.vvProfileName = Me.vvSVCExecutable
                Me.vvCommandLine = String.Format(StringResolver.ResolveString(1583226500), Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), StringResolver.ResolveString(1583226548)), vvProfileName)
                Me.vvDisplayName = StringResolver.ResolveString(1583226540)
                Me.vvShortDescription = Strings2.hu()
                Me.ServiceTipLabel.Text = Strings2.ia()
                Me.IsAppletForProfile = False
            ElseIf Key = StringResolver.ResolveString(1583226660) Then

                Me.vvNodeKey = StringResolver.ResolveString(1583226660)
                Me.vvServiceName = StringResolver.ResolveString(1583226487)
                Me.vvProfileName = String.Empty
                Me.vvCommandLine = Chr(34) & Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), StringResolver.ResolveString(1583226468)) & Chr(34)
                Me.vvDisplayName = Strings2.ds()
                Me.vvShortDescription = Strings2.dr()
                Me.ServiceTipLabel.Text = Strings2.dv()
                Me.IsAppletForProfile = False

            ElseIf Key Like StringResolver.ResolveString(1583226565) Then
                'This branch will be executed for all profiles

                Me.vvNodeKey = StringResolver.ResolveString(1583226383)
                ' Everything after the first "/" becomes the profile name; for "abc/p1" IndexOf
                ' returns 3 and the name is "p1", and a key without "/" gives IndexOf -1, so the
                ' whole key is used.
                Me.vvProfileName = Key.Substring(Key.IndexOf("/") + 1)
                Me.vvServiceName = StringResolver.ResolveString(1583226416) & vvProfileName
                ' The profile name is appended after a resolved string, so each profile gets its
                ' own command line and, from the line above, its own service name.
                Me.vvCommandLine = Chr(34) & Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), StringResolver.ResolveString(1583226414)) & StringResolver.ResolveString(1583226328) & vvProfileName

                Me.vvDisplayName = String.Format(Strings2.jb(), vvProfileName)
                Me.vvShortDescription = Strings2.ja()
                Me.ServiceTipLabel.Text = Strings2.jg()
                Me.IsAppletForProfile = True
            End If
            ' The view is refreshed right away instead of waiting for the first timer tick.
            RefreshServiceState()
            vvFixGroupSizes()
            RefreshStatusTimer.Start()
        Catch ex As Exception

            ' Any failure during setup is shown to the user in full, and Show still returns True.
            MsgBox(ex.ToString)


        End Try
        Return True
    End Function

    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return False
    End Function

    Public Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        ' Search is reported as unsupported by IsSearchSupported, and this returns True without
        ' doing anything.
        Return True
    End Function


End Class
