<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServicesLogEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServicesLogEdit))
        Me.txtLog = New System.Windows.Forms.RichTextBox
        Me.mnuLogPopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPopupFind = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPopupSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuPopupHighlighting = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPopupConfiguration = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuPopupClearLog = New System.Windows.Forms.ToolStripMenuItem
        Me.fsWatch = New System.IO.FileSystemWatcher
        Me.lblNoInfo = New System.Windows.Forms.Label
        Me.mnuLogPopupMenu.SuspendLayout()
        CType(Me.fsWatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtLog
        '
        Me.txtLog.ContextMenuStrip = Me.mnuLogPopupMenu
        resources.ApplyResources(Me.txtLog, "txtLog")
        Me.txtLog.HideSelection = False
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        '
        'mnuLogPopupMenu
        '
        Me.mnuLogPopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupCopy, Me.mnuPopupFind, Me.mnuPopupSave, Me.mnuPopupRefresh, Me.ToolStripSeparator1, Me.mnuPopupHighlighting, Me.mnuPopupConfiguration, Me.ToolStripSeparator2, Me.mnuPopupClearLog})
        Me.mnuLogPopupMenu.Name = "mnuLogPopupMenu"
        resources.ApplyResources(Me.mnuLogPopupMenu, "mnuLogPopupMenu")
        '
        'mnuPopupCopy
        '
        Me.mnuPopupCopy.Image = Images.CopyImage
        Me.mnuPopupCopy.Name = "mnuPopupCopy"
        resources.ApplyResources(Me.mnuPopupCopy, "mnuPopupCopy")
        '
        'mnuPopupFind
        '
        Me.mnuPopupFind.Image = Images.FindImage
        Me.mnuPopupFind.Name = "mnuPopupFind"
        resources.ApplyResources(Me.mnuPopupFind, "mnuPopupFind")
        '
        'mnuPopupSave
        '
        Me.mnuPopupSave.Image = Images.SaveImage
        Me.mnuPopupSave.Name = "mnuPopupSave"
        resources.ApplyResources(Me.mnuPopupSave, "mnuPopupSave")
        '
        'mnuPopupRefresh
        '
        Me.mnuPopupRefresh.Image = Images.RefreshImage
        Me.mnuPopupRefresh.Name = "mnuPopupRefresh"
        resources.ApplyResources(Me.mnuPopupRefresh, "mnuPopupRefresh")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'mnuPopupHighlighting
        '
        Me.mnuPopupHighlighting.Name = "mnuPopupHighlighting"
        resources.ApplyResources(Me.mnuPopupHighlighting, "mnuPopupHighlighting")
        '
        'mnuPopupConfiguration
        '
        Me.mnuPopupConfiguration.Name = "mnuPopupConfiguration"
        resources.ApplyResources(Me.mnuPopupConfiguration, "mnuPopupConfiguration")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'mnuPopupClearLog
        '
        Me.mnuPopupClearLog.Name = "mnuPopupClearLog"
        resources.ApplyResources(Me.mnuPopupClearLog, "mnuPopupClearLog")
        '
        'fsWatch
        '
        Me.fsWatch.EnableRaisingEvents = True
        Me.fsWatch.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fsWatch.SynchronizingObject = Me
        '
        'lblNoInfo
        '
        resources.ApplyResources(Me.lblNoInfo, "lblNoInfo")
        Me.lblNoInfo.Name = "lblNoInfo"
        '
        'ServicesLogEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblNoInfo)
        Me.Controls.Add(Me.txtLog)
        Me.Name = "ServicesLogEdit"
        Me.mnuLogPopupMenu.ResumeLayout(False)
        CType(Me.fsWatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtLog As System.Windows.Forms.RichTextBox
    Friend WithEvents mnuLogPopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPopupRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupConfiguration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupClearLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fsWatch As System.IO.FileSystemWatcher
    Friend WithEvents lblNoInfo As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupHighlighting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator

End Class
