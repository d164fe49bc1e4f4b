''' <summary>The server manager's jobs, each as a user does it in the window.</summary>
Public Class ServerManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Tests the manager window by driving frmMain's controls in the runner's own folder. xUnit
    ''' makes a new instance per test, so each test gets a fresh InstallFolder: no SSWIConfig.xml
    ''' and a web.config with identity svc/pw. All window work runs inside OnUiThread, where
    ''' Dialogs.Answer answers modal boxes in the order they open and returns their captions. After
    ''' each step the tests reread SSWIConfig.xml or web.config to check what the window wrote.
    ''' </summary>
    Private ReadOnly install As New InstallFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose also goes through the window thread, because the forms it disposes were made
        ' there.
        OnUiThread(AddressOf install.Dispose)
    End Sub

    Private Shared Function Listed(ByVal list As ListBox) As String()
        ' Items are turned into their text with CStr, so the assertions compare what the list
        ' shows.
        Return list.Items.Cast(Of Object)().Select(Function(item) CStr(item)).ToArray()
    End Function

    <Fact>
    Public Sub TheMainWindowShowsTheLicence()
        OnUiThread(
            Sub()
                Dim main As frmMain = install.OpenMain()
                ' With no configuration, opening the window must create SSWIConfig.xml yet keep
                ' users and databases disabled and show the add-pack link.
                Assert.True(File.Exists(install.ConfigFile))
                Assert.False(main.btnAddUser.Enabled Or main.btnAddDB.Enabled Or main.lstUsers.Enabled Or main.lstVSSDBs.Enabled)
                Assert.True(main.lblAddPack.Visible)
                main.Dispose()

                install.WriteEvaluation()
                Dim config As SSWIConfig = install.Config()
                config._users.Add(New SSWIUser("ann"))
                config._repositories.Add(New SSWIRepository("/db/srcsafe.ini", "Main"))
                ' The user and the database are saved before the window opens, so the lists must
                ' be filled from the file.
                config.Save(install.ConfigFile)
                main = install.OpenMain()
                ' The expiry is shown as today plus fifteen days in the current culture's short
                ' date, and the user count as 15.
                Assert.Equal(New String() {"EVALUATION", Today.AddDays(15).ToShortDateString(), "15"}, New String() {main.txtLicType.Text, main.txtLicExp.Text, main.txtLicNum.Text})
                Assert.Equal(New String() {"ann"}, Listed(main.lstUsers))
                ' A database is listed as its name, " - ", then its path.
                Assert.Equal(New String() {"Main - /db/srcsafe.ini"}, Listed(main.lstVSSDBs))
                Assert.True(main.btnAddUser.Enabled And main.btnAddDB.Enabled)
                main.Dispose()

                Dim yesterday As Date = Today.AddDays(-1)
                ' An expiry of yesterday, in the same day/month/year form, must mark the licence
                ' expired and disable both add buttons.
                config.setLicenseExpires(yesterday.Day & "/" & yesterday.Month & "/" & yesterday.Year & " 00:00:00")
                config.Save(install.ConfigFile)
                main = install.OpenMain()
                Assert.Equal("EVALUATION - EXPIRED", main.txtLicType.Text)
                Assert.False(main.btnAddUser.Enabled Or main.btnAddDB.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ALicenceKeyIsRefused()
        OnUiThread(
            Sub()
                install.WriteEvaluation()
                Dim main As frmMain = install.OpenMain()
                ' lblAddPack_Click is a private handler, so Raise calls it directly. The first
                ' box, frmGetLicense, gets a five-line key; the second, "Error...", is answered
                ' with OK. decryptString returns "" for every text, so the key is refused and the
                ' type stays EVAL.
                Dim captions As List(Of String) = Dialogs.Answer(Sub() Dialogs.Raise(main, "lblAddPack_Click"),
                    Sub(dialog)
                        CType(dialog, frmGetLicense).txtKey.Text = String.Join(vbCrLf, "Ann", "ann@example.com", "1/1/2099", "99", "RETAIL")
                        CType(dialog, frmGetLicense).btnOK.PerformClick()
                    End Sub, Press("OK"))
                Assert.Equal(New String() {"Add License Key", "Error..."}, captions)
                Assert.Equal("EVAL", install.Config().getLicenseType())
            End Sub)
    End Sub

    <Fact>
    Public Sub UsersAreAddedWithinTheLicenceAndRemoved()
        OnUiThread(
            Sub()
                install.WriteEvaluation()
                Dim main As frmMain = install.OpenMain()
                Dim captions As List(Of String) = Dialogs.Answer(Sub() main.btnAddUser.PerformClick(),
                    Sub(dialog)
                        Dim add As frmAddUser = CType(dialog, frmAddUser)
                        ' This first OK with an empty name raises "Error..." inside this reply.
                        ' The next answer closes it while the dialog stays open, and the reply
                        ' then goes on with bob.
                        add.btnOK.PerformClick()
                        add.txtUserName.Text = "bob"
                        add.btnOK.PerformClick()
                    End Sub, Press("OK"))
                Assert.Equal(New String() {"Add User", "Error..."}, captions)
                ' The added user must already be in the saved file, not only in the list.
                Assert.Equal(New String() {"bob"}, install.Config()._users.Select(Function(user) user._name))
                Assert.Equal(New String() {"bob"}, Listed(main.lstUsers))

                Dim config As SSWIConfig = install.Config()
                ' The licence is cut to one user while bob is already there, so the next add must
                ' stop at "License Exception..." without opening the add dialog.
                config.setLicenseUsers("1")
                config.Save(install.ConfigFile)
                main.Dispose()
                main = install.OpenMain()
                Assert.Equal(New String() {"License Exception..."}, Dialogs.Answer(Sub() main.btnAddUser.PerformClick(), Press("OK")))
                main.lstUsers.SelectedItem = "bob"
                main.btnRemoveUser.PerformClick()
                ' Removal must be saved at once: the file is reread here with the window still
                ' open.
                Assert.Empty(install.Config()._users)
            End Sub)
    End Sub

    <Fact>
    Public Sub DatabasesAreAddedOnceAndRemoved()
        OnUiThread(
            Sub()
                install.WriteEvaluation()
                Dim main As frmMain = install.OpenMain()
                Dim fill As Action(Of Form) = Sub(dialog)
                                                  Dim add As frmAddDb = CType(dialog, frmAddDb)
                                                  add.txtDbName.Text = "Main"
                                                  add.txtDbDir.Text = "/db/srcsafe.ini"
                                                  add.btnOK.PerformClick()
                                              End Sub
                Dim captions As List(Of String) = Dialogs.Answer(Sub() main.btnAddDB.PerformClick(),
                    Sub(dialog)
                        ' This OK on empty fields must raise "Error..." and keep the dialog open
                        ' for fill.
                        CType(dialog, frmAddDb).btnOK.PerformClick()
                        fill(dialog)
                    End Sub, Press("OK"))
                Assert.Equal(New String() {"Add Database", "Error..."}, captions)
                Assert.Equal(New String() {"Main - /db/srcsafe.ini"}, Listed(main.lstVSSDBs))
                ' Adding the same name and path again: fill answers the dialog, and the duplicate
                ' is refused with "Error...", leaving a single database.
                Assert.Equal(New String() {"Add Database", "Error..."}, Dialogs.Answer(Sub() main.btnAddDB.PerformClick(), fill, Press("OK")))
                Assert.Single(install.Config()._repositories)
                main.lstVSSDBs.SelectedItem = "Main - /db/srcsafe.ini"
                main.btnRemoveDb.PerformClick()
                Assert.Empty(install.Config()._repositories)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheServerIdentityIsShownAndWrittenBack()
        OnUiThread(
            Sub()
                Dim main As frmMain = install.OpenMain()
                ' The boxes are filled from the identity element of Web/web.config.
                Assert.Equal(New String() {"svc", "pw"}, New String() {main.txtAuthUserName.Text, main.txtAuthPassword.Text})
                main.txtAuthUserName.Text = "web"
                main.txtAuthPassword.Text = "secret"
                Dialogs.Raise(main, "lblUpdateAuth_Click")
                Assert.Equal(New String() {"web", "secret"}, New String() {install.Identity("userName"), install.Identity("password")})
                main.Dispose()

                ' This web.config has no identity element: the box must start empty, and updating
                ' must create the element so the username can be read back.
                File.WriteAllText(install.WebConfig, "<?xml version=""1.0""?><configuration><system.web /></configuration>")
                main = install.OpenMain()
                Assert.Equal("", main.txtAuthUserName.Text)
                main.txtAuthUserName.Text = "web"
                Dialogs.Raise(main, "lblUpdateAuth_Click")
                Assert.Equal("web", install.Identity("userName"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosingSavesAndOpensEachDatabaseFolderToEveryone()
        OnUiThread(
            Sub()
                Dim database As String = Path.Combine(Path.GetTempPath(), "sswidb-" & Guid.NewGuid().ToString())
                Directory.CreateDirectory(Path.Combine(database, "data"))
                ' srcsafe.ini marks the database. Its folder and the data folder beside it are the
                ' ones whose rights are checked.
                File.WriteAllText(Path.Combine(database, "srcsafe.ini"), "")
                install.WriteEvaluation()
                Dim config As SSWIConfig = install.Config()
                config._repositories.Add(New SSWIRepository(Path.Combine(database, "srcsafe.ini"), "Main"))
                config.Save(install.ConfigFile)
                Try
                    Dim main As frmMain = install.OpenMain()
                    main.txtAuthUserName.Text = "changed"
                    ' Button1 closes the window. The "Save Changes..." box answered Yes must write
                    ' the changed identity and keep the configuration.
                    Assert.Equal(New String() {"Save Changes..."}, Dialogs.Answer(Sub() main.Button1.PerformClick(), Press("Yes")))
                    Assert.Equal("changed", install.Identity("userName"))
                    Assert.Single(install.Config()._repositories)
                    Dim everyone As Mono.Unix.FileAccessPermissions = Mono.Unix.FileAccessPermissions.AllPermissions
                    ' The data folder's rights are polled for up to five seconds before the
                    ' assertions.
                    For wait As Integer = 1 To 50
                        If (New Mono.Unix.UnixDirectoryInfo(Path.Combine(database, "data")).FileAccessPermissions And everyone) = everyone Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                    Assert.Equal(everyone, New Mono.Unix.UnixDirectoryInfo(database).FileAccessPermissions And everyone)
                    Assert.Equal(everyone, New Mono.Unix.UnixDirectoryInfo(Path.Combine(database, "data")).FileAccessPermissions And everyone)
                    ' Nothing named after the database may be created in the working folder.
                    Assert.False(Directory.Exists("Main"))
                Finally
                    Directory.Delete(database, True)
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub UserDetailsNeedBothBoxes()
        OnUiThread(
            Sub()
                Dim details As New frmUserDetails()
                ' The dialog is shown directly. The first OK, with only a name, must raise
                ' "Error..."; the second, with both boxes filled, closes it, and the fields are
                ' read afterwards.
                Dim captions As List(Of String) = Dialogs.Answer(Sub() details.ShowDialog(),
                    Sub(dialog)
                        details.txtName.Text = "ann"
                        details.btnOK.PerformClick()
                        details.txtEmail.Text = "ann@example.com"
                        details.btnOK.PerformClick()
                    End Sub, Press("OK"))
                Assert.Equal(New String() {"Your Details", "Error..."}, captions)
                Assert.Equal(New String() {"ann", "ann@example.com"}, New String() {details.mUserName, details.mEmail})
            End Sub)
    End Sub

End Class
