Imports IPCollector
Imports System.ServiceProcess
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components.Helpers
Imports System.Data.SqlClient
Imports BrightIdeasSoftware

Public Class IPCollectorEdit
    Implements IManagementApplet

    Private ManagementHost As IManagementHost
    Private myNode As String
    Private bChanges As Boolean = False
    Private SQLConStr As SqlConnectionStringBuilder

    Private m_FlowSources As TypedObjectListView(Of FlowSource)
    Private m_Edition As String = "Asia"

    Private m_CurrentKey As String

    Private Function GetConfigFileName() As String
        ' The edition fills the placeholder in the resource format, so each edition has its own
        ' file.
        Return String.Format(My.Resources.CollectorFileName, m_Edition)
    End Function
    ''' <summary> Initialize the management Applet </summary>
    ''' <param name="pSettings">ManagementHost Object</param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init
        Try
            ManagementHost = pSettings
            ' If GetOption throws, the tree subitem is not added and Init carries on.
            myNode = CStr(ManagementHost.GetOption(c_CollectorIPRoot))
            ManagementHost.AddTreeSubitem(c_CollectorIPKey, Strings2.CollectorIPConfiguration, c_CollectorIPRoot)
        Catch ex As Exception
        End Try

        'read configuration
        Try 'added the try catch in case of no customisation
            ' If the option is missing, m_Edition keeps "Asia". That value then picks the config
            ' file, the service name and the SQL aggregator.
            m_Edition = CStr(ManagementHost.GetOption(c_CollectorEdition))

        Catch ex As Exception
        End Try
        ' This is created outside the Try blocks so the typed wrapper exists even when the host
        ' calls fail.
        m_FlowSources = New TypedObjectListView(Of FlowSource)(FlowSources)

        Try
            ' CreateDirectory does nothing when the folder already exists. Any other failure is
            ' ignored.
            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), IPCollectorConstants.c_UIConfigFolder))
        Catch
        End Try
    End Sub
    ''' <summary> The User pressed a popup item </summary>
    ''' <param name="Key">The popup Key</param>
    ''' <returns>Return true if the key has been processed by the applet</returns>
    ''' <remarks></remarks>
    Public Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick
        Return False
    End Function
    ''' <summary> We open a popup menu </summary>
    ''' <param name="Key">The popup menu display </param>
    ''' <returns>Return true if the key has been processed by the applet</returns>
    ''' <remarks></remarks>
    Public Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu
        m_CurrentKey = Key

        Return False
    End Function
    ''' <summary>  </summary>
    ''' <param name="Key"></param>
    ''' <returns>Return true if the key has been processed by the applet</returns>
    ''' <remarks></remarks>
    Public Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' Keys are compared in upper case, so the key constants must be upper case to match.
        ' Unknown keys return False and are left to the host.
        Select Case UCase(Key)
            Case c_IPCollectorResetKey
                ResetIPCollector()
            Case c_IPCollectorSaveKey
                SaveIPCollector()
            Case Else
                Return False
        End Select

        Return (True)
    End Function
    ''' <summary>This event is triggered when the user finish to change the label of a node that label has been changed </summary>
    ''' <param name="Key">Identify the Node changed</param>
    ''' <param name="Cancel">Set the cancel parameter to one to cancel the change</param>
    ''' <param name="NewString">The new value for the label</param>
    ''' <returns>Return true if the key has been processed by the applet</returns>
    ''' <remarks></remarks>
    Public Function TreeAfterLabelEdit(ByVal Key As String, ByRef Cancel As Integer, ByVal NewString As String) As Boolean
        Return False
    End Function
    ''' <summary>This event is triggered when the user is going to change the node label, the cancel parameter allow to block the text editing</summary>
    ''' <param name="Key">Identify the Node about to change</param>
    ''' <param name="Cancel">Set the cancel parameter to one to cancel the change</param>
    ''' <returns>Return true if the key has been processed by the applet</returns>
    ''' <remarks></remarks>
    Public Function TreeBeforeLabelEdit(ByVal Key As String, ByVal Cancel As String) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Applet search and subitem search is implemented
    ''' </summary>
    ''' <returns>Return true or false to fire or not StartSearch</returns>
    ''' <remarks></remarks>
    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return (True)
    End Function
    ''' <summary>
    ''' StarSearch is called whene the user end search text typing
    ''' </summary>
    ''' <param name="SearchText">The search text</param>
    ''' <returns>Returns true to advise the managemente to do nothing</returns>
    ''' <remarks>The applet can process the search it self, if the method return true the managemen will not do anything, if it return false the ObjectlistView, TreeView or ToolstripBar will be inspected</remarks>
    Public Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        ApplySearch(FlowSources, SearchText)
        Return (True)
    End Function
    ''' <summary> Check if we can display the specified Key node </summary>
    ''' <param name="Key">Treenode Key</param>
    ''' <returns> Return true if Key is an IPport</returns>
    ''' <remarks></remarks>
    Public Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess
        ' Any tree key starting with "IP" is claimed by this applet.
        Return (Key Like ("IP*"))
    End Function
    ''' <summary>Check if the applet can be hidden </summary>
    ''' <returns>If true the component can be hidden</returns>
    ''' <remarks></remarks>
    Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return (True)
    End Function
    ''' <summary> We must display the applet </summary>
    ''' <param name="Key"> The treenode key when the display is required</param>
    ''' <returns> Return true if the key has been processed by the applet</returns>
    ''' <remarks></remarks>
    Public Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show
        Try
            'Build the Toolbar
            With ManagementHost
                .AddButton(c_IPCollectorSplitKey, String.Empty, ManagementButtonTypeEnum.Splitter)
                .AddButton(c_IPCollectorSaveKey, Strings2.SaveImageKey, ManagementButtonTypeEnum.ButtonText)
                ' Show adds the toolbar buttons on every call and then reloads the settings. Any
                ' error is shown, and True is still returned.
                ResetIPCollector()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return (True)
    End Function
    ''' <summary>
    ''' seach and add the subitemn to objectlistview
    ''' </summary>
    ''' <param name="NetObject"></param>
    ''' <param name="SearchText"></param>
    ''' <remarks></remarks>
    Private Sub ApplySearch(ByVal NetObject As ObjectListView, ByVal SearchText As String)
        ApplySearch(NetObject, SearchText, StringComparison.CurrentCultureIgnoreCase)
    End Sub
    ''' <summary>
    ''' apply the search query to object listview
    ''' </summary>
    ''' <param name="DataObject"> object listview to search in</param>
    ''' <param name="SearchText"> string necessary for search</param>
    ''' <param name="Compare"> string compare mode</param>
    ''' <remarks></remarks>
    Private Sub ApplySearch(ByVal DataObject As ObjectListView, ByVal SearchText As String, ByVal Compare As StringComparison)
        'change color according
        Dim filter As TextMatchFilter = Nothing

        ' An empty search leaves the filter at Nothing. That removes the renderer and the model
        ' filter, so all rows show again.
        If Not String.IsNullOrEmpty(SearchText) Then
            filter = New TextMatchFilter(DataObject, SearchText, Compare)
        End If

        If filter Is Nothing Then
            DataObject.DefaultRenderer = Nothing
        Else
            DataObject.DefaultRenderer = New HighlightTextRenderer(filter)
            DataObject.DefaultRenderer = New HighlightTextRenderer With {.Filter = filter, .UseGdiTextRendering = False}
        End If

        ' Some lists have renderers that already draw configured text.
        Dim highlightingRenderer As HighlightTextRenderer
        ' The first column may have its own highlighting renderer, so it gets the same filter to
        ' stay in step.
        highlightingRenderer = TryCast(DataObject.GetColumn(0).Renderer, HighlightTextRenderer)
        If highlightingRenderer IsNot Nothing Then
            highlightingRenderer.Filter = filter
        End If

        'add filter
        DataObject.ModelFilter = filter
    End Sub
    ''' <summary>
    ''' change the combo item
    ''' </summary>
    ''' <param name="TheCombo"></param>
    ''' <param name="TheValue"></param>
    ''' <remarks></remarks>
    Private Sub ComboSelectItem(ByVal TheCombo As ComboBox, ByVal TheValue As String)
        Dim flen As Integer
        Dim gcnt As Integer

        ' With an empty combo the loop does not run. If no item matches, the current selection is
        ' kept. The first match wins.
        flen = TheCombo.Items.Count - 1
        For gcnt = 0 To flen
            If TheCombo.Items(gcnt).ToString = TheValue Then
                TheCombo.SelectedIndex = gcnt
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' it edits the configuratio files
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveIPCollector()
        Dim configFileName As String = System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), GetConfigFileName())
        Dim config As New FlowCollectorConfig()
        ' If the file is missing or unreadable, a new config with its defaults is used. Otherwise,
        ' settings this panel does not edit keep their stored values.
        Try
            'deserializer the config file and assign it to the flowcollectorconfig
            config = SerializeExtensions.Serializer.FromXMLFile(Of FlowCollectorConfig)(config, configFileName)
        Catch
            'we can ignore the error. config is a new config 
        End Try

        'update information in the xml file according to the edition
        config.Ports = txtPort.Text
        ' Binary and text logs share the one folder entered here.
        config.BinLogPath = txtLogsFolder.Text
        config.TextLogPath = txtLogsFolder.Text
        'connection string setting
        'this is not nice but I cannot use a global here because there is a refresh
        If m_Edition = "Asia" Then
            ' The Asia edition aggregates to SQL Server and every other edition aggregates to
            ' files. The edition falls back to "Asia" when the host option cannot be read.
            config.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.SQLServer
        Else
            config.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.File
        End If

        ' Val reads only the leading number and yields 0 for empty or non-numeric text, so an
        ' empty box saves a size of 0. The megabytes are converted to bytes: "10" becomes 10 *
        ' 1048576 = 10485760.
        config.MaxBinFileSize = CLng(Val(txtMaxLogSize.Text) * (1024 * 1024))
        config.ConnectionString = SQLConStr.ConnectionString
        'update information about log
        config.LogLevel = CType(cmbLogLevel.SelectedValue, LogLevels)
        ' If nothing is selected, SelectedItem is Nothing and the cast yields the enum's zero
        ' value. Any item that is not a boxed value of this enum makes the cast throw.
        config.CompressionMode = CType(cmbCompressionMode.SelectedItem, FlowCollectorConfig.CompressionModeEnum)
        config.NewLogPeriod = CType(cmbNewLogPeriod.SelectedItem, FlowCollectorConfig.NewLogPeriodEnum)
        config.RespectTimeZone = chkRespectTimeZone.Checked
        'copy FlowSources from ObjectList
        config.FlowSources = New List(Of FlowSource)
        For Each source As FlowSource In m_FlowSources.Objects
            config.FlowSources.Add(source)
        Next
        'save config file
        If Not SerializeExtensions.Serializer.ToXMLFile(config, configFileName) Then
            MessageBox.Show(String.Format(My.Resources.ErrorMessage, c_CollectorIPCfg))
            Exit Sub
        End If

        ' The service is signalled only after the file was written, so it reloads the complete new
        ' settings. A failed save exits above and never reaches this call.
        ServiceInstallerAPI.ServiceSendSignal(String.Format(My.Resources.CollectorServiceName, m_Edition), 129)
        ' The dirty flag is cleared only after both the write and the signal. On a failed write it
        ' stays set.
        bChanges = False
    End Sub
    ''' <summary>
    ''' Loads the page from the file SaveIPCollector writes; a missing or unreadable file shows the
    ''' defaults of a new config.
    ''' </summary>
    Private Sub ResetIPCollector()
        Dim config As New FlowCollectorConfig()
        Try
            config = SerializeExtensions.Serializer.FromXMLFile(Of FlowCollectorConfig)(config, System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), GetConfigFileName()))
        Catch
        End Try

        txtPort.Text = config.Ports
        txtLogsFolder.Text = config.BinLogPath
        txtMaxLogSize.Text = (config.MaxBinFileSize \ (1024 * 1024)).ToString
        SQLConStr = New SqlConnectionStringBuilder(config.ConnectionString)
        UpdateConnectionString()
        ' The stored level may combine several flags; it is offered beside the single ones.
        Dim levels As New List(Of LogLevels)(CType([Enum].GetValues(GetType(LogLevels)), LogLevels()))
        If Not levels.Contains(config.LogLevel) Then levels.Add(config.LogLevel)
        cmbLogLevel.DataSource = levels
        If cmbCompressionMode.Items.Count = 0 Then
            For Each mode As Object In [Enum].GetValues(GetType(FlowCollectorConfig.CompressionModeEnum))
                cmbCompressionMode.Items.Add(mode)
            Next
            For Each period As Object In [Enum].GetValues(GetType(FlowCollectorConfig.NewLogPeriodEnum))
                cmbNewLogPeriod.Items.Add(period)
            Next
        End If
        ComboSelectItem(cmbLogLevel, config.LogLevel.ToString)
        ComboSelectItem(cmbCompressionMode, config.CompressionMode.ToString)
        ComboSelectItem(cmbNewLogPeriod, config.NewLogPeriod.ToString)
        chkRespectTimeZone.Checked = config.RespectTimeZone
        FlowSources.SetObjects(config.FlowSources)
        RefreshServiceStatus()
        bChanges = False
    End Sub

    Private Sub Change(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bChanges = True
    End Sub

    ''' <summary>
    ''' given an xmlDocument, an xPath and a default value, try to get the value from xmlDoc or return the default value if xmlNode doen't exists
    ''' </summary>
    ''' <param name="pXmlDoc">xml document</param>
    ''' <param name="pXpath"> xPath of the node</param>
    ''' <param name="pDefault">default value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetXmlValue(ByVal pXmlDoc As Xml.XmlDocument, ByVal pXpath As String, ByVal pDefault As Object) As Object
        Dim XmlNode As Xml.XmlNode

        ' A missing node returns the default unchanged, without any type conversion.
        XmlNode = pXmlDoc.SelectSingleNode(pXpath)
        If XmlNode Is Nothing Then
            'not existing node, simply return the default value
            Return pDefault
        End If

        ' A Nothing default throws inside this Try and is returned as Nothing.
        Try
            'get the type of default value
            If pDefault.GetType Is GetType(String) Then
                Return XmlNode.InnerText
            ElseIf pDefault.GetType Is GetType(Integer) Or pDefault.GetType Is GetType(Long) Then
                ' Integer and Long defaults are both read as Int32. A Long value beyond the Int32
                ' range, such as "3000000000", throws OverflowException and falls back to the
                ' default.
                Return Convert.ToInt32(XmlNode.InnerText)
            ElseIf pDefault.GetType Is GetType(Boolean) Then
                Return Convert.ToBoolean(XmlNode.InnerText)
            Else
                'unmanaged type, return as string
                Return XmlNode.InnerText
            End If
        Catch ex As Exception
            'if we cannot correctly parce the xml node, simply return the default value
            Return pDefault
        End Try

    End Function

    Private Sub KeyDigitOnlyKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMaxLogSize.KeyPress
        With e
            ' Only the digits 0 to 9 (codes 48 to 57) are accepted. Backspace (code 8) and the
            ' delete character (code 127) are let through so the user can still correct.
            If Asc(.KeyChar) < 48 OrElse Asc(.KeyChar) > 57 Then .Handled = True
            If Asc(.KeyChar) = 8 Then e.Handled = False
            If e.KeyChar = ChrW(127) Then e.Handled = False
        End With
    End Sub
    Private Sub UnicodeKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLogsFolder.KeyPress
        Dim OriginalChar() As Char = New Char(0) {}
        Dim UnicodeChar As Char
        OriginalChar(0) = e.KeyChar
        ' Only the low byte of the UTF-16 code unit survives. Characters below U+0080 pass
        ' unchanged, while characters above U+00FF lose their high byte.
        UnicodeChar = Chr(System.Text.Encoding.Unicode.GetBytes(OriginalChar)(0))
        If e.KeyChar <> UnicodeChar Then e.KeyChar = UnicodeChar
    End Sub
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim BrowsePath As New FolderBrowserDialog
        ' The dialog opens at the folder already typed in.
        BrowsePath.SelectedPath = txtLogsFolder.Text
        BrowsePath.ShowNewFolderButton = True
        If BrowsePath.ShowDialog = DialogResult.OK Then
            txtLogsFolder.Text = BrowsePath.SelectedPath
        End If
    End Sub

    Private Sub RefreshServiceStatus()
        Dim ServiceStatus As ServiceControllerStatus

        ServiceStatus = ServiceInstallerAPI.ServiceStatus(String.Format(My.Resources.CollectorServiceName, m_Edition))
        ' Every status other than Running, including the pending states, offers the start link.
        Select Case ServiceStatus
            Case ServiceControllerStatus.Running
                LinkTextBuilder.SetLinkText(lblSvcTip, Strings2.ServiceStopLink)
                Me.picInfo2.Image = Images.Info
            Case Else
                LinkTextBuilder.SetLinkText(lblSvcTip, Strings2.ServiceStartLink)
                Me.picInfo2.Image = Images.ServiceStopped
        End Select
    End Sub

    Private Sub lblSvcTip_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblSvcTip.LinkClicked
        Select Case e.Link.LinkData.ToString
            Case c_IPCollectorSvcMore
                ManagementHost.SelectNode(c_CollectorIPCfgTitleExtended & m_Edition)
            Case c_IPCollectorSvcStart
                ' The link stays disabled until the timer tick rechecks the status. This stops a
                ' second start request while the service comes up.
                lblSvcTip.Enabled = False
                ServiceInstallerAPI.StartService(String.Format(My.Resources.CollectorServiceName, m_Edition))
                'after 5 second update the service status UI
                Me.tmrRefreshService.Start()
            Case c_IPCollectorSvcStop
                ' The stop link does not stop the service here. It selects the edition's
                ' configuration node.
                ManagementHost.SelectNode(c_CollectorIPCfgTitle & m_Edition)
            Case Else
        End Select
    End Sub

    Private Sub tmrRefreshService_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrRefreshService.Tick
        ' Stopping first makes the tick fire once per start request.
        tmrRefreshService.Stop()
        lblSvcTip.Enabled = True
        RefreshServiceStatus()
    End Sub
    Private Sub AddFS(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click, AddToolStripMenuItem.Click
        ' A new source starts active. It is added to the list only when the dialog returns OK.
        Dim newFS As New FlowSource With {
            .Address = String.Empty,
            .Description = String.Empty,
            .IsActive = True}

        Dim exporterFS As New frmExporterEdit
        exporterFS.GetDataItemSource.DataSource = newFS
        If exporterFS.ShowDialog() = DialogResult.OK Then
            Me.FlowSources.AddObject(newFS)
            Me.FlowSources.SelectObject(newFS)
        End If
        bChanges = True
    End Sub
    ''' <summary>
    ''' edit fs from property window when right-click the object in object listview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EditFS(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click, FlowSources.DoubleClick
        EditSelected()
    End Sub

    Private Sub EditSelected()
        ' Editing needs exactly one selected source. With none or several selected, nothing
        ' happens.
        If Me.FlowSources.SelectedObjects.Count = 1 Then
            Dim selectedFS As IPCollector.FlowSource = Me.m_FlowSources.SelectedObject

            ' The dialog edits a copy, so Cancel leaves the listed object untouched. Fields are
            ' copied back only on OK.
            Dim newFS As New FlowSource With {
                .Address = selectedFS.Address,
                .Description = selectedFS.Description,
                .IsActive = selectedFS.IsActive}

            Dim exporterFS As New frmExporterEdit
            exporterFS.GetDataItemSource.DataSource = newFS
            If exporterFS.ShowDialog() = DialogResult.OK Then
                selectedFS.Address = newFS.Address
                selectedFS.Description = newFS.Description
                selectedFS.IsActive = newFS.IsActive
                Me.FlowSources.RefreshObject(selectedFS)
                bChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' remove the selected object from the object list box
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RemoveFS(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click, RemoveToolStripMenuItem.Click
        ' All selected sources are removed at once.
        If Me.FlowSources.SelectedObjects.Count > 0 Then
            Me.FlowSources.RemoveObjects(Me.FlowSources.SelectedObjects)
        End If
        bChanges = True
    End Sub
    ''' <summary>
    ''' enable the remove button only when some flow source is selected
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FlowSourcesSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlowSources.SelectionChanged
        ' Remove is enabled only while something is selected.
        cmdRemove.Enabled = FlowSources.SelectedObjects.Count > 0
    End Sub

    Private Sub FlowSources_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles FlowSources.ItemChecked
        bChanges = True
    End Sub
    Private Sub FlowSources_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlowSources.KeyPress
        With e
            'press enter key to edit fs not panel in object view
            If .KeyChar = Chr(Keys.Enter) Then
                EditSelected()
            End If
        End With
    End Sub

    Private Sub lblConfigureSQL_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConfigureSQL.LinkClicked
        Dim sqlLogin As New SQLLogin With {
            .AutoConnectVisible = False,
            .DriverVisible = False}
        sqlLogin.InitTariscopeLanguage()
        ' When no user name is stored, the login dialog opens with integrated security.
        SQLConStr.IntegratedSecurity = (0 = SQLConStr.UserID.Length)

        Try
            ' A connection string the dialog rejects falls back to an empty one, so the dialog
            ' still opens.
            sqlLogin.Create(SQLConStr.ConnectionString)
        Catch
            sqlLogin.Create(String.Empty)
        End Try


        ' The password is always kept in the connection string, and the user cannot turn this off.
        sqlLogin.SavePassword = True
        sqlLogin.SavePasswordVisible = False
        If sqlLogin.ShowDialog() = DialogResult.OK Then
            SQLConStr.ConnectionString = sqlLogin.ConnectionString
            bChanges = True
        End If
        sqlLogin.Dispose()

        ' Under integrated security the user ID is cleared, so a leftover name is neither shown
        ' nor saved.
        If SQLConStr.IntegratedSecurity Then
            SQLConStr.UserID = String.Empty
        End If

        ' The fields are refreshed on Cancel too, because the user ID may have been cleared above.
        UpdateConnectionString()
    End Sub
    ''' <summary>
    ''' update the connection string
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateConnectionString()
        'UPDATE UI CONNECTION STRING
        Me.txtDatabaseName.Text = SQLConStr.InitialCatalog
        Me.txtUserName.Text = SQLConStr.UserID
        Me.txtSQLServerName.Text = SQLConStr.DataSource
    End Sub
End Class
