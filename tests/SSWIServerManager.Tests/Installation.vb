Imports System.Configuration.Install
Imports System.DirectoryServices

''' <summary>
''' A new install folder holding the built manager and web folder, as the install program leaves
''' it before it runs SSWIInstaller; IIS is the stand-in's file there and windir the aspnet_regiis
''' stand-in, which records its arguments in regiis.log there.
''' </summary>
Public Class Installation
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sswiinstall-" & Guid.NewGuid().ToString())
    Public ReadOnly RegIisLog As String = Path.Combine(Folder, "regiis.log")

    ''' <summary>IIS with the sites given as (id, ServerComment) pairs; Nothing given, the stand-in's fresh one.</summary>
    Public Sub New(Optional ByVal sites As String() = Nothing)
        Dim root As String = Path.GetDirectoryName(GetType(Installation).Assembly.Location)
        Do Until File.Exists(Path.Combine(root, "SSWI.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Directory.CreateDirectory(Path.Combine(Folder, "Web"))
        For Each built As String In Directory.GetFiles(Path.Combine(root, "build"))
            If Not built.EndsWith(".xml") Then File.Copy(built, Path.Combine(Folder, Path.GetFileName(built)))
        Next
        File.Copy(Path.Combine(root, "build/Web/web.config"), Path.Combine(Folder, "Web/web.config"))
        Environment.SetEnvironmentVariable("windir", Path.Combine(root, "stubs/windir"))
        Environment.SetEnvironmentVariable("SSWI_IIS", Path.Combine(Folder, "iis.xml"))
        Environment.SetEnvironmentVariable("SSWI_REGIIS_LOG", RegIisLog)
        If sites IsNot Nothing Then
            Dim xml As String = "<Entry name=""W3SVC"" class=""IIsWebService"">"
            For i As Integer = 0 To sites.Length - 1 Step 2
                xml &= "<Entry name=""" & sites(i) & """ class=""IIsWebServer""><Property name=""ServerComment"">" & sites(i + 1) & "</Property><Entry name=""Root"" class=""IIsWebVirtualDir"" /></Entry>"
            Next
            File.WriteAllText(Path.Combine(Folder, "iis.xml"), xml & "</Entry>")
        End If
    End Sub

    ''' <summary>Runs the installer as the install program does; the dialogs get the answers given. Returns their captions.</summary>
    Public Function Install(ByVal ParamArray answers As Action(Of Form)()) As List(Of String)
        Dim installer As New SSWIInstaller()
        installer.Context = New InstallContext()
        installer.Context.Parameters("assemblypath") = Path.Combine(Folder, "SSWIServerManager.exe")
        Return Dialogs.Answer(Sub() installer.Install(New Hashtable()), answers)
    End Function

    ''' <summary>The site's virtual folder SSWI, or Nothing.</summary>
    Public Function VirtualFolder(ByVal site As String) As DirectoryEntry
        For Each entry As DirectoryEntry In New DirectoryEntry("IIS://localhost/W3SVC").Children.Find(site, "IIsWebServer").Children.Find("Root", "IIsWebVirtualDir").Children
            If entry.Name = "SSWI" Then Return entry
        Next
        Return Nothing
    End Function

    Public Function Config() As SSWIConfig
        Return SSWIConfig.Load(Path.Combine(Folder, "SSWIConfig.xml"))
    End Function

    ''' <summary>Waits up to five seconds for what a started process leaves.</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        For wait As Integer = 1 To 50
            If condition() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return condition()
    End Function

    ''' <summary>The ids of the processes running this install's manager.</summary>
    Public Function Managers() As List(Of Integer)
        Dim found As New List(Of Integer)
        For Each process As String In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Integer.TryParse(Path.GetFileName(process), id) Then
                Try
                    If File.ReadAllText(Path.Combine(process, "cmdline")).Contains(Path.Combine(Folder, "SSWIServerManager.exe")) Then found.Add(id)
                Catch ex As IOException
                End Try
            End If
        Next
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        WaitFor(Function() Managers().Count > 0)
        For Each id As Integer In Managers()
            Process.GetProcessById(id).Kill()
        Next
        Directory.Delete(Folder, True)
    End Sub
End Class
