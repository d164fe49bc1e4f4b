Imports System.Reflection

''' <summary>
''' The folder the tests run from stands for the install folder: the manager keeps SSWIConfig.xml
''' beside its exe (here the runner) and reads Web/web.config there. A test starts with no
''' configuration and a web.config whose identity is svc/pw.
''' </summary>
Public Class InstallFolder
    Implements IDisposable

    Public ReadOnly Folder As String = Path.GetDirectoryName(Application.ExecutablePath)
    Public ReadOnly ConfigFile As String = Path.Combine(Folder, "SSWIConfig.xml")
    Public ReadOnly WebConfig As String = Path.Combine(Path.Combine(Folder, "Web"), "web.config")

    Public Sub New()
        File.Delete(ConfigFile)
        Directory.CreateDirectory(Path.GetDirectoryName(WebConfig))
        File.WriteAllText(WebConfig, "<?xml version=""1.0""?><configuration><system.web><identity impersonate=""false"" userName=""svc"" password=""pw"" /></system.web></configuration>")
    End Sub

    ''' <summary>The evaluation SSWIConfig.xml, written by the installer's own createTrialLicense (in place of any there).</summary>
    Public Sub WriteEvaluation()
        File.Delete(ConfigFile)
        Dim installer As New SSWIInstaller()
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        installer.GetType().GetField("workingFolder", flags).SetValue(installer, New DirectoryInfo(Path.GetDirectoryName(WebConfig)))
        installer.GetType().GetMethod("createTrialLicense", flags).Invoke(installer, Nothing)
    End Sub

    Public Function Config() As SSWIConfig
        Return SSWIConfig.Load(ConfigFile)
    End Function

    ''' <summary>The main window, shown as the program shows it.</summary>
    Public Function OpenMain() As frmMain
        Dim main As New frmMain()
        main.Show()
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>The identity's attribute in Web/web.config.</summary>
    Public Function Identity(ByVal attribute As String) As String
        Dim web As New Xml.XmlDocument()
        web.Load(WebConfig)
        Return web.SelectSingleNode("/configuration/system.web/identity").Attributes(attribute).Value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            open.Dispose()
        Next
        File.Delete(ConfigFile)
    End Sub
End Class
