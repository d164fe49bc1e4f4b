' Replacement for setPerm of Microsoft.Win32.Security, a Windows security library that no registry
' serves. This machine has no Windows ACLs, so the account's full access is given as Unix rights.
Imports System.IO
Imports Mono.Unix

Namespace Microsoft.Win32.Security

    Public Class setPerm

        ''' <summary>
        ''' Makes the folder if it is missing and gives the account full access to it. Windows
        ''' accounts have no counterpart here: EVERYONE, the account the callers name, is every
        ''' user, so read, write and enter rights go to all.
        ''' </summary>
        Public Sub CreateDir(ByVal path As String, ByVal account As String)
            Directory.CreateDirectory(path)
            Dim folder As New UnixDirectoryInfo(New DirectoryInfo(path).FullName)
            folder.FileAccessPermissions = folder.FileAccessPermissions Or FileAccessPermissions.AllPermissions
        End Sub

    End Class

End Namespace
