Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports QuataRo.Dialogs.SQLConnect

''' <summary>Runs the SQL Server stand-in (stubs/SqlServer) with one login for the tests, and stops it at the end.</summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public ReadOnly Server As String
    ''' <summary>
    ''' GetTempFileName creates the file empty. It is overwritten with the login table below and
    ''' deleted in Dispose.
    ''' </summary>
    Private ReadOnly mDataFile As String = Path.GetTempFileName()
    Private ReadOnly mProcess As Process

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' BaseDirectory ends with a separator. Without TrimEnd, GetDirectoryName would return the
        ' same folder and the loop would not climb.
        Do Until File.Exists(Path.Combine(root, "FlowCollector.sln"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        ' One login, flows with password secret, which Login and the tests connect with.
        File.WriteAllText(mDataFile, "<FlowCollector><Logins><Name>flows</Name><Password>secret</Password></Logins></FlowCollector>")
        ' mono runs the quoted SqlServer.exe path, and the data file is passed as its last
        ' argument.
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" 0 ""{1}""", Path.Combine(root, "stubs", "SqlServer", "bin", "Debug", "SqlServer.exe"), mDataFile))
        info.UseShellExecute = False
        ' The loop below reads this output to learn when the server is up and which port it took.
        info.RedirectStandardOutput = True
        mProcess = Process.Start(info)
        Dim line As String = mProcess.StandardOutput.ReadLine()
        ' Lines before the one starting "ready " are skipped. ReadLine returns Nothing once the
        ' output ends, for example when the process exits.
        Do Until line Is Nothing OrElse line.StartsWith("ready ")
            line = mProcess.StandardOutput.ReadLine()
        Loop
        If line Is Nothing Then Throw New InvalidOperationException("The SQL Server stand-in did not start.")
        Server = "127.0.0.1," & line.Substring(6)
    End Sub

    Public Function Login(ByVal Password As String) As String
        ' With pooling off, closing a connection closes it at the server rather than keeping it
        ' for reuse.
        Return "Data Source=" & Server & ";User ID=flows;Password=" & Password & ";Pooling=False"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit comes before File.Delete so the data file is no longer held by the process
        ' when it is removed.
        mProcess.Kill()
        mProcess.WaitForExit()
        File.Delete(mDataFile)
    End Sub
End Class

''' <summary>
''' IClassFixture gives every test in this class one shared server process, started before the first
''' test and disposed after the last.
''' </summary>
Public Class SQLConnectTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly sql As SqlServerFixture

    Public Sub New(ByVal fixture As SqlServerFixture)
        sql = fixture
    End Sub

    ''' <summary>Shows the dialog modally, runs act once it is up (act closes it), and gives the result; Abort if it stays open.</summary>
    Private Shared Function Drive(ByVal dlg As SQLConnectDialog, ByVal act As Action) As DialogResult
        ' An exception inside act is thrown on the UI thread within ShowDialog's loop. It is kept
        ' here and rethrown after the dialog closes, so the test fails with the real error.
        Dim failure As Exception = Nothing
        ' If the dialog is still open after 20 seconds, the watchdog sets Abort, which ends
        ' ShowDialog.
        Dim watchdog As New Timer With {.Interval = 20000}
        AddHandler watchdog.Tick, Sub() dlg.DialogResult = DialogResult.Abort
        Dim run As MethodInvoker = Sub()
            Try
                act()
            Catch ex As Exception
                failure = ex
                ' Setting DialogResult on a modal form closes it, so a failing act does not leave
                ' ShowDialog waiting for the watchdog.
                dlg.DialogResult = DialogResult.Abort
            End Try
        End Sub
        ' Shown fires once the form is on screen. BeginInvoke queues act to run after the handler
        ' returns, inside ShowDialog's message loop.
        AddHandler dlg.Shown, Sub()
            watchdog.Start()
            ' With act Nothing only the watchdog runs, so the dialog has to close itself.
            If act IsNot Nothing Then dlg.BeginInvoke(run)
        End Sub
        Dim result As DialogResult = dlg.ShowDialog()
        ' Disposing the timer stops it, so it cannot tick against a later dialog.
        watchdog.Dispose()
        If failure IsNot Nothing Then Throw failure
        Return result
    End Function

    Private Shared Function Find(Of T As Control)(ByVal dlg As Form, ByVal name As String) As T
        ' The True argument searches nested containers, and index 0 throws if no control has that
        ' name.
        Return CType(dlg.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub DatabasesOfTheServerAreListed()
        Dim names As New List(Of Object)
        Using dlg As New SQLConnectDialog(sql.Login("secret"))
            Drive(dlg, Sub()
                ' The items are read only after the list has been dropped down and closed once.
                dlg.cmbDatabaseName.DroppedDown = True
                dlg.cmbDatabaseName.DroppedDown = False
                names.AddRange(dlg.cmbDatabaseName.Items.Cast(Of Object))
                Find(Of Button)(dlg, "cmdCancel").PerformClick()
            End Sub)
        End Using
        Assert.Equal(New Object() {"master", "FlowCollector"}, names)
    End Sub

    <Fact>
    Public Sub SqlLoginIsHandedBackOnOK()
        ' The dialog starts from Integrated Security, so the test shows that choosing index 1 and
        ' typing credentials overrides it.
        Using dlg As New SQLConnectDialog("Data Source=" & sql.Server & ";Integrated Security=True;Pooling=False")
            Dim result As DialogResult = Drive(dlg, Sub()
                Find(Of ComboBox)(dlg, "cmbAuthentication").SelectedIndex = 1
                Find(Of TextBox)(dlg, "txtUserName").Text = "flows"
                Find(Of TextBox)(dlg, "txtPassword").Text = "secret"
                dlg.cmbDatabaseName.Text = "FlowCollector"
                Find(Of Button)(dlg, "cmdOK").PerformClick()
            End Sub)
            Assert.Equal(DialogResult.OK, result)
            ' Opening a connection with the returned string proves the login and catalog reached
            ' the string: cn.Database is FlowCollector only if the catalog was written in.
            Assert.False(dlg.ConnectionInfo.IntegratedSecurity)
            Using cn As New SqlConnection(dlg.ConnectionInfo.ConnectionString)
                cn.Open()
                Assert.Equal("FlowCollector", cn.Database)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub IntegratedSecurityDropsTheCredentials()
        Using dlg As New SQLConnectDialog(sql.Login("secret"))
            Dim result As DialogResult = Drive(dlg, Sub()
                ' Index 0 is the integrated choice here, the opposite of index 1 in the test
                ' above.
                Find(Of ComboBox)(dlg, "cmbAuthentication").SelectedIndex = 0
                Find(Of Button)(dlg, "cmdOK").PerformClick()
            End Sub)
            Assert.Equal(DialogResult.OK, result)
            Dim info As New SqlConnectionStringBuilder(dlg.ConnectionInfo.ConnectionString)
            Assert.True(info.IntegratedSecurity)
            ' The user and password given by sql.Login are cleared, while the server is kept.
            Assert.Equal(String.Empty, info.UserID)
            Assert.Equal(String.Empty, info.Password)
            Assert.Equal(sql.Server, info.DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLoginIsToldInTheDialog()
        Dim message As String = Nothing
        Using dlg As New SQLConnectDialog(sql.Login("wrong"))
            Drive(dlg, Sub()
                ' The label is read before Cancel closes the dialog, while it still holds the
                ' result of the test login.
                Find(Of Button)(dlg, "cmdTest").PerformClick()
                message = Find(Of Label)(dlg, "lblMessage").Text
                Find(Of Button)(dlg, "cmdCancel").PerformClick()
            End Sub)
        End Using
        ' Only the server's wording is checked; the label may hold more text around it.
        Assert.Contains("Login failed for user 'flows'", message)
    End Sub

    <Fact>
    Public Sub TryAutoConnectClosesWithOKWhenTheLoginWorks()
        Using dlg As New SQLConnectDialog(sql.Login("secret"))
            ' With TryAutoConnect set and no act, the dialog must close itself with OK. Otherwise
            ' the watchdog returns Abort and the assertion fails.
            dlg.TryAutoConnect = True
            Assert.Equal(DialogResult.OK, Drive(dlg, Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub NewCommandDerivesTheProcedureParameters()
        Using cn As New SqlConnection(sql.Login("secret"))
            cn.Open()
            ' The procedure name is schema-qualified. NewCommand sets the command type and fills
            ' Parameters from the server's definition.
            Dim cmd As SqlCommand = SQLConnectionHelper.NewCommand(cn, "FlowCollector.spAddFlowExporter")
            Assert.Equal(CommandType.StoredProcedure, cmd.CommandType)
            ' The return value comes first, followed by the procedure's own parameters in the
            ' server's order.
            Assert.Equal(New String() {"@RETURN_VALUE", "@ExportFlowExporterID", "@epIPAddrExp", "@Version"},
                cmd.Parameters.Cast(Of SqlParameter).Select(Function(p) p.ParameterName).ToArray())
            ' Parameter types come from the server too, so @ExportFlowExporterID is BigInt.
            Assert.Equal(SqlDbType.BigInt, cmd.Parameters("@ExportFlowExporterID").SqlDbType)
            Assert.Equal(ParameterDirection.ReturnValue, cmd.Parameters(0).Direction)
        End Using
    End Sub
End Class
