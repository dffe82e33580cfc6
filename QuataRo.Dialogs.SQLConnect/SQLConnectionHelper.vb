Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports Microsoft.SqlServer.Management.Smo

''' <summary>
''' Various SQL-related static methods
''' </summary>
Friend Class SQLConnectionHelper
    ''' <summary>
    ''' Creates a new SqlCommand and prepares it for use
    ''' </summary>
    ''' <param name="cn">Connection to associate the Command to</param>
    ''' <param name="ProcName">Name of the stored procedure</param>
    ''' <param name="ReadParams">Whether to read and exec the Discover call to fill in the parameters collection or not</param>
    ''' <returns>Newly allocated SqlCommand object</returns>
    Public Shared Function NewCommand(ByVal cn As SqlConnection, ByVal ProcName As String, Optional ByVal ReadParams As Boolean = True) As SqlCommand
        NewCommand = New SqlCommand(ProcName, cn)

        NewCommand.CommandType = CommandType.StoredProcedure
        If (ReadParams) Then
            ' DeriveParameters asks the server for the procedure's signature, so cn must already
            ' be open. It replaces any existing parameters, including the return-value parameter.
            SqlCommandBuilder.DeriveParameters(NewCommand)
        End If
        Return NewCommand
    End Function

    ''' <summary>
    ''' Retrieves the list of databases present on a specified server via passed connection
    ''' </summary>
    ''' <param name="cn">The connection to retrieve info from</param>
    ''' <returns>List of databases</returns>
    Public Shared Function EnumerateDatabases(ByVal cn As SqlConnection) As List(Of String)
        Dim dt As DataTable = cn.GetSchema("Databases")

        EnumerateDatabases = New List(Of String)

        For Each row As DataRow In dt.Rows
            ' GetSchema("Databases") puts each name in the database_name column.
            EnumerateDatabases.Add(CStr(row.Item("database_name")))
        Next
    End Function

    ''' <summary>
    ''' Enumerate available servers, both local and remote
    ''' </summary>
    ''' <param name="LocalOnly">If true -- only enumerate local servers</param>
    ''' <returns>List of available servers</returns>
    ''' <remarks>Backwards compatibility to SQL7/2000 is ensured by using ADO.NET for enumerating the servers</remarks>
    Public Shared Function EnumerateServers(Optional ByVal LocalOnly As Boolean = False) As List(Of String)
        Dim list As New List(Of String)()

        If Not LocalOnly Then
            Try
                Dim servers As DataTable
                servers = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()

                For Each Row As DataRow In servers.Rows
                    Dim serverName As String = CStr(Row("ServerName"))
                    ' InstanceName is empty for a default instance. A named one becomes
                    ' "SERVER\INSTANCE", e.g. "HOST" plus "SQLEXPRESS" gives "HOST\SQLEXPRESS".
                    If Row("InstanceName").ToString.Length > 0 Then
                        serverName = serverName + "\" + Row("InstanceName").ToString
                    End If

                    list.Add(serverName)
                Next

                ' The network path returns here and never reaches the SMO lookup. On failure it
                ' shows the message and returns Nothing, so callers must handle Nothing.
                Return list
            Catch e As Exception
                MsgBox(e.Message)
                Return Nothing
            End Try
        End If

        Try
            ' True limits SMO to local instances.
            Dim servers As DataTable = SmoApplication.EnumAvailableSqlServers(True)

            If servers.Rows.Count > 0 Then
                For Each row As DataRow In servers.Rows
                    list.Add(CStr(row("Name")))
                Next
            End If

            Return list
        Catch
            Try
                ' Falls back to reading the registry. If that also throws, the caller gets Nothing
                ' and no message is shown.
                Return EnumerateLocalServers()
            Catch e As Exception
                Return Nothing
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Retrieves the list of locally present SQL Server instances
    ''' </summary>
    ''' <returns>List of Servers</returns>
    Public Shared Function EnumerateLocalServers() As List(Of String)
        Dim results() As String

        Using reg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server")
            results = reg.GetValue("InstalledInstances")
        End Using

        EnumerateLocalServers = New List(Of String)

        If results.Length > 0 Then
            For Each item As String In results
                ' MSSQLSERVER is the default instance, which is addressed by the machine name
                ' alone.
                If item = "MSSQLSERVER" Then
                    EnumerateLocalServers.Add(System.Environment.MachineName)
                Else
                    EnumerateLocalServers.Add(System.Environment.MachineName & "\" & item)
                End If
            Next
        End If
    End Function

End Class
