Imports Mono.Unix

''' <summary>The installer's jobs, on the stand-ins for IIS and aspnet_regiis.</summary>
Public Class InstallerTests

    Private Shared Function Everyone(ByVal folder As String) As Boolean
        Return (New UnixDirectoryInfo(folder).FileAccessPermissions And FileAccessPermissions.AllPermissions) = FileAccessPermissions.AllPermissions
    End Function

    <Fact>
    Public Sub InstallOnOneSite()
        Using install As New Installation()
            OnUiThread(Sub() Assert.Empty(install.Install()))
            Dim folder As DirectoryServices.DirectoryEntry = install.VirtualFolder("1")
            Assert.Equal(Path.Combine(install.Folder, "Web") & "/", CStr(folder.Properties("Path").Value))
            Assert.Equal(New String() {"True", "513", "Default.aspx", "/LM/W3SVC/1/Root/SSWI"},
                         New String() {"AuthAnonymous", "AccessFlags", "DefaultDoc", "AppRoot"}.Select(Function(name) CStr(folder.Properties(name).Value)))
            ' aspnet_regiis runs as a separate process, so the test polls up to five seconds for
            ' its log before reading it.
            Assert.True(Installation.WaitFor(Function() File.Exists(install.RegIisLog)))
            Assert.Equal("-sn W3SVC/1/root/SSWI", File.ReadAllText(install.RegIisLog).Trim())
            Assert.True(Everyone(Path.Combine(install.Folder, "TempFiles")) And Everyone(Path.Combine(install.Folder, "Temp")))
            Dim expiry As Date = Today.AddDays(15)
            Dim config As SSWIConfig = install.Config()
            ' The trial licence expires fifteen days after today at midnight. The date is written
            ' day/month/year without leading zeros, which is why it is built from the parts rather
            ' than formatted.
            Assert.Equal(New String() {"EVAL", "EVAL", expiry.Day & "/" & expiry.Month & "/" & expiry.Year & " 00:00:00", "15"},
                         New String() {config.getLicenedTo(), config.getLicenseType(), config.getLicenseExpries(), config.getLicenseUsers()})
            ' The installer starts the manager, and exactly one process must be running this
            ' install's exe.
            Assert.True(Installation.WaitFor(Function() install.Managers().Count = 1))
        End Using
    End Sub

    <Fact>
    Public Sub InstallingAgainReusesTheFolderAndKeepsTheConfiguration()
        Using install As New Installation()
            OnUiThread(Sub() install.Install())
            Dim config As SSWIConfig = install.Config()
            config._users.Add(New SSWIUser("ann"))
            config.Save(Path.Combine(install.Folder, "SSWIConfig.xml"))
            ' A second install meets exactly one box, captioned "SSWI Installer", answered with
            ' OK. The user added in between must survive it.
            OnUiThread(Sub() Assert.Equal(New String() {"SSWI Installer"}, install.Install(Press("OK"))))
            Assert.Equal(New String() {"ann"}, install.Config()._users.Select(Function(user) user._name))
            ' Root still has a single child, so the SSWI folder was reused rather than added
            ' twice.
            Assert.Single(New DirectoryServices.DirectoryEntry("IIS://localhost/W3SVC/1/Root").Children)
        End Using
    End Sub

    <Fact>
    Public Sub WithTwoSitesTheChosenOneGetsTheFolder()
        Using install As New Installation(New String() {"1", "Default Web Site", "2", "Intranet"})
            Dim listed As String() = Nothing
            OnUiThread(Sub() install.Install(
                Sub(dialog)
                    Dim sites As frmSelectSite = CType(dialog, frmSelectSite)
                    listed = sites.cboSites.Items.Cast(Of SiteDesc)().Select(Function(site) site.SiteName).ToArray()
                    ' Index 1 follows the listed order, so it chooses Intranet, site 2.
                    sites.cboSites.SelectedIndex = 1
                    sites.btnNext.PerformClick()
                End Sub))
            Assert.Equal(New String() {"Default Web Site", "Intranet"}, listed)
            Assert.Null(install.VirtualFolder("1"))
            Assert.NotNull(install.VirtualFolder("2"))
            Assert.True(Installation.WaitFor(Function() File.Exists(install.RegIisLog)))
            Assert.Equal("-sn W3SVC/2/root/SSWI", File.ReadAllText(install.RegIisLog).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub WithNoSiteOrNoneChosenTheInstallerSaysSoOnceAndInstallsNothing()
        ' An empty array writes a W3SVC with no web servers: one "Error..." box, then no
        ' configuration and no manager.
        Using install As New Installation(New String() {})
            OnUiThread(Sub() Assert.Equal(New String() {"Error..."}, install.Install(Press("OK"))))
            Assert.False(File.Exists(Path.Combine(install.Folder, "SSWIConfig.xml")))
            Assert.Empty(install.Managers())
        End Using
        Using install As New Installation(New String() {"1", "Default Web Site", "2", "Intranet"})
            ' Cancel in the site chooser must end the install with no further message and no
            ' folder on either site.
            OnUiThread(Sub() Assert.Equal(New String() {"Select a Web Site."}, install.Install(Press("Cancel"))))
            Assert.Null(install.VirtualFolder("1"))
            Assert.Null(install.VirtualFolder("2"))
            Assert.False(File.Exists(Path.Combine(install.Folder, "SSWIConfig.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub AFailedStepIsShownRolledBackAndFailsTheInstall()
        Using install As New Installation(New String() {"web", "Default Web Site"})
            ' A site id that is not a number makes the install throw InvalidCastException.
            ' OnUiThread rethrows it here, and the install must leave neither a configuration nor
            ' a running manager.
            OnUiThread(Sub() Assert.Throws(Of InvalidCastException)(Sub() install.Install(Press("OK"))))
            Assert.False(File.Exists(Path.Combine(install.Folder, "SSWIConfig.xml")))
            Assert.Empty(install.Managers())
        End Using
    End Sub

End Class
