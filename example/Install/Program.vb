Imports System.Collections
Imports System.Configuration.Install
Imports System.IO

''' <summary>
''' The install program's part, and no more: after the files are in place (here, dotnet build has
''' laid them out in build/), it runs the SSWIInstaller against the installed SSWIServerManager.exe.
''' IIS is the stand-in under stubs/DirectoryServices (its file build/iis.xml unless SSWI_IIS names
''' another), and windir points at the aspnet_regiis stand-in under stubs/windir.
''' </summary>
Module Program
    Sub Main()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "SSWI.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Environment.SetEnvironmentVariable("windir", Path.Combine(root, "stubs/windir"))
        If Environment.GetEnvironmentVariable("SSWI_IIS") Is Nothing Then
            Environment.SetEnvironmentVariable("SSWI_IIS", Path.Combine(root, "build/iis.xml"))
        End If
        Dim installer As New SSWIServerManager.SSWIInstaller()
        installer.Context = New InstallContext()
        installer.Context.Parameters("assemblypath") = Path.Combine(root, "build/SSWIServerManager.exe")
        installer.Install(New Hashtable())
    End Sub
End Module
