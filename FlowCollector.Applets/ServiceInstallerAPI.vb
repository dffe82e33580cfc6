Imports System.ServiceProcess
Imports System.Text.RegularExpressions

''' <summary>
''' Installs, queries and controls services through the service control manager's command line (sc).
''' A status of -1 means the service is not installed or sc cannot be run.
''' </summary>
Friend NotInheritable Class ServiceInstallerAPI

    ''' <summary>Runs sc with the words given and returns its exit code and output; -1 when sc cannot be started.</summary>
    Private Shared Function RunSc(ByRef output As String, ByVal ParamArray words As String()) As Integer
        Dim args As New Text.StringBuilder
        For Each w As String In words
            args.Append(" """).Append(w.Replace("""", "\""")).Append("""")
        Next
        Try
            Dim psi As New ProcessStartInfo("sc", args.ToString.Trim) With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
            Using p As Process = Process.Start(psi)
                output = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return p.ExitCode
            End Using
        Catch
            output = String.Empty
            Return -1
        End Try
    End Function

    Private Shared Function Field(ByVal output As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(output, "^\s*" & name & "\s*:\s*(.*?)\s*$", RegexOptions.Multiline)
        Return If(m.Success, m.Groups(1).Value, String.Empty)
    End Function

    Public Shared Function ServiceStatus(ByVal serviceName As String) As ServiceControllerStatus
        Dim output As String = Nothing
        If RunSc(output, "query", serviceName) <> 0 Then Return CType(-1, ServiceControllerStatus)
        ' sc prints the state as its number, the same numbers ServiceControllerStatus uses: "4  RUNNING".
        Dim state As Integer
        If Not Integer.TryParse(Field(output, "STATE").Split(" "c)(0), state) Then Return CType(-1, ServiceControllerStatus)
        Return CType(state, ServiceControllerStatus)
    End Function

    Public Shared Function IsServiceInstalled(ByVal serviceName As String) As Boolean
        Return ServiceStatus(serviceName) <> -1
    End Function

    Public Shared Function IsServiceRunning(ByVal serviceName As String) As Boolean
        Return ServiceStatus(serviceName) = ServiceControllerStatus.Running
    End Function

    ''' <summary>The account the service logs on with, or an empty text when it cannot be read.</summary>
    Public Shared Function GetServiceUsername(ByVal serviceName As String) As String
        Dim output As String = Nothing
        If RunSc(output, "qc", serviceName) <> 0 Then Return String.Empty
        Return Field(output, "SERVICE_START_NAME")
    End Function

    ''' <summary>Creates the service; without an account it runs as LocalSystem.</summary>
    Public Shared Function InstallService(ByVal commandLine As String, ByVal serviceName As String, ByVal displayName As String, ByVal account As String, ByVal password As String, ByVal dependencies As String) As Boolean
        Dim words As New List(Of String) From {"create", serviceName, "binPath=", commandLine, "start=", "auto"}
        If Not String.IsNullOrEmpty(displayName) Then words.AddRange({"DisplayName=", displayName})
        If Not String.IsNullOrEmpty(account) Then words.AddRange({"obj=", account, "password=", If(password, String.Empty)})
        Return RunSc(Nothing, words.ToArray) = 0
    End Function

    Public Shared Function UnInstallService(ByVal serviceName As String) As Boolean
        Return RunSc(Nothing, "delete", serviceName) = 0
    End Function

    Public Shared Function StartService(ByVal serviceName As String) As Boolean
        Return RunSc(Nothing, "start", serviceName) = 0
    End Function

    Public Shared Function StopService(ByVal serviceName As String) As Boolean
        Return RunSc(Nothing, "stop", serviceName) = 0
    End Function

    ''' <summary>Sends a custom control code (128 to 255) to the running service.</summary>
    Public Shared Function ServiceSendSignal(ByVal serviceName As String, ByVal code As Integer) As Boolean
        Return RunSc(Nothing, "control", serviceName, code.ToString) = 0
    End Function
End Class
