Imports System.Data.SqlClient

''' <summary>
''' Asks for a SQL Server connection (server, authentication, credentials, database) and hands it
''' back in ConnectionInfo when closed with OK. A connection that fails is told in lblMessage.
''' </summary>
Public Class SQLConnectDialog

    ''' <summary>
    ''' Holds the connection the dialog reads on show and ReadFields writes back. Callers get this
    ''' very object through ConnectionInfo.
    ''' </summary>
    Private mConnectionInfo As New SqlConnectionStringBuilder
    Private mTryAutoConnect As Boolean = False
    Private mDisposeConnection As Boolean = True
    ''' <summary>
    ''' Set only by OpenConnection and cleared by CloseConnection. Each OpenConnection disposes the
    ''' previous connection first.
    ''' </summary>
    Private mConnection As SqlConnection

    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        ' The string is parsed here, so an invalid connection string throws from the constructor.
        mConnectionInfo.ConnectionString = ConnectionString
    End Sub

    ReadOnly Property ConnectionInfo() As SqlConnectionStringBuilder
        Get
            ' The builder itself is returned, not a copy, so a caller's changes show up in the
            ' fields on the next show.
            Return mConnectionInfo
        End Get
    End Property

    ''' <summary>
    ''' When the dialog is shown, connect with ConnectionInfo at once and close with OK if that works.
    ''' </summary>
    Property TryAutoConnect() As Boolean
        Get
            Return mTryAutoConnect
        End Get
        Set(ByVal value As Boolean)
            mTryAutoConnect = value
        End Set
    End Property

    ''' <summary>
    ''' Close the connection that the dialog opened when the dialog closes.
    ''' </summary>
    Property DisposeConnection() As Boolean
        Get
            Return mDisposeConnection
        End Get
        Set(ByVal value As Boolean)
            mDisposeConnection = value
        End Set
    End Property

    Property RememberPassword() As Boolean
        Get
            ' The value lives in the check box, so setting it before the show sets what the user
            ' sees.
            Return chkSavePassword.Checked
        End Get
        Set(ByVal value As Boolean)
            chkSavePassword.Checked = value
        End Set
    End Property

    ' The fields are filled on every show, as the caller sets ConnectionInfo between shows.
    Private Sub SQLConnectDialog_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' Hiding also raises VisibleChanged. The fields are not refilled then, so the user's
        ' entries are not overwritten.
        If Not Visible Then Return
        cmbServerName.Text = mConnectionInfo.DataSource
        ' Index 0 is integrated security and 1 is SQL login.
        ' cmbAuthentication_SelectedIndexChanged and ReadFields rely on this order.
        cmbAuthentication.SelectedIndex = If(mConnectionInfo.IntegratedSecurity, 0, 1)
        txtUserName.Text = mConnectionInfo.UserID
        txtPassword.Text = mConnectionInfo.Password
        cmbDatabaseName.Text = mConnectionInfo.InitialCatalog
        lblMessage.Text = String.Empty
        If mTryAutoConnect AndAlso mConnectionInfo.DataSource.Length > 0 Then
            ' The attempt is posted rather than called, so it runs after the dialog is on screen.
            ' A failure leaves the dialog open with its message.
            BeginInvoke(New MethodInvoker(AddressOf AutoConnect))
        End If
    End Sub

    Private Sub AutoConnect()
        ' Setting DialogResult closes the modal dialog. On failure the dialog stays open with the
        ' error in lblMessage.
        If OpenConnection(True) Then DialogResult = DialogResult.OK
    End Sub

    Private Sub cmbAuthentication_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAuthentication.SelectedIndexChanged
        ' The user name and password are used only with SQL login, index 1.
        txtUserName.Enabled = (cmbAuthentication.SelectedIndex = 1)
        txtPassword.Enabled = txtUserName.Enabled
    End Sub

    Private Sub cmbServerName_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles cmbServerName.DropDown
        ' Servers are listed once per dialog and reused on later drop-downs; an empty list is
        ' fetched again.
        If cmbServerName.Items.Count > 0 Then Return
        Dim servers As List(Of String) = SQLConnectionHelper.EnumerateServers(True)
        If servers IsNot Nothing Then cmbServerName.Items.AddRange(servers.ToArray())
    End Sub

    Private Sub cmbDatabaseName_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDatabaseName.DropDown
        ' Clearing Items can clear the typed text, so the text is saved here and put back at the
        ' end.
        Dim name As String = cmbDatabaseName.Text
        cmbDatabaseName.Items.Clear()
        ' This connects without the database, so the list loads even when the typed name does not
        ' exist.
        If OpenConnection(False) Then
            Try
                cmbDatabaseName.Items.AddRange(SQLConnectionHelper.EnumerateDatabases(mConnection).ToArray())
            Catch ex As Exception
                ' A listing error is shown in lblMessage and leaves the list empty.
                lblMessage.Text = ex.Message
            End Try
        End If
        cmbDatabaseName.Text = name
    End Sub

    Private Sub cmdTest_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTest.Click
        ' The test includes the database, so a database name that does not exist makes the test
        ' fail.
        If OpenConnection(True) Then lblMessage.Text = "Connection succeeded."
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' The fields are copied before closing so ConnectionInfo holds the entries. OK does not
        ' test the connection.
        ReadFields()
        DialogResult = DialogResult.OK
    End Sub

    Private Sub SQLConnectDialog_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' With DisposeConnection False, the connection opened last stays open in mConnection after
        ' the dialog closes.
        If mDisposeConnection Then CloseConnection()
    End Sub

    Private Sub ReadFields()
        mConnectionInfo.DataSource = cmbServerName.Text
        mConnectionInfo.IntegratedSecurity = (cmbAuthentication.SelectedIndex = 0)
        If mConnectionInfo.IntegratedSecurity Then
            ' The keys are removed rather than blanked, so they do not appear in the connection
            ' string at all.
            mConnectionInfo.Remove("User ID")
            mConnectionInfo.Remove("Password")
        Else
            mConnectionInfo.UserID = txtUserName.Text
            mConnectionInfo.Password = txtPassword.Text
        End If
        If cmbDatabaseName.Text.Length > 0 Then
            mConnectionInfo.InitialCatalog = cmbDatabaseName.Text
        Else
            ' With no database name the key is removed, so the login's default database is used.
            mConnectionInfo.Remove("Initial Catalog")
        End If
    End Sub

    ''' <summary>
    ''' Opens a connection with the fields; the database is left out when listing the databases, as
    ''' the one typed may not exist. A failure is told in lblMessage.
    ''' </summary>
    Private Function OpenConnection(ByVal WithDatabase As Boolean) As Boolean
        ReadFields()
        ' A copy, so removing the catalog for listing leaves ConnectionInfo unchanged.
        Dim info As New SqlConnectionStringBuilder(mConnectionInfo.ConnectionString)
        If Not WithDatabase Then info.Remove("Initial Catalog")
        CloseConnection()
        lblMessage.Text = String.Empty
        Cursor = Cursors.WaitCursor
        Try
            mConnection = New SqlConnection(info.ConnectionString)
            mConnection.Open()
            Return True
        Catch ex As Exception
            ' This disposes a connection that was created but failed to open, so mConnection is
            ' Nothing after any failure.
            CloseConnection()
            lblMessage.Text = ex.Message
            Return False
        Finally
            ' Restored in Finally, so the cursor resets on both success and failure.
            Cursor = Cursors.Default
        End Try
    End Function

    Private Sub CloseConnection()
        If mConnection IsNot Nothing Then
            ' Dispose also closes an open connection.
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub

End Class
