<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SQLConnectDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutTable = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlServerName = New System.Windows.Forms.Panel()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.cmbServerName = New System.Windows.Forms.ComboBox()
        Me.pnlAuthentication = New System.Windows.Forms.Panel()
        Me.lblAuthentication = New System.Windows.Forms.Label()
        Me.cmbAuthentication = New System.Windows.Forms.ComboBox()
        Me.pnlUserName = New System.Windows.Forms.Panel()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.pnlPassword = New System.Windows.Forms.Panel()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.pnlSavePassword = New System.Windows.Forms.Panel()
        Me.chkSavePassword = New System.Windows.Forms.CheckBox()
        Me.pnlDatabaseName = New System.Windows.Forms.Panel()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.cmbDatabaseName = New System.Windows.Forms.ComboBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdTest = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.LayoutTable.SuspendLayout()
        Me.pnlServerName.SuspendLayout()
        Me.pnlAuthentication.SuspendLayout()
        Me.pnlUserName.SuspendLayout()
        Me.pnlPassword.SuspendLayout()
        Me.pnlSavePassword.SuspendLayout()
        Me.pnlDatabaseName.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayoutTable
        '
        Me.LayoutTable.AutoSize = True
        Me.LayoutTable.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LayoutTable.ColumnCount = 1
        Me.LayoutTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.LayoutTable.Controls.Add(Me.pnlServerName, 0, 0)
        Me.LayoutTable.Controls.Add(Me.pnlAuthentication, 0, 1)
        Me.LayoutTable.Controls.Add(Me.pnlUserName, 0, 2)
        Me.LayoutTable.Controls.Add(Me.pnlPassword, 0, 3)
        Me.LayoutTable.Controls.Add(Me.pnlSavePassword, 0, 4)
        Me.LayoutTable.Controls.Add(Me.pnlDatabaseName, 0, 5)
        Me.LayoutTable.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.AddRows
        Me.LayoutTable.Location = New System.Drawing.Point(0, 3)
        Me.LayoutTable.Name = "LayoutTable"
        Me.LayoutTable.RowCount = 6
        Me.LayoutTable.Size = New System.Drawing.Size(384, 198)
        Me.LayoutTable.TabIndex = 0
        '
        'pnlServerName
        '
        Me.pnlServerName.Controls.Add(Me.lblServerName)
        Me.pnlServerName.Controls.Add(Me.cmbServerName)
        Me.pnlServerName.Name = "pnlServerName"
        Me.pnlServerName.Size = New System.Drawing.Size(378, 27)
        Me.pnlServerName.TabIndex = 0
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.Location = New System.Drawing.Point(4, 6)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Text = "Server name:"
        '
        'cmbServerName
        '
        Me.cmbServerName.Location = New System.Drawing.Point(130, 3)
        Me.cmbServerName.Name = "cmbServerName"
        Me.cmbServerName.Size = New System.Drawing.Size(240, 21)
        Me.cmbServerName.TabIndex = 0
        '
        'pnlAuthentication
        '
        Me.pnlAuthentication.Controls.Add(Me.lblAuthentication)
        Me.pnlAuthentication.Controls.Add(Me.cmbAuthentication)
        Me.pnlAuthentication.Name = "pnlAuthentication"
        Me.pnlAuthentication.Size = New System.Drawing.Size(378, 27)
        Me.pnlAuthentication.TabIndex = 1
        '
        'lblAuthentication
        '
        Me.lblAuthentication.AutoSize = True
        Me.lblAuthentication.Location = New System.Drawing.Point(4, 6)
        Me.lblAuthentication.Name = "lblAuthentication"
        Me.lblAuthentication.Text = "Authentication:"
        '
        'cmbAuthentication
        '
        Me.cmbAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAuthentication.Items.AddRange(New Object() {"Windows Authentication", "SQL Server Authentication"})
        Me.cmbAuthentication.Location = New System.Drawing.Point(130, 3)
        Me.cmbAuthentication.Name = "cmbAuthentication"
        Me.cmbAuthentication.Size = New System.Drawing.Size(240, 21)
        Me.cmbAuthentication.TabIndex = 0
        '
        'pnlUserName
        '
        Me.pnlUserName.Controls.Add(Me.lblUserName)
        Me.pnlUserName.Controls.Add(Me.txtUserName)
        Me.pnlUserName.Name = "pnlUserName"
        Me.pnlUserName.Size = New System.Drawing.Size(378, 27)
        Me.pnlUserName.TabIndex = 2
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(4, 6)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Text = "User name:"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(130, 3)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(240, 20)
        Me.txtUserName.TabIndex = 0
        '
        'pnlPassword
        '
        Me.pnlPassword.Controls.Add(Me.lblPassword)
        Me.pnlPassword.Controls.Add(Me.txtPassword)
        Me.pnlPassword.Name = "pnlPassword"
        Me.pnlPassword.Size = New System.Drawing.Size(378, 27)
        Me.pnlPassword.TabIndex = 3
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(4, 6)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(130, 3)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(240, 20)
        Me.txtPassword.TabIndex = 0
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'pnlSavePassword
        '
        Me.pnlSavePassword.Controls.Add(Me.chkSavePassword)
        Me.pnlSavePassword.Name = "pnlSavePassword"
        Me.pnlSavePassword.Size = New System.Drawing.Size(378, 27)
        Me.pnlSavePassword.TabIndex = 4
        '
        'chkSavePassword
        '
        Me.chkSavePassword.AutoSize = True
        Me.chkSavePassword.Location = New System.Drawing.Point(130, 5)
        Me.chkSavePassword.Name = "chkSavePassword"
        Me.chkSavePassword.TabIndex = 0
        Me.chkSavePassword.Text = "Remember password"
        Me.chkSavePassword.UseVisualStyleBackColor = True
        '
        'pnlDatabaseName
        '
        Me.pnlDatabaseName.Controls.Add(Me.lblDatabaseName)
        Me.pnlDatabaseName.Controls.Add(Me.cmbDatabaseName)
        Me.pnlDatabaseName.Name = "pnlDatabaseName"
        Me.pnlDatabaseName.Size = New System.Drawing.Size(378, 27)
        Me.pnlDatabaseName.TabIndex = 5
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.AutoSize = True
        Me.lblDatabaseName.Location = New System.Drawing.Point(4, 6)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Text = "Database:"
        '
        'cmbDatabaseName
        '
        Me.cmbDatabaseName.Location = New System.Drawing.Point(130, 3)
        Me.cmbDatabaseName.Name = "cmbDatabaseName"
        Me.cmbDatabaseName.Size = New System.Drawing.Size(240, 21)
        Me.cmbDatabaseName.TabIndex = 0
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.AutoEllipsis = True
        Me.lblMessage.Location = New System.Drawing.Point(7, 206)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(370, 20)
        '
        'cmdTest
        '
        Me.cmdTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdTest.Location = New System.Drawing.Point(7, 230)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(110, 23)
        Me.cmdTest.TabIndex = 1
        Me.cmdTest.Text = "Test connection"
        Me.cmdTest.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(221, 230)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(302, 230)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'SQLConnectDialog
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(384, 262)
        Me.Controls.Add(Me.LayoutTable)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SQLConnectDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connect to SQL Server"
        Me.LayoutTable.ResumeLayout(False)
        Me.pnlServerName.ResumeLayout(False)
        Me.pnlServerName.PerformLayout()
        Me.pnlAuthentication.ResumeLayout(False)
        Me.pnlAuthentication.PerformLayout()
        Me.pnlUserName.ResumeLayout(False)
        Me.pnlUserName.PerformLayout()
        Me.pnlPassword.ResumeLayout(False)
        Me.pnlPassword.PerformLayout()
        Me.pnlSavePassword.ResumeLayout(False)
        Me.pnlSavePassword.PerformLayout()
        Me.pnlDatabaseName.ResumeLayout(False)
        Me.pnlDatabaseName.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents LayoutTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlServerName As System.Windows.Forms.Panel
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents cmbServerName As System.Windows.Forms.ComboBox
    Friend WithEvents pnlAuthentication As System.Windows.Forms.Panel
    Friend WithEvents lblAuthentication As System.Windows.Forms.Label
    Friend WithEvents cmbAuthentication As System.Windows.Forms.ComboBox
    Friend WithEvents pnlUserName As System.Windows.Forms.Panel
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents pnlSavePassword As System.Windows.Forms.Panel
    Public WithEvents chkSavePassword As System.Windows.Forms.CheckBox
    Friend WithEvents pnlDatabaseName As System.Windows.Forms.Panel
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
    Public WithEvents cmbDatabaseName As System.Windows.Forms.ComboBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
