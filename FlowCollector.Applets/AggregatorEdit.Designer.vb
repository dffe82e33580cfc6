<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AggregatorEdit
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AggregatorEdit))
        Me.olvcAgVersion = New BrightIdeasSoftware.OLVColumn()
        Me.olvcAgName = New BrightIdeasSoftware.OLVColumn()
        Me.grAggrFieldInfo = New System.Windows.Forms.GroupBox()
        Me.lbAggregationFieldInfo = New System.Windows.Forms.Label()
        Me.olvcAgRule = New BrightIdeasSoftware.OLVColumn()
        Me.lAggregationFields = New System.Windows.Forms.Label()
        Me.AggregateFields = New BrightIdeasSoftware.ObjectListView()
        Me.colChecked = New BrightIdeasSoftware.OLVColumn()
        Me.colDescription = New BrightIdeasSoftware.OLVColumn()
        Me.colTargetType = New BrightIdeasSoftware.OLVColumn()
        Me.lblSaveInterval2 = New System.Windows.Forms.Label()
        Me.lblDbSaveInterval = New System.Windows.Forms.Label()
        Me.txtDatabaseSaveInterval = New System.Windows.Forms.TextBox()
        Me.CheckStateRenderer1 = New BrightIdeasSoftware.CheckStateRenderer()
        Me.grAggrFieldInfo.SuspendLayout()
        CType(Me.AggregateFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'olvcAgVersion
        '
        Me.olvcAgVersion.AspectName = "Version"
        resources.ApplyResources(Me.olvcAgVersion, "olvcAgVersion")
        '
        'olvcAgName
        '
        Me.olvcAgName.AspectName = "DisplayName"
        resources.ApplyResources(Me.olvcAgName, "olvcAgName")
        Me.olvcAgName.UseInitialLetterForGroup = True
        '
        'grAggrFieldInfo
        '
        resources.ApplyResources(Me.grAggrFieldInfo, "grAggrFieldInfo")
        Me.grAggrFieldInfo.Controls.Add(Me.lbAggregationFieldInfo)
        Me.grAggrFieldInfo.Name = "grAggrFieldInfo"
        Me.grAggrFieldInfo.TabStop = False
        '
        'lbAggregationFieldInfo
        '
        resources.ApplyResources(Me.lbAggregationFieldInfo, "lbAggregationFieldInfo")
        Me.lbAggregationFieldInfo.Name = "lbAggregationFieldInfo"
        '
        'olvcAgRule
        '
        Me.olvcAgRule.AspectName = "TagName"
        resources.ApplyResources(Me.olvcAgRule, "olvcAgRule")
        Me.olvcAgRule.Hyperlink = True
        Me.olvcAgRule.IsVisible = False
        '
        'lAggregationFields
        '
        resources.ApplyResources(Me.lAggregationFields, "lAggregationFields")
        Me.lAggregationFields.Name = "lAggregationFields"
        '
        'AggregateFields
        '
        Me.AggregateFields.AllColumns.Add(Me.colChecked)
        Me.AggregateFields.AllColumns.Add(Me.olvcAgName)
        Me.AggregateFields.AllColumns.Add(Me.olvcAgVersion)
        Me.AggregateFields.AllColumns.Add(Me.colDescription)
        Me.AggregateFields.AllColumns.Add(Me.olvcAgRule)
        Me.AggregateFields.AllColumns.Add(Me.colTargetType)
        Me.AggregateFields.AllowColumnReorder = True
        resources.ApplyResources(Me.AggregateFields, "AggregateFields")
        Me.AggregateFields.CheckBoxes = True
        Me.AggregateFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colChecked, Me.olvcAgName, Me.olvcAgVersion, Me.colDescription, Me.colTargetType})
        Me.AggregateFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.AggregateFields.FullRowSelect = True
        Me.AggregateFields.MultiSelect = False
        Me.AggregateFields.Name = "AggregateFields"
        Me.AggregateFields.RenderNonEditableCheckboxesAsDisabled = True
        Me.AggregateFields.ShowCommandMenuOnRightClick = True
        Me.AggregateFields.ShowGroups = False
        Me.AggregateFields.TriStateCheckBoxes = True
        Me.AggregateFields.UseCompatibleStateImageBehavior = False
        Me.AggregateFields.UseExplorerTheme = True
        Me.AggregateFields.UseFiltering = True
        Me.AggregateFields.UseHyperlinks = True
        Me.AggregateFields.View = System.Windows.Forms.View.Details
        '
        'colChecked
        '
        Me.colChecked.CheckBoxes = True
        Me.colChecked.MaximumWidth = 25
        Me.colChecked.MinimumWidth = 25
        Me.colChecked.Renderer = Me.CheckStateRenderer1
        resources.ApplyResources(Me.colChecked, "colChecked")
        '
        'colDescription
        '
        Me.colDescription.AspectName = "Description"
        resources.ApplyResources(Me.colDescription, "colDescription")
        Me.colDescription.UseInitialLetterForGroup = True
        '
        'colTargetType
        '
        Me.colTargetType.AspectName = "TargetColumnType"
        resources.ApplyResources(Me.colTargetType, "colTargetType")
        '
        'lblSaveInterval2
        '
        resources.ApplyResources(Me.lblSaveInterval2, "lblSaveInterval2")
        Me.lblSaveInterval2.Name = "lblSaveInterval2"
        '
        'lblDbSaveInterval
        '
        resources.ApplyResources(Me.lblDbSaveInterval, "lblDbSaveInterval")
        Me.lblDbSaveInterval.Name = "lblDbSaveInterval"
        '
        'txtDatabaseSaveInterval
        '
        resources.ApplyResources(Me.txtDatabaseSaveInterval, "txtDatabaseSaveInterval")
        Me.txtDatabaseSaveInterval.Name = "txtDatabaseSaveInterval"
        '
        'CheckStateRenderer1
        '
        '
        'AggregatorEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblSaveInterval2)
        Me.Controls.Add(Me.lblDbSaveInterval)
        Me.Controls.Add(Me.txtDatabaseSaveInterval)
        Me.Controls.Add(Me.grAggrFieldInfo)
        Me.Controls.Add(Me.lAggregationFields)
        Me.Controls.Add(Me.AggregateFields)
        Me.Name = "AggregatorEdit"
        Me.grAggrFieldInfo.ResumeLayout(False)
        CType(Me.AggregateFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents olvcAgVersion As BrightIdeasSoftware.OLVColumn
    Private WithEvents olvcAgName As BrightIdeasSoftware.OLVColumn
    Private WithEvents grAggrFieldInfo As System.Windows.Forms.GroupBox
    Private WithEvents lbAggregationFieldInfo As System.Windows.Forms.Label
    Private WithEvents olvcAgRule As BrightIdeasSoftware.OLVColumn
    Private WithEvents lAggregationFields As System.Windows.Forms.Label
    Private WithEvents AggregateFields As BrightIdeasSoftware.ObjectListView
    Friend WithEvents colDescription As BrightIdeasSoftware.OLVColumn
    Friend WithEvents colTargetType As BrightIdeasSoftware.OLVColumn
    Friend WithEvents lblSaveInterval2 As System.Windows.Forms.Label
    Friend WithEvents lblDbSaveInterval As System.Windows.Forms.Label
    Friend WithEvents txtDatabaseSaveInterval As System.Windows.Forms.TextBox
    Friend WithEvents colChecked As BrightIdeasSoftware.OLVColumn
    Friend WithEvents CheckStateRenderer1 As BrightIdeasSoftware.CheckStateRenderer

End Class
