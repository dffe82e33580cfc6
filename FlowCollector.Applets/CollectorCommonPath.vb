''' <summary>
''' Builds folder paths under the machine-wide and per-user application data locations, creating
''' each folder on first request so callers can write into the returned path without checking it.
''' Folder names come from StringResolver ids. The collector common and local folders use the same
''' id, so they share a name and differ only in base location.
''' </summary>
Public Class CollectorCommonPath

    Public Shared Function GetCollectorCommonFolder() As String
        Dim folderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringResolver.ResolveString(1583225033))
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If
        Return folderPath
    End Function

    Public Shared Function GetQuataRoCommonFolder() As String
        ' Same pattern as the collector folder, under the machine-wide base but with a different
        ' resolved name.
        Dim folderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringResolver.ResolveString(1583225061))
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If
        Return folderPath
    End Function

    Public Shared Function GetCollectorLocalFolder() As String
        Dim folderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringResolver.ResolveString(1583225033))
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If
        Return folderPath
    End Function

End Class
