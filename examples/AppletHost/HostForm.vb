Imports System.Configuration

''' <summary>
''' The management console's part for the applets: a tree of keys, a toolbar and the page of the
''' applet that takes the selected key.
''' </summary>
Public Class HostForm
    Inherits Form
    Implements IManagementHost

    ''' <summary>
    ''' HideSelection False keeps the selected key highlighted while focus is inside an applet's
    ''' page.
    ''' </summary>
    Private ReadOnly m_Tree As New TreeView With {.Dock = DockStyle.Left, .Width = 220, .HideSelection = False}
    Private ReadOnly m_Toolbar As New ToolStrip
    Private ReadOnly m_Page As New Panel With {.Dock = DockStyle.Fill}
    Private ReadOnly m_Applets As New List(Of IManagementApplet)
    Private m_Current As IManagementApplet

    Public Sub New()
        Text = "Applet host"
        Size = New Size(820, 660)
        ' Docking is laid out from the last control in the collection back, so the toolbar takes
        ' the top first, the tree the left below it, and the page fills what is left.
        Controls.AddRange(New Control() {m_Page, m_Tree, m_Toolbar})
        ' The two tree items exist before any applet's Init, so an applet that adds subitems under
        ' COLLECTOR finds that parent instead of falling back to the root.
        AddTreeSubitem("COLLECTOR", "Collector")
        AddTreeSubitem("SETT_AGGREGATOR", "Aggregation fields", "COLLECTOR")
        m_Applets.AddRange(New IManagementApplet() {New IPCollectorEdit, New AggregatorEdit, New ServicesController, New ServicesLogEdit})
        For Each applet As IManagementApplet In m_Applets
            ' Each applet receives the host through Init before any node can be shown.
            applet.Init(Me)
        Next
        m_Tree.ExpandAll()
        ' The handler is attached last, so selections made while the applets initialise show no
        ' applet.
        AddHandler m_Tree.AfterSelect, Sub(s, e) ShowApplet(e.Node.Name)
    End Sub

    ''' <summary>Shows the first applet whose CanProcess takes the key; its toolbar buttons replace the last ones.</summary>
    Private Sub ShowApplet(ByVal key As String)
        ' Find returns the first match in list order, so when several applets accept a key the
        ' earlier one in m_Applets wins.
        Dim applet As IManagementApplet = m_Applets.Find(Function(a) a.CanProcess(key))
        ' Nothing changes when no applet accepts the key or the current one refuses to hide;
        ' choosing the current applet again skips CanHide. The tree selection has already moved
        ' either way.
        If applet Is Nothing OrElse (m_Current IsNot Nothing AndAlso m_Current IsNot applet AndAlso Not m_Current.CanHide()) Then Return
        ' The toolbar and page are cleared before the new applet's Show, so any buttons it adds
        ' from here on appear on an empty toolbar.
        m_Toolbar.Items.Clear()
        m_Page.Controls.Clear()
        m_Current = applet
        ' The cast needs every applet to be a Control; otherwise InvalidCastException is thrown
        ' after the page has already been cleared and m_Current replaced.
        Dim page As Control = CType(applet, Control)
        page.Dock = DockStyle.Fill
        m_Page.Controls.Add(page)
        applet.Show(key)
    End Sub

    Public Sub AddButton(ByVal Key As String, ByVal Text As String, Optional ByVal Buttontype As ManagementButtonTypeEnum = ManagementButtonTypeEnum.Button) Implements IManagementHost.AddButton
        Dim item As ToolStripItem
        Select Case Buttontype
            Case ManagementButtonTypeEnum.Splitter
                item = New ToolStripSeparator
            Case ManagementButtonTypeEnum.ComboBox
                item = New ToolStripComboBox
            Case Else
                ' A hidden caption comes back empty; the key then labels the button.
                item = New ToolStripButton(If(String.IsNullOrEmpty(Text), Key, Text))
                ' The click goes to whichever applet is current when it is pressed, not the one
                ' that added the button; separators and combo boxes get no handler.
                AddHandler item.Click, Sub(s, e) m_Current.ToolbarPressed(Key)
        End Select
        ' The name is what RemoveButton's RemoveByKey looks up.
        item.Name = Key
        m_Toolbar.Items.Add(item)
    End Sub

    Public Sub RemoveButton(ByVal Key As String) Implements IManagementHost.RemoveButton
        m_Toolbar.Items.RemoveByKey(Key)
    End Sub

    ''' <summary>The host's own settings (appSettings of AppletHost.exe.config); a missing option throws.</summary>
    Public Function GetOption(ByVal key As String) As Object Implements IManagementHost.GetOption
        Dim value As String = ConfigurationManager.AppSettings(key)
        ' AppSettings gives Nothing for a missing key, turned here into KeyNotFoundException;
        ' every found option comes back as a string.
        If value Is Nothing Then Throw New KeyNotFoundException(key)
        Return value
    End Function

    Public Sub SelectNode(ByVal key As String) Implements IManagementHost.SelectNode
        ' The search covers all levels and takes the first match when keys repeat; setting
        ' SelectedNode raises AfterSelect, which runs ShowApplet.
        Dim found As TreeNode() = m_Tree.Nodes.Find(key, True)
        If found.Length > 0 Then m_Tree.SelectedNode = found(0)
    End Sub

    Public Sub AddTreeSubitem(ByVal Key As String, ByVal Text As String, Optional ByVal ParentKey As String = "") Implements IManagementHost.AddTreeSubitem
        ' An empty ParentKey and a parent that is not found both add the node at the root.
        Dim parent As TreeNode() = If(String.IsNullOrEmpty(ParentKey), New TreeNode() {}, m_Tree.Nodes.Find(ParentKey, True))
        Dim nodes As TreeNodeCollection = If(parent.Length > 0, parent(0).Nodes, m_Tree.Nodes)
        ' The node's Name is the key, which Find and ShowApplet use; an empty Text shows the key
        ' instead.
        nodes.Add(Key, If(String.IsNullOrEmpty(Text), Key, Text))
    End Sub
End Class
