' Manages a server's license details, its user list, its repository list and the identity
' credentials stored in the web.config under Web next to the executable. On load, formatDialog
' makes sure SSWIConfig.xml exists beside the executable and reloads it. It then turns the
' license-dependent controls on or off and fills the license fields, users and repositories, while
' getAuthDetails reads the identity attributes. Most edits follow the same order: change config,
' save, reload, then call formatDialog so the lists are rebuilt from the saved file. Closing
' through Button1 may first write pending identity changes, then starts the repository permission
' work on a background thread and saves the config.
Imports System.IO

Imports SSWI2.Config
Imports Microsoft.Win32.Security

Public Class frmMain

    ''' <summary>
    ''' One shared instance, so every frmMain reuses the same wait form rather than creating its
    ''' own.
    ''' </summary>
    Public Shared frmWait As New frmContactingCW()

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the settings read from SSWIConfig.xml; loadConfig replaces the whole object, so any
    ''' reference taken before a reload points at the old copy.
    ''' </summary>
    Private config As New SSWIConfig

    ''' <summary>
    ''' A key is stored only after checkKey accepts it; a cancelled dialog or an invalid key leaves
    ''' the config unchanged.
    ''' </summary>
    Private Sub lblUserReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim getEval As New frmGetEvalLicense

        If getEval.ShowDialog = DialogResult.OK Then
            If checkKey(getEval.Key) = True Then

                AddKeyData(getEval.Key)

            Else
                MsgBox("The key you entered was invlaid, Please try again.", MsgBoxStyle.Information, "Error...")
            End If
        End If
    End Sub

    Private Sub showWaitDialog()
        ' ShowDialog blocks until the wait form is closed elsewhere, so DoEvents runs only after
        ' that.
        frmWait.Close()
        frmWait.Visible = False
        frmWait.ShowDialog(Me)
        Application.DoEvents()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        formatDialog()
        getAuthDetails()
    End Sub

    Private Sub formatDialog()
        ' On first run no file exists, so the current in-memory config is written first and the
        ' Load that follows has a file to read.
        Dim newFile As FileInfo = New FileInfo(New FileInfo(Application.ExecutablePath).Directory.FullName & "\SSWIConfig.xml")
        If newFile.Exists = False Then saveConfig()
        loadConfig()
        ' An empty licensee means no key has been applied, so every license-dependent control is
        ' disabled and the name and email boxes are left as they are.
        If config.getLicenedTo.Equals("") Then
            txtLicExp.Enabled = False
            txtLicNum.Enabled = False
            txtLicType.Enabled = False
            btnAddDB.Enabled = False
            btnAddUser.Enabled = False
            btnRemoveDb.Enabled = False
            btnRemoveUser.Enabled = False
            lstUsers.Enabled = False
            lstVSSDBs.Enabled = False
        Else
            txtName.Text = config.getLicenedTo
            txtEmail.Text = config.getLicenseEmail
            txtLicExp.Enabled = True
            txtLicNum.Enabled = True
            txtLicType.Enabled = True
            btnAddDB.Enabled = True
            btnAddUser.Enabled = True
            btnRemoveDb.Enabled = True
            btnRemoveUser.Enabled = True
            lstUsers.Enabled = True
            lstVSSDBs.Enabled = True
            ' formatDialog runs again after every change, so both lists are cleared before
            ' refilling; otherwise entries would be duplicated.
            lstVSSDBs.Items.Clear()
            lstUsers.Items.Clear()
            If txtName.Text = "Eval" Then
                lblAddPack.Visible = False
            Else
                lblAddPack.Visible = True
            End If
            ' ComputeLicenseDetails must run before AddUsers, because AddUsers reads the user
            ' limit from the txtLicNum text it sets.
            ComputeLicenseDetails()
            AddUsers()
            AddDbs()
        End If
    End Sub

    Private Sub AddUsers()
        Dim users As Integer
        ' Shows at most the licensed number of users. With txtLicNum "3" and five users, the first
        ' three are listed and the loop exits. Any text that is neither numeric nor "UNLIMITED"
        ' shows no users.
        If IsNumeric(txtLicNum.Text) Or txtLicNum.Text = "UNLIMITED" Then
            For Each user As SSWIUser In config._users
                If txtLicNum.Text = "UNLIMITED" Then
                    lstUsers.Items.Add(user._name)
                Else
                    If users < txtLicNum.Text Then
                        lstUsers.Items.Add(user._name)
                        users += 1
                    Else
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub AddDbs()
        ' Each entry is displayed as "name - path"; btnAddDB_Click and btnRemoveDb_Click match on
        ' this exact string, so all three must stay in step.
        For Each repos As SSWIRepository In config._repositories
            lstVSSDBs.Items.Add(repos._name & " - " & repos._path)
        Next
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Unsaved identity edits are offered for saving before closing; answering No discards
        ' them.
        If blnAuthDataChanged = True Then
            If MsgBox("Do you want to save the changes you have made to the server Identity?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Save Changes...") = MsgBoxResult.Yes Then
                lblUpdateAuth_Click(Me, EventArgs.Empty)
            End If
        End If
        ' The permission work runs on its own thread and reads config._repositories, while the
        ' config is saved and the form closes at the same time.
        Dim thread As New Threading.Thread(AddressOf setDirPerms)
        thread.Start()
        saveConfig()
        Me.Close()
    End Sub

    Private Sub setDirPerms()
        ' For each repository it takes the folder that holds the repository path (for example
        ' C:\VSS\srcsafe.ini gives C:\VSS), calls CreateDir for "EVERYONE" and then walks the
        ' subfolders. A failure on one repository is swallowed, so the others are still processed.
        For Each repos As SSWIRepository In config._repositories
            Dim pSec As New setPerm
            Try
                pSec.CreateDir(New FileInfo(repos._path).DirectoryName, "EVERYONE")
                setChildPermissions(New FileInfo(repos._path).DirectoryName, "EVERYONE")
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Depth-first walk: each subfolder gets CreateDir and is then recursed into. The two separate
    ''' Try blocks let a failure on a folder still allow its children to be processed, and the
    ''' reverse. A folder with no subfolders does nothing. An error listing the top folder reaches
    ''' the caller.
    ''' </summary>
    Private Sub setChildPermissions(ByVal dir As String, ByVal user As String)
        If New DirectoryInfo(dir).GetDirectories.Length > 0 Then
            For Each item As DirectoryInfo In New DirectoryInfo(dir).GetDirectories
                Dim pSec As New setPerm
                Try
                    pSec.CreateDir(item.FullName, user)
                Catch ex As Exception

                End Try
                Try

                    setChildPermissions(item.FullName, user)
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    Private Sub PrepareDsForSaving()

    End Sub

    Private Sub PrepareDsForReading()
    End Sub

    Private Sub saveConfig()
        config.Save(New FileInfo(Application.ExecutablePath).Directory.FullName & "\SSWIConfig.xml")
    End Sub

    ''' <summary>
    ''' Replaces config with a new object read from the same path that saveConfig writes.
    ''' </summary>
    Private Sub loadConfig()
        config = SSWIConfig.Load(New FileInfo(Application.ExecutablePath).Directory.FullName & "\SSWIConfig.xml")
    End Sub

    ''' <summary>
    ''' RETAIL never expires and takes its user count from the config. SUBS always shows UNLIMITED
    ''' users. EVAL shows its expiry and user count. Any other type leaves the fields untouched.
    ''' Expired SUBS or EVAL licenses disable adding users and repositories; this must run after
    ''' formatDialog has enabled those buttons. Expiry strings are parsed as en-GB, so the day comes
    ''' before the month.
    ''' </summary>
    Private Sub ComputeLicenseDetails()
        If config.getLicenseType.Equals("RETAIL") Or config.getLicenseType.Equals("SUBS") Then
            If config.getLicenseType.Equals("SUBS") Then
                ' parseDate uses NoCurrentDateDefault, so a value holding only a time gets 1
                ' January of year 1 rather than today and counts as expired.
                If parseDate(config.getLicenseExpries) < Today Then
                    txtLicType.Text = "Enterprise Subscription - EXPIRED"
                    txtLicType.ForeColor = Color.Red
                    btnAddDB.Enabled = False
                    btnAddUser.Enabled = False
                Else
                    txtLicType.Text = "Enterprise Subscription"
                    txtLicType.ForeColor = Color.Black
                End If
                txtLicExp.Text = DateTime.Parse(config.getLicenseExpries, New System.Globalization.CultureInfo("en-GB", False)).ToShortDateString
                txtLicNum.Text = "UNLIMITED"
            Else
                txtLicType.Text = "Registered License(s)"
                txtLicType.ForeColor = Color.Black
                txtLicExp.Text = "Never"
                txtLicNum.Text = config.getLicenseUsers
            End If
        ElseIf config.getLicenseType.Equals("EVAL") Then
            If DateTime.Parse(config.getLicenseExpries, New System.Globalization.CultureInfo("en-GB", False)) < Today Then
                txtLicType.Text = "EVALUATION - EXPIRED"
                txtLicType.ForeColor = Color.Red
                txtLicExp.Text = DateTime.Parse(config.getLicenseExpries, New System.Globalization.CultureInfo("en-GB", False)).ToShortDateString
                txtLicNum.Text = config.getLicenseUsers
                btnAddDB.Enabled = False
                btnAddUser.Enabled = False
            Else
                txtLicType.Text = "EVALUATION"
                txtLicType.ForeColor = Color.Black
                txtLicExp.Text = DateTime.Parse(config.getLicenseExpries, New System.Globalization.CultureInfo("en-GB", False)).ToShortDateString
                txtLicNum.Text = config.getLicenseUsers
            End If
        End If
    End Sub

    Private Sub lblAddPack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAddPack.Click
        Dim getEval As New frmGetLicense

        If getEval.ShowDialog = DialogResult.OK Then
            If checkKey(getEval.Key) = True Then

                AddKeyData(getEval.Key)

            Else
                MsgBox("The key you entered is not valid, Please try again.", MsgBoxStyle.Information, "Error...")
            End If
        End If
    End Sub

    Private Sub btnAddUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddUser.Click
        ' The limit is checked only for a numeric count, so UNLIMITED never blocks. With five
        ' users listed and a limit of "5", the add is refused.
        If IsNumeric(txtLicNum.Text) Then
            If lstUsers.Items.Count >= txtLicNum.Text Then
                MsgBox("You do not have any user licenses left." & Chr(13) & Chr(10) & "Please contact CalreLor Sales for more informtion.", MsgBoxStyle.Information, "License Exception...")
                Exit Sub
            End If
        End If

        Dim add As New frmAddUser()
        If add.ShowDialog = DialogResult.OK Then
            lstUsers.Items.Add(add.username)
            ' The new user is stored in config and saved; the reload and formatDialog then rebuild
            ' the list, which replaces the item added just above.
            config._users.Add(New SSWIUser(add.username))
            saveConfig()
            loadConfig()
            formatDialog()
        Else
            Beep()
        End If
    End Sub

    Private Sub btnRemoveUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveUser.Click

        If lstUsers.SelectedItem Is Nothing = False Then
            ' Only the first user with a matching name is removed. Exit For is required because
            ' removing from the collection inside For Each would break the enumeration.
            For Each user As SSWIUser In config._users
                If user._name = lstUsers.SelectedItem Then
                    config._users.Remove(user)
                    saveConfig()
                    Exit For
                End If
            Next

            lstUsers.Items.Remove(lstUsers.SelectedItem)
            ' formatDialog rebuilds the list from config, so the displayed list follows whatever
            ' config still holds.
            formatDialog()
        End If
    End Sub

    Private Sub btnAddDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDB.Click
        Dim add As New frmAddDb()
        If add.ShowDialog = DialogResult.OK Then

            ' Duplicates are judged on the combined "name - path" text, so the same name with a
            ' different path is accepted.
            If lstVSSDBs.Items.Contains(add.DataBaseName & " - " & add.DataBasePath) Then
                MsgBox("This database allready exists. Please choose another.", MsgBoxStyle.Information, "Error...")
                Exit Sub
            End If

            config._repositories.Add(New SSWIRepository(add.DataBasePath, add.DataBaseName))
            saveConfig()
            loadConfig()
            formatDialog()
        Else
            Beep()
        End If
    End Sub

    Private Sub btnRemoveDb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveDb.Click

        If lstVSSDBs.SelectedItem Is Nothing = False Then
            ' The repository is found by rebuilding the display string from each entry. Exit For
            ' stops the loop right after the removal, before the changed collection is enumerated
            ' again.
            For Each repos As SSWIRepository In config._repositories
                If repos._name & " - " & repos._path = lstVSSDBs.SelectedItem Then
                    config._repositories.Remove(repos)
                    saveConfig()
                    Exit For
                End If
            Next

            lstVSSDBs.Items.Remove(lstVSSDBs.SelectedItem)
            formatDialog()
        End If
    End Sub

    Private Sub lblCwRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("This is the email address that you should use as your reference code when contacting us.", _
            MsgBoxStyle.Information, "Information...")
    End Sub

    Private Function parseDate(ByVal value As String) As Date
        ' Dates are always read with en-GB rules, whatever the machine's culture is.
        Dim ci As New Globalization.CultureInfo("en-GB", False)
        Return DateTime.Parse(value, ci, Globalization.DateTimeStyles.NoCurrentDateDefault)
    End Function

    Private Function checkKey(ByVal key As String) As Boolean
        Try
            Dim values(5) As String
            ' The key is split into lines; the declared array size is replaced by the result of
            ' Split.
            values = Split(key, Chr(13) & Chr(10))
            ' Each of the first five lines must decrypt to non-empty text. A key with fewer than
            ' five lines raises an index error, which is caught and returns False. Extra lines are
            ' ignored.
            If TextUtils.decryptString(values(0)).Length = 0 Then
                Return False
            End If
            If TextUtils.decryptString(values(1)).Length = 0 Then
                Return False
            End If
            If TextUtils.decryptString(values(2)).Length = 0 Then
                Return False
            End If
            If TextUtils.decryptString(values(3)).Length = 0 Then
                Return False
            End If
            If TextUtils.decryptString(values(4)).Length = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub AddKeyData(ByVal key As String)
        Dim values(5) As String
        ' Line order is licensee, email, expiry, user count, license type. Callers run checkKey
        ' first, so all five lines are present.
        values = Split(key, Chr(13) & Chr(10))
        config.setLicensedTo(TextUtils.decryptString(values(0)))
        config.setLicenseEmail(TextUtils.decryptString(values(1)))
        config.setLicenseExpires(TextUtils.decryptString(values(2)))
        config.setLicenseUsers(TextUtils.decryptString(values(3)))
        config.setLicenseType(TextUtils.decryptString(values(4)))
        saveConfig()
        loadConfig()
        formatDialog()
    End Sub

    Private Sub getAuthDetails()
        Dim web As New Xml.XmlDocument
        ' No external resources are resolved while loading the web.config.
        web.XmlResolver = Nothing
        Try
            web.Load(New FileInfo(Application.ExecutablePath).Directory.FullName & "\Web\web.config")
        Catch ex As Exception
            MsgBox("Unable to detect SSWI server configuration file, Please contact Technical Support", MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Critical, "ERROR...")
            Exit Sub
        End Try
        ' Without an identity element under system.web no identity is set, as with empty values.
        Dim node As Xml.XmlNode = web.SelectSingleNode("/configuration/system.web/identity")
        ' A missing or empty userName or password turns lblAuthDesc red; the matching text box
        ' keeps its current text.
        If node Is Nothing Then
            lblAuthDesc.ForeColor = Color.Red
            Exit Sub
        End If
        If node.Attributes("userName") Is Nothing Then
            lblAuthDesc.ForeColor = Color.Red
        Else
            If node.Attributes("userName").Value = "" Then
                lblAuthDesc.ForeColor = Color.Red
            Else
                txtAuthUserName.Text = node.Attributes("userName").Value
            End If
        End If
        If node.Attributes("password") Is Nothing Then
            lblAuthDesc.ForeColor = Color.Red
        Else
            If node.Attributes("password").Value = "" Then
                lblAuthDesc.ForeColor = Color.Red
            Else
                txtAuthPassword.Text = node.Attributes("password").Value
            End If
        End If
        ' Filling the text boxes fires their TextChanged handlers, which set the flag, so it is
        ' cleared here to mean "matches the file".
        blnAuthDataChanged = False
    End Sub

    Private Sub lblUpdateAuth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblUpdateAuth.Click
        Dim web As New Xml.XmlDocument
        web.XmlResolver = Nothing
        Try
            ' The file is reloaded instead of reusing the copy from getAuthDetails, so other edits
            ' to it are kept apart from the identity attributes.
            web.Load(New FileInfo(Application.ExecutablePath).Directory.FullName & "\Web\web.config")
        Catch ex As Exception
            MsgBox("Unable to detect SSWI server configuration file, Please contact Technical Support", MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Critical, "ERROR...")
            Exit Sub
        End Try
        Dim node As Xml.XmlNode = web.SelectSingleNode("/configuration/system.web/identity")
        ' A missing identity element and missing attributes are created first, so the assignments
        ' below always have a target.
        If node Is Nothing Then
            node = web.SelectSingleNode("/configuration/system.web").AppendChild(web.CreateElement("identity"))
        End If
        If node.Attributes("userName") Is Nothing Then
            node.Attributes.Append(web.CreateAttribute("userName"))
        End If
        node.Attributes("userName").Value = txtAuthUserName.Text

        If node.Attributes("password") Is Nothing Then
            node.Attributes.Append(web.CreateAttribute("password"))
        End If
        node.Attributes("password").Value = txtAuthPassword.Text

        web.Save(New FileInfo(Application.ExecutablePath).Directory.FullName & "\Web\web.config")
        ' After saving, the form no longer prompts on close.
        blnAuthDataChanged = False
    End Sub

    Dim mFrmAuth As New frmProxyDetails
    Dim blnCredsOK As Boolean

    Private Sub txtAuthUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAuthUserName.TextChanged
        ' Any edit marks the identity as unsaved; Button1_Click checks this flag before closing.
        blnAuthDataChanged = True
    End Sub

    Private Sub txtAuthPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAuthPassword.TextChanged
        blnAuthDataChanged = True
    End Sub

    ''' <summary>
    ''' True while the identity text boxes differ from what was last read from or written to
    ''' web.config.
    ''' </summary>
    Private blnAuthDataChanged As Boolean

End Class
