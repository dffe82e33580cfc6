<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServicesController
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServicesController))
        Me.ProfileDescrLabel = New System.Windows.Forms.Label
        Me.StatusDescrLabel = New System.Windows.Forms.Label
        Me.UserAccountLabel = New System.Windows.Forms.Label
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.InstallLink = New System.Windows.Forms.LinkLabel
        Me.StartLink = New System.Windows.Forms.LinkLabel
        Me.ShowLogLink = New System.Windows.Forms.LinkLabel
        Me.ConfigureLink = New System.Windows.Forms.LinkLabel
        Me.ProfileNameLabel = New System.Windows.Forms.Label
        Me.StateLabel = New System.Windows.Forms.Label
        Me.UserAccountBox = New System.Windows.Forms.TextBox
        Me.UserPasswordBox = New System.Windows.Forms.TextBox
        Me.RefreshStatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SystemAccountCheck = New System.Windows.Forms.CheckBox
        Me.CredentialsPanel = New System.Windows.Forms.Panel
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.ServiceTipLabel = New System.Windows.Forms.Label
        Me.IconPicture = New System.Windows.Forms.PictureBox
        Me.ElevationFrame = New QuataRo.Shared.Components.UI.FrameBar
        Me.ExecutionFrame = New QuataRo.Shared.Components.UI.FrameBar
        Me.ShieldPicture = New System.Windows.Forms.PictureBox
        Me.RestartLink = New System.Windows.Forms.LinkLabel
        Me.ActionPanel = New System.Windows.Forms.Panel
        Me.CredentialsPanel.SuspendLayout()
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShieldPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProfileDescrLabel
        '
        resources.ApplyResources(Me.ProfileDescrLabel, "lblProfileDescr")
        Me.ProfileDescrLabel.Name = "lblProfileDescr"
        '
        'StatusDescrLabel
        '
        resources.ApplyResources(Me.StatusDescrLabel, "lblStatusDescr")
        Me.StatusDescrLabel.Name = "lblStatusDescr"
        '
        'UserAccountLabel
        '
        resources.ApplyResources(Me.UserAccountLabel, "lblUserAccount")
        Me.UserAccountLabel.Name = "lblUserAccount"
        '
        'PasswordLabel
        '
        resources.ApplyResources(Me.PasswordLabel, "lblPassword")
        Me.PasswordLabel.Name = "lblPassword"
        '
        'InstallLink
        '
        resources.ApplyResources(Me.InstallLink, "lnkInstall")
        Me.InstallLink.Name = "lnkInstall"
        Me.InstallLink.TabStop = True
        '
        'StartLink
        '
        resources.ApplyResources(Me.StartLink, "lnkStart")
        Me.StartLink.Name = "lnkStart"
        Me.StartLink.TabStop = True
        '
        'ShowLogLink
        '
        resources.ApplyResources(Me.ShowLogLink, "lnkShowLog")
        Me.ShowLogLink.Name = "lnkShowLog"
        Me.ShowLogLink.TabStop = True
        '
        'ConfigureLink
        '
        resources.ApplyResources(Me.ConfigureLink, "lnkConfigure")
        Me.ConfigureLink.Name = "lnkConfigure"
        Me.ConfigureLink.TabStop = True
        '
        'ProfileNameLabel
        '
        resources.ApplyResources(Me.ProfileNameLabel, "lblProfileName")
        Me.ProfileNameLabel.Name = "lblProfileName"
        '
        'StateLabel
        '
        resources.ApplyResources(Me.StateLabel, "lblState")
        Me.StateLabel.Name = "lblState"
        '
        'UserAccountBox
        '
        resources.ApplyResources(Me.UserAccountBox, "txtUserAccount")
        Me.UserAccountBox.Name = "txtUserAccount"
        '
        'UserPasswordBox
        '
        resources.ApplyResources(Me.UserPasswordBox, "txtUserPassword")
        Me.UserPasswordBox.Name = "txtUserPassword"
        Me.UserPasswordBox.UseSystemPasswordChar = True
        '
        'RefreshStatusTimer
        '
        Me.RefreshStatusTimer.Interval = 500
        '
        'SystemAccountCheck
        '
        resources.ApplyResources(Me.SystemAccountCheck, "chkSystemAccount")
        Me.SystemAccountCheck.Checked = True
        Me.SystemAccountCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SystemAccountCheck.Name = "chkSystemAccount"
        Me.SystemAccountCheck.UseVisualStyleBackColor = True
        '
        'CredentialsPanel
        '
        Me.CredentialsPanel.Controls.Add(Me.BrowseButton)
        Me.CredentialsPanel.Controls.Add(Me.UserAccountBox)
        Me.CredentialsPanel.Controls.Add(Me.UserAccountLabel)
        Me.CredentialsPanel.Controls.Add(Me.UserPasswordBox)
        Me.CredentialsPanel.Controls.Add(Me.PasswordLabel)
        resources.ApplyResources(Me.CredentialsPanel, "pnlCredentials")
        Me.CredentialsPanel.Name = "pnlCredentials"
        '
        'BrowseButton
        '
        resources.ApplyResources(Me.BrowseButton, "btnBrowse")
        Me.BrowseButton.Name = "btnBrowse"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'ServiceTipLabel
        '
        resources.ApplyResources(Me.ServiceTipLabel, "lblsvcTip")
        Me.ServiceTipLabel.Name = "lblsvcTip"
        '
        'IconPicture
        '
        resources.ApplyResources(Me.IconPicture, "PictureBox1")
        Me.IconPicture.Name = "PictureBox1"
        Me.IconPicture.TabStop = False
        '
        'ElevationFrame
        '
        resources.ApplyResources(Me.ElevationFrame, "FrameBar1")
        Me.ElevationFrame.MinimumSize = New System.Drawing.Size(0, 26)
        Me.ElevationFrame.Name = "FrameBar1"
        Me.ElevationFrame.TabStop = False
        '
        'ExecutionFrame
        '
        resources.ApplyResources(Me.ExecutionFrame, "framExecutionControl")
        Me.ExecutionFrame.MinimumSize = New System.Drawing.Size(0, 26)
        Me.ExecutionFrame.Name = "framExecutionControl"
        Me.ExecutionFrame.TabStop = False
        '
        'ShieldPicture
        '
        resources.ApplyResources(Me.ShieldPicture, "picShieldInstall")
        Me.ShieldPicture.Name = "picShieldInstall"
        Me.ShieldPicture.TabStop = False
        '
        'RestartLink
        '
        resources.ApplyResources(Me.RestartLink, "lnkRestartProcess")
        Me.RestartLink.Name = "lnkRestartProcess"
        Me.RestartLink.TabStop = True
        '
        'ActionPanel
        '
        resources.ApplyResources(Me.ActionPanel, "Panel1")
        Me.ActionPanel.Controls.Add(Me.InstallLink)
        Me.ActionPanel.Controls.Add(Me.StartLink)
        Me.ActionPanel.Name = "Panel1"
        '
        'ServicesController
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Controls.Add(Me.ActionPanel)
        Me.Controls.Add(Me.RestartLink)
        Me.Controls.Add(Me.ShieldPicture)
        Me.Controls.Add(Me.IconPicture)
        Me.Controls.Add(Me.ElevationFrame)
        Me.Controls.Add(Me.ExecutionFrame)
        Me.Controls.Add(Me.ServiceTipLabel)
        Me.Controls.Add(Me.CredentialsPanel)
        Me.Controls.Add(Me.SystemAccountCheck)
        Me.Controls.Add(Me.StateLabel)
        Me.Controls.Add(Me.ProfileNameLabel)
        Me.Controls.Add(Me.ConfigureLink)
        Me.Controls.Add(Me.ShowLogLink)
        Me.Controls.Add(Me.StatusDescrLabel)
        Me.Controls.Add(Me.ProfileDescrLabel)
        Me.Name = "ServicesController"
        Me.CredentialsPanel.ResumeLayout(False)
        Me.CredentialsPanel.PerformLayout()
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShieldPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionPanel.ResumeLayout(False)
        Me.ActionPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProfileDescrLabel As System.Windows.Forms.Label
    Friend WithEvents StatusDescrLabel As System.Windows.Forms.Label
    Friend WithEvents UserAccountLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents InstallLink As System.Windows.Forms.LinkLabel
    Friend WithEvents StartLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ShowLogLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ConfigureLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents StateLabel As System.Windows.Forms.Label
    Friend WithEvents UserAccountBox As System.Windows.Forms.TextBox
    Friend WithEvents UserPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents RefreshStatusTimer As System.Windows.Forms.Timer
    Friend WithEvents SystemAccountCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ServiceTipLabel As System.Windows.Forms.Label
    Friend WithEvents ExecutionFrame As QuataRo.Shared.Components.UI.FrameBar
    Friend WithEvents ElevationFrame As QuataRo.Shared.Components.UI.FrameBar
    Friend WithEvents IconPicture As System.Windows.Forms.PictureBox
    Friend WithEvents CredentialsPanel As System.Windows.Forms.Panel
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ShieldPicture As System.Windows.Forms.PictureBox
    Friend WithEvents RestartLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ActionPanel As System.Windows.Forms.Panel

End Class
