' Plays Windows event sounds. It reads the current user's sound scheme entry for an event name
' from the registry and plays the wave file named there. Shared properties hand out one lazily
' created instance per event name as an ISound. Failures of the caught exception kinds during
' lookup or playback are swallowed, so Play then stays silent.
Imports Microsoft.Win32

Namespace vDialog
''' <summary>
''' Provides a Sound player that can play ".wav" sound files.
''' </summary>
Public NotInheritable Class VDialogSound
    Implements ISound

    ''' <summary>
    ''' Resolves scheme paths that are given relative to the Windows directory. It is read once for
    ''' the whole class.
    ''' </summary>
    Private ReadOnly Shared windowsDirectory As String = Environment.ExpandEnvironmentVariables("%WINDIR%")

    ''' <summary>
    ''' The registry subkey name under the default application's scheme, for example SystemAsterisk.
    ''' </summary>
    Private ReadOnly _eventKey As String

    ''' <summary>
    ''' Friend, so outside the assembly instances come only from the shared properties below.
    ''' </summary>
    Friend Sub New(ByVal eventKey As String)
        Me._eventKey = eventKey
    End Sub

    ''' <summary>
    ''' Plays the sound.
    ''' </summary>
    Public Sub Play() Implements ISound.Play
        Try
            Dim path As String
            ' A Nothing value name reads the key's default value. GetValue returns Nothing if the
            ' key is missing, and TryCast gives Nothing for non-string data. In either case the
            ' Path.Combine below throws ArgumentNullException, which is caught as
            ' ArgumentException, so nothing plays.
            path = TryCast(Registry.GetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\.Default\" & _eventKey & "\.current", Nothing, Nothing), String)

            ' Falls back to the Windows directory only when the raw value is not an existing file
            ' but the combined path is. For example, Media\ding.wav becomes
            ' %WINDIR%\Media\ding.wav, while a rooted value is returned unchanged by Path.Combine.
            If Not System.IO.File.Exists(path) AndAlso System.IO.File.Exists(System.IO.Path.Combine(windowsDirectory, path)) Then
                path = System.IO.Path.Combine(windowsDirectory, path)
            End If

            If System.IO.File.Exists(path) Then
                ' SoundPlayer.Play starts playback without waiting for it to end. The player is
                ' disposed when the Using block exits.
                Using player As New System.Media.SoundPlayer(path)
                    player.Play()
                End Using
            End If
        Catch ex As System.IO.IOException
        Catch ex As UriFormatException
        Catch ex As TimeoutException
        Catch ex As ArgumentException
        Catch ex As System.Security.SecurityException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Each sound property below keeps its own cached field. The getter creates the instance on
    ''' first use and returns that same object on every later call.
    ''' </summary>
    Private Shared sndDefault As ISound

    ''' <summary>
    ''' Gets the "Default Sound".
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As ISound
        Get
            If sndDefault Is Nothing Then
                sndDefault = New VDialogSound(".Default")
            End If

            Return sndDefault
        End Get
    End Property

    Private Shared sndInformation As ISound

    ''' <summary>
    ''' Gets the "Information Sound".
    ''' </summary>
    Public Shared ReadOnly Property Information() As ISound
        Get
            If sndInformation Is Nothing Then
                sndInformation = New VDialogSound("SystemAsterisk")
            End If

            Return sndInformation
        End Get
    End Property

    Private Shared sndQuestion As ISound

    ''' <summary>
    ''' Gets the "Question Sound".
    ''' </summary>
    Public Shared ReadOnly Property Question() As ISound
        Get
            If sndQuestion Is Nothing Then
                sndQuestion = New VDialogSound("SystemQuestion")
            End If

            Return sndQuestion
        End Get
    End Property

    Private Shared sndWarning As ISound

    ''' <summary>
    ''' Gets the "Warning Sound".
    ''' </summary>
    Public Shared ReadOnly Property Warning() As ISound
        Get
            If sndWarning Is Nothing Then
                sndWarning = New VDialogSound("SystemExclamation")
            End If

            Return sndWarning
        End Get
    End Property

    Private Shared sndError As ISound

    ''' <summary>
    ''' Gets the "Error Sound".
    ''' </summary>
    Public Shared ReadOnly Property [Error]() As ISound
        Get
            If sndError Is Nothing Then
                sndError = New VDialogSound("SystemError")
            End If

            Return sndError
        End Get
    End Property

    Private Shared sndSecurity As ISound

    ''' <summary>
    ''' Gets the "Security Sound".
    ''' </summary>
    Public Shared ReadOnly Property Security() As ISound
        Get
            If sndSecurity Is Nothing Then
                ' A major version of 6 or higher selects the WindowsUAC event, and lower versions
                ' reuse SystemError. For example, version 10.0 has major 10, so WindowsUAC is
                ' used.
                If System.Environment.OSVersion.Version.Major >= 6 Then
                    sndSecurity = New VDialogSound("WindowsUAC")
                Else
                    sndSecurity = New VDialogSound("SystemError")
                End If
            End If

            Return sndSecurity
        End Get
    End Property
End Class
End Namespace
