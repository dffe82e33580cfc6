<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPCollectorEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPCollectorEdit))
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblLogPath = New System.Windows.Forms.Label
        Me.txtLogsFolder = New System.Windows.Forms.TextBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.lblMaxLogSize = New System.Windows.Forms.Label
        Me.txtMaxLogSize = New System.Windows.Forms.TextBox
        Me.lblLogSize2 = New System.Windows.Forms.Label
        Me.lblSvcTip = New System.Windows.Forms.LinkLabel
        Me.tmrRefreshService = New System.Windows.Forms.Timer(Me.components)
        Me.cmbLogLevel = New System.Windows.Forms.ComboBox
        Me.lblLogLevel = New System.Windows.Forms.Label
        Me.lblPortsDescription = New System.Windows.Forms.Label
        Me.lblNewFileInterval = New System.Windows.Forms.Label
        Me.cmbNewLogPeriod = New System.Windows.Forms.ComboBox
        Me.cmbCompressionMode = New System.Windows.Forms.ComboBox
        Me.lblCompressionMode = New System.Windows.Forms.Label
        Me.chkRespectTimeZone = New System.Windows.Forms.CheckBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.picInfo2 = New System.Windows.Forms.PictureBox
        Me.FlowSources = New BrightIdeasSoftware.ObjectListView
        Me.colAddress = New BrightIdeasSoftware.OLVColumn
        Me.colDescription = New BrightIdeasSoftware.OLVColumn
        Me.FlowSourcesContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.FrameBar1 = New QuataRo.Shared.Components.UI.FrameBar
        Me.FrameBar3 = New QuataRo.Shared.Components.UI.FrameBar
        Me.pnlStandalone = New System.Windows.Forms.Panel
        Me.pnlFlansys = New System.Windows.Forms.Panel
        Me.FrameBar2 = New QuataRo.Shared.Components.UI.FrameBar
        Me.lnkConfigureSQL = New System.Windows.Forms.LinkLabel
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtDatabaseName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtSQLServerName = New System.Windows.Forms.TextBox
        Me.lblDatabaseInfo = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picInfo2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FlowSources, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowSourcesContext.SuspendLayout()
        Me.pnlStandalone.SuspendLayout()
        Me.pnlFlansys.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPort
        '
        resources.ApplyResources(Me.txtPort, "txtPort")
        Me.txtPort.Name = "txtPort"
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'lblLogPath
        '
        resources.ApplyResources(Me.lblLogPath, "lblLogPath")
        Me.lblLogPath.Name = "lblLogPath"
        '
        'txtLogsFolder
        '
        resources.ApplyResources(Me.txtLogsFolder, "txtLogsFolder")
        Me.txtLogsFolder.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtLogsFolder.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories
        Me.txtLogsFolder.Name = "txtLogsFolder"
        '
        'cmdBrowse
        '
        resources.ApplyResources(Me.cmdBrowse, "cmdBrowse")
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'lblMaxLogSize
        '
        resources.ApplyResources(Me.lblMaxLogSize, "lblMaxLogSize")
        Me.lblMaxLogSize.Name = "lblMaxLogSize"
        '
        'txtMaxLogSize
        '
        resources.ApplyResources(Me.txtMaxLogSize, "txtMaxLogSize")
        Me.txtMaxLogSize.Name = "txtMaxLogSize"
        '
        'lblLogSize2
        '
        resources.ApplyResources(Me.lblLogSize2, "lblLogSize2")
        Me.lblLogSize2.Name = "lblLogSize2"
        '
        'lblSvcTip
        '
        resources.ApplyResources(Me.lblSvcTip, "lblSvcTip")
        Me.lblSvcTip.Name = "lblSvcTip"
        Me.lblSvcTip.TabStop = True
        '
        'tmrRefreshService
        '
        Me.tmrRefreshService.Interval = 5000
        '
        'cmbLogLevel
        '
        Me.cmbLogLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLogLevel.FormattingEnabled = True
        resources.ApplyResources(Me.cmbLogLevel, "cmbLogLevel")
        Me.cmbLogLevel.Name = "cmbLogLevel"
        '
        'lblLogLevel
        '
        resources.ApplyResources(Me.lblLogLevel, "lblLogLevel")
        Me.lblLogLevel.Name = "lblLogLevel"
        '
        'lblPortsDescription
        '
        resources.ApplyResources(Me.lblPortsDescription, "lblPortsDescription")
        Me.lblPortsDescription.Name = "lblPortsDescription"
        '
        'lblNewFileInterval
        '
        resources.ApplyResources(Me.lblNewFileInterval, "lblNewFileInterval")
        Me.lblNewFileInterval.Name = "lblNewFileInterval"
        '
        'cmbNewLogPeriod
        '
        Me.cmbNewLogPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNewLogPeriod.FormattingEnabled = True
        resources.ApplyResources(Me.cmbNewLogPeriod, "cmbNewLogPeriod")
        Me.cmbNewLogPeriod.Name = "cmbNewLogPeriod"
        '
        'cmbCompressionMode
        '
        Me.cmbCompressionMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompressionMode.FormattingEnabled = True
        resources.ApplyResources(Me.cmbCompressionMode, "cmbCompressionMode")
        Me.cmbCompressionMode.Name = "cmbCompressionMode"
        '
        'lblCompressionMode
        '
        resources.ApplyResources(Me.lblCompressionMode, "lblCompressionMode")
        Me.lblCompressionMode.Name = "lblCompressionMode"
        '
        'chkRespectTimeZone
        '
        resources.ApplyResources(Me.chkRespectTimeZone, "chkRespectTimeZone")
        Me.chkRespectTimeZone.Checked = True
        Me.chkRespectTimeZone.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRespectTimeZone.Name = "chkRespectTimeZone"
        Me.chkRespectTimeZone.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(Images.Info, System.Drawing.Image)
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'picInfo2
        '
        resources.ApplyResources(Me.picInfo2, "picInfo2")
        Me.picInfo2.Name = "picInfo2"
        Me.picInfo2.TabStop = False
        '
        'FlowSources
        '
        Me.FlowSources.AllColumns.Add(Me.colAddress)
        Me.FlowSources.AllColumns.Add(Me.colDescription)
        resources.ApplyResources(Me.FlowSources, "FlowSources")
        Me.FlowSources.CellEditActivation = BrightIdeasSoftware.ObjectListView.CellEditActivateMode.F2Only
        Me.FlowSources.CheckBoxes = True
        Me.FlowSources.CheckedAspectName = "IsActive"
        Me.FlowSources.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colAddress, Me.colDescription})
        Me.FlowSources.ContextMenuStrip = Me.FlowSourcesContext
        Me.FlowSources.FullRowSelect = True
        Me.FlowSources.IncludeHiddenColumnsInDataTransfer = True
        Me.FlowSources.Name = "FlowSources"
        Me.FlowSources.SelectColumnsMenuStaysOpen = False
        Me.FlowSources.SelectColumnsOnRightClick = False
        Me.FlowSources.ShowGroups = False
        Me.FlowSources.UseCompatibleStateImageBehavior = False
        Me.FlowSources.UseExplorerTheme = True
        Me.FlowSources.UseFiltering = True
        Me.FlowSources.View = System.Windows.Forms.View.Details
        '
        'colAddress
        '
        Me.colAddress.AspectName = "Address"
        Me.colAddress.AutoCompleteEditor = False
        resources.ApplyResources(Me.colAddress, "colAddress")
        '
        'colDescription
        '
        Me.colDescription.AspectName = "Description"
        Me.colDescription.AutoCompleteEditor = False
        Me.colDescription.FillsFreeSpace = True
        Me.colDescription.IsEditable = False
        resources.ApplyResources(Me.colDescription, "colDescription")
        '
        'FlowSourcesContext
        '
        Me.FlowSourcesContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.EditToolStripMenuItem, Me.RemoveToolStripMenuItem})
        Me.FlowSourcesContext.Name = "FlowSourcesContext"
        resources.ApplyResources(Me.FlowSourcesContext, "FlowSourcesContext")
        '
        'AddToolStripMenuItem
        '
        Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
        resources.ApplyResources(Me.AddToolStripMenuItem, "AddToolStripMenuItem")
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        resources.ApplyResources(Me.EditToolStripMenuItem, "EditToolStripMenuItem")
        '
        'RemoveToolStripMenuItem
        '
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        resources.ApplyResources(Me.RemoveToolStripMenuItem, "RemoveToolStripMenuItem")
        '
        'cmdAdd
        '
        resources.ApplyResources(Me.cmdAdd, "cmdAdd")
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdRemove
        '
        resources.ApplyResources(Me.cmdRemove, "cmdRemove")
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'FrameBar1
        '
        resources.ApplyResources(Me.FrameBar1, "FrameBar1")
        Me.FrameBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.FrameBar1.Name = "FrameBar1"
        Me.FrameBar1.TabStop = False
        '
        'FrameBar3
        '
        resources.ApplyResources(Me.FrameBar3, "FrameBar3")
        Me.FrameBar3.MinimumSize = New System.Drawing.Size(0, 26)
        Me.FrameBar3.Name = "FrameBar3"
        Me.FrameBar3.TabStop = False
        '
        'pnlStandalone
        '
        resources.ApplyResources(Me.pnlStandalone, "pnlStandalone")
        Me.pnlStandalone.Controls.Add(Me.Label1)
        Me.pnlStandalone.Controls.Add(Me.FlowSources)
        Me.pnlStandalone.Controls.Add(Me.cmdAdd)
        Me.pnlStandalone.Controls.Add(Me.cmdRemove)
        Me.pnlStandalone.Name = "pnlStandalone"
        '
        'pnlFlansys
        '
        resources.ApplyResources(Me.pnlFlansys, "pnlFlansys")
        Me.pnlFlansys.Controls.Add(Me.FrameBar2)
        Me.pnlFlansys.Controls.Add(Me.lnkConfigureSQL)
        Me.pnlFlansys.Controls.Add(Me.Label4)
        Me.pnlFlansys.Controls.Add(Me.txtDatabaseName)
        Me.pnlFlansys.Controls.Add(Me.Label3)
        Me.pnlFlansys.Controls.Add(Me.txtUserName)
        Me.pnlFlansys.Controls.Add(Me.Label2)
        Me.pnlFlansys.Controls.Add(Me.txtSQLServerName)
        Me.pnlFlansys.Controls.Add(Me.lblDatabaseInfo)
        Me.pnlFlansys.Name = "pnlFlansys"
        '
        'FrameBar2
        '
        resources.ApplyResources(Me.FrameBar2, "FrameBar2")
        Me.FrameBar2.MinimumSize = New System.Drawing.Size(0, 26)
        Me.FrameBar2.Name = "FrameBar2"
        Me.FrameBar2.TabStop = False
        '
        'lnkConfigureSQL
        '
        resources.ApplyResources(Me.lnkConfigureSQL, "lnkConfigureSQL")
        Me.lnkConfigureSQL.Name = "lnkConfigureSQL"
        Me.lnkConfigureSQL.TabStop = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtDatabaseName
        '
        resources.ApplyResources(Me.txtDatabaseName, "txtDatabaseName")
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.ReadOnly = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtUserName
        '
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.ReadOnly = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'txtSQLServerName
        '
        resources.ApplyResources(Me.txtSQLServerName, "txtSQLServerName")
        Me.txtSQLServerName.Name = "txtSQLServerName"
        Me.txtSQLServerName.ReadOnly = True
        '
        'lblDatabaseInfo
        '
        resources.ApplyResources(Me.lblDatabaseInfo, "lblDatabaseInfo")
        Me.lblDatabaseInfo.Name = "lblDatabaseInfo"
        '
        'IPCollectorEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Controls.Add(Me.pnlStandalone)
        Me.Controls.Add(Me.cmbCompressionMode)
        Me.Controls.Add(Me.lblCompressionMode)
        Me.Controls.Add(Me.cmbNewLogPeriod)
        Me.Controls.Add(Me.lblNewFileInterval)
        Me.Controls.Add(Me.chkRespectTimeZone)
        Me.Controls.Add(Me.lblLogLevel)
        Me.Controls.Add(Me.cmbLogLevel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.FrameBar3)
        Me.Controls.Add(Me.picInfo2)
        Me.Controls.Add(Me.lblPortsDescription)
        Me.Controls.Add(Me.lblSvcTip)
        Me.Controls.Add(Me.lblLogSize2)
        Me.Controls.Add(Me.txtMaxLogSize)
        Me.Controls.Add(Me.lblMaxLogSize)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtLogsFolder)
        Me.Controls.Add(Me.lblLogPath)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.FrameBar1)
        Me.Controls.Add(Me.pnlFlansys)
        Me.Name = "IPCollectorEdit"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picInfo2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FlowSources, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowSourcesContext.ResumeLayout(False)
        Me.pnlStandalone.ResumeLayout(False)
        Me.pnlStandalone.PerformLayout()
        Me.pnlFlansys.ResumeLayout(False)
        Me.pnlFlansys.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents FrameBar1 As QuataRo.Shared.Components.UI.FrameBar
    Friend WithEvents lblLogPath As System.Windows.Forms.Label
    Friend WithEvents txtLogsFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblMaxLogSize As System.Windows.Forms.Label
    Friend WithEvents txtMaxLogSize As System.Windows.Forms.TextBox
    Friend WithEvents lblLogSize2 As System.Windows.Forms.Label
    Friend WithEvents lblSvcTip As System.Windows.Forms.LinkLabel
    Friend WithEvents picInfo2 As System.Windows.Forms.PictureBox
    Friend WithEvents FrameBar3 As QuataRo.Shared.Components.UI.FrameBar
    Friend WithEvents tmrRefreshService As System.Windows.Forms.Timer
    Friend WithEvents cmbLogLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblLogLevel As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblPortsDescription As System.Windows.Forms.Label
    Friend WithEvents lblNewFileInterval As System.Windows.Forms.Label
    Friend WithEvents cmbNewLogPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCompressionMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblCompressionMode As System.Windows.Forms.Label
    Friend WithEvents chkRespectTimeZone As System.Windows.Forms.CheckBox
    Friend WithEvents FlowSources As BrightIdeasSoftware.ObjectListView
    Friend WithEvents colAddress As BrightIdeasSoftware.OLVColumn
    Friend WithEvents colDescription As BrightIdeasSoftware.OLVColumn
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FlowSourcesContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlStandalone As System.Windows.Forms.Panel
    Friend WithEvents pnlFlansys As System.Windows.Forms.Panel
    Friend WithEvents lnkConfigureSQL As System.Windows.Forms.LinkLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSQLServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblDatabaseInfo As System.Windows.Forms.Label
    Friend WithEvents FrameBar2 As QuataRo.Shared.Components.UI.FrameBar
End Class
