' Installs the SSWI web application into IIS. Install picks a web site, finds or creates an SSWI
' virtual directory under that site's root, points it at the Web folder beside the installed
' assembly and makes it an application. It then maps that directory to a fixed ASP.NET version
' with aspnet_regiis, creates two temp folders, writes a trial configuration when none exists, and
' starts the installed assembly. Each IIS lookup walks the W3SVC children afresh and keeps only
' entries whose schema class is IIsWebServer.
Imports System.IO
Imports System.Xml
Imports System.Configuration.Install
Imports System.Collections
Imports System.ComponentModel
Imports System.DirectoryServices
Imports Microsoft.Win32.Security
Imports SSWI2.Config
<RunInstaller(True)> _
Public Class SSWIInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Install sets this to the Web subfolder of the assembly's directory before anything else
    ''' runs. Every helper that builds a path reads it, so none of them may be called before that
    ''' assignment.
    ''' </summary>
    Private workingFolder As DirectoryInfo

    Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub


    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        Try
            MyBase.Install(stateSaver)
            ' Context.Parameters("assemblypath") is the path of the assembly being installed, and
            ' only its directory is kept.
            Me.workingFolder = New FileInfo(Context.Parameters("assemblypath")).Directory()
            Me.workingFolder = New DirectoryInfo(Me.workingFolder.FullName & "\Web\")

            Dim SiteID As String
            ' With no web site, Install calls Rollback and then returns normally instead of
            ' throwing. With several sites the user chooses one, and with exactly one site that
            ' site is taken by position.
            If Me.getWebCount() = 0 Then
                MsgBox("Unable to detect a running Web Site." & vbCrLf & _
                        "Please ensure IIS is running and a Web Site is started.", MsgBoxStyle.Critical, "Error...")
                Me.Rollback(stateSaver)
                Return
            ElseIf Me.getWebCount() > 1 Then
                Dim frmSite As New frmSelectSite
                If frmSite.ShowDialog() = DialogResult.OK Then
                    SiteID = frmSite.SelectedSite
                Else
                    Me.Rollback(stateSaver)
                    Return
                End If
            Else
                ' getWebID counts from 1, so index 1 is the first IIsWebServer entry, and its name
                ' is later passed through CInt as the site number.
                SiteID = Me.getWebID(1)
            End If

            Dim MainVD As System.DirectoryServices.DirectoryEntry
            ' An existing SSWI directory is reused, so reinstalling keeps a single entry. If
            ' createVD finds no site with this name it returns Nothing, the property assignments
            ' below then throw, and the Catch rolls back.
            If Me.doesVDExist(SiteID) Then
                'GetVD
                MainVD = Me.getVD(SiteID)
            Else
                MainVD = Me.createVD(SiteID)
            End If

            ' These properties are rewritten and committed even for an existing directory, so an
            ' old path or old settings are replaced before AppCreate runs.
            MainVD.Properties("Path")(0) = Me.workingFolder.FullName
            MainVD.Properties("AuthAnonymous")(0) = True
            MainVD.Properties("AccessFlags")(0) = 513
            MainVD.Properties("ContentIndexed")(0) = 0
            MainVD.Properties("FrontPageWeb")(0) = 1
            MainVD.Properties("DefaultDoc")(0) = "Default.aspx"
            MainVD.CommitChanges()
            MainVD.Invoke("AppCreate", True)

            ' The fixed name SSWI matches the virtual directory name used by the lookups and by
            ' createVD.
            Me.setDotNetVersion(CInt(SiteID), "SSWI")


            Me.setTempDirPermissions("TempFiles")
            Me.setTempDirPermissions("Temp")


            Me.createTrialLicense()

            ' Starts the installed assembly itself once every step above has succeeded.
            Process.Start(Context.Parameters("assemblypath"))


        Catch ex As Exception
            ' Any failure in the steps above shows the full exception, rolls back and fails the
            ' install.
            MsgBox(ex.ToString())
            Me.Rollback(stateSaver)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For site 1 this runs "aspnet_regiis -sn W3SVC/1/root/SSWI" and waits for it, reading its
    ''' output; the tool's result does not reach Install.
    ''' </summary>
    Private Sub setDotNetVersion(ByVal webSiteNum As Integer, ByVal VDirName As String)
        Dim cmd As String
        Dim param As String
        Dim ver As String = "v1.1.4322"
        Dim RegPath As String = System.Environment.GetEnvironmentVariable("windir")
        cmd = RegPath & "\Microsoft.NET\Framework\" & ver & "\aspnet_regiis "

        param = " -sn W3SVC/" & webSiteNum & "/root/" & VDirName

        Dim cmdProc As New Process
        cmdProc.StartInfo.FileName = cmd
        cmdProc.StartInfo.Arguments = param
        cmdProc.StartInfo.UseShellExecute = False
        cmdProc.StartInfo.CreateNoWindow = True
        cmdProc.StartInfo.RedirectStandardOutput = True
        cmdProc.Start()
        ' Reading all output before WaitForExit keeps the tool from blocking on a full redirected
        ' pipe. The text itself is discarded.
        cmdProc.StandardOutput.ReadToEnd()
        cmdProc.WaitForExit()
        cmdProc.Dispose()
    End Sub

    Private Sub createTrialLicense()
        ' An existing SSWIConfig.xml under the parent of workingFolder is left untouched and only
        ' a message is shown. Otherwise an evaluation configuration is built and saved at that
        ' path.
        Dim myFile As New FileInfo(Me.workingFolder.Parent.FullName & "\SSWIConfig.xml")
        If myFile.Exists() Then
            MsgBox("Your previous settings have been saved with the exception of the Server Identity, Please add the username as password again when the server manager opens.", MsgBoxStyle.Information, "SSWI Installer")
        Else
            Dim config As SSWIConfig
            Dim LicInfo(5) As String
            config = New SSWIConfig
            config.setLicensedTo("EVAL")
            config.setLicenseEmail("EVAL")
            config.setLicenseType("EVAL")
            ' The expiry is 15 days from today, written as day/month/year with no zero padding and
            ' a midnight time. For example, the 5th of July gives "5/7/" followed by the year and
            ' " 00:00:00".
            config.setLicenseExpires(CStr(Today.AddDays(15).Day) & "/" & CStr(Today.AddDays(15).Month) & "/" & CStr(Today.AddDays(15).Year) & " 00:00:00")
            config.setLicenseUsers(15)
            Try
            Catch ex As Exception
                Directory.CreateDirectory(Me.workingFolder.FullName)
            End Try

            config.Save(Me.workingFolder.Parent.FullName & "\SSWIConfig.xml")
        End If
    End Sub

    ''' <summary>
    ''' Creates the folder under the parent of workingFolder and passes its path with EVERYONE to
    ''' setPerm.CreateDir. Any exception is swallowed, so a failure here does not stop the install.
    ''' </summary>
    Private Sub setTempDirPermissions(ByVal dir As String)
        Try
            Directory.CreateDirectory(Me.workingFolder.Parent.FullName & "\" & dir)
            Dim p As New setPerm
            p.CreateDir(Me.workingFolder.Parent.FullName & "\" & dir, "EVERYONE")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The function's own name serves as the counter, starting at 0, and non-site children of W3SVC
    ''' are skipped.
    ''' </summary>
    Private Function getWebCount() As Int32
        Dim entIIS As New DirectoryEntry("IIS://localhost/W3SVC")
        For Each entWeb As DirectoryEntry In entIIS.Children
            If entWeb.SchemaClassName = "IIsWebServer" Then
                getWebCount += 1
            End If
        Next
        Return getWebCount
    End Function

    Private Function getWebID(ByVal index As Int32) As String
        Dim entIIS As New DirectoryEntry("IIS://localhost/W3SVC")
        Dim count As Int32 = 0
        Dim entWeb As DirectoryEntry
        For Each entWeb In entIIS.Children
            If entWeb.SchemaClassName = "IIsWebServer" Then
                count += 1
                ' The index is 1-based, and Nothing is returned when fewer sites exist than index.
                If count = index Then
                    Return entWeb.Name
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Function doesVDExist(ByVal siteID As String) As Boolean
        Dim entIIS As New DirectoryEntry("IIS://localhost/W3SVC")
        Dim entWeb As DirectoryEntry
        Dim entVirDir As DirectoryEntry
        For Each entWeb In entIIS.Children
            If entWeb.SchemaClassName = "IIsWebServer" AndAlso siteID = entWeb.Name Then
                For Each entVirDir In entWeb.Children.Find("Root", "IIsWebVirtualDir").Children
                    ' Names are compared in upper case, so any casing of SSWI matches.
                    If entVirDir.Name.ToUpper() = "SSWI" Then
                        Return True
                    End If
                Next
            End If
        Next
        Return False
    End Function

    Private Function getVD(ByVal siteID As String) As DirectoryEntry
        Dim entIIS As New DirectoryEntry("IIS://localhost/W3SVC")
        Dim entWeb As DirectoryEntry
        Dim entVirDir As DirectoryEntry
        For Each entWeb In entIIS.Children
            If entWeb.SchemaClassName = "IIsWebServer" AndAlso siteID = entWeb.Name Then
                For Each entVirDir In entWeb.Children.Find("Root", "IIsWebVirtualDir").Children
                    If entVirDir.Name.ToUpper() = "SSWI" Then
                        Return entVirDir
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function


    Private Function createVD(ByVal SiteID As String) As DirectoryEntry

        Dim entIIS As New DirectoryEntry("IIS://localhost/W3SVC")
        Dim entWeb, entVD As DirectoryEntry
        For Each entWeb In entIIS.Children
            If entWeb.SchemaClassName = "IIsWebServer" AndAlso SiteID = entWeb.Name Then
                ' The directory is added under the site's Root directory and committed before
                ' AppCreate, then committed again. Nothing is returned when no site has the given
                ' name.
                entVD = entWeb.Children.Find("Root", "IIsWebVirtualDir").Children.Add("SSWI", "IIsWebVirtualDir")
                entVD.Properties("Path")(0) = Me.workingFolder.FullName
                entVD.Properties("AccessFlags")(0) = 513
                entVD.Properties("FrontPageWeb")(0) = 1
                entVD.CommitChanges()
                entVD.Invoke("AppCreate", True)
                entVD.CommitChanges()
                Return entVD
            End If
        Next
        Return Nothing
    End Function

    Private Sub deleteDir(ByVal path As String)
        ' Only read-only files are cleared and deleted here, each inside its own Try. The
        ' remaining files and subfolders go with the recursive Directory.Delete at the end, whose
        ' errors are not caught.
        For Each fi As FileInfo In New DirectoryInfo(path).GetFiles()
            Try
                If (fi.Attributes And FileAttributes.ReadOnly) <> 0 Then
                    ' The check above ensures ReadOnly is set, so subtracting it clears just that
                    ' flag.
                    fi.Attributes -= FileAttributes.ReadOnly
                    fi.Delete()
                End If
            Catch ex As Exception

            End Try
        Next
        For Each di As DirectoryInfo In New DirectoryInfo(path).GetDirectories()
            Try
                Me.deleteDir(di.FullName)
            Catch ex As Exception

            End Try
        Next
        Directory.Delete(path, True)
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)

    End Sub


End Class
