<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents pnlName As System.Windows.Forms.Panel
    Friend WithEvents pnlEmail As System.Windows.Forms.Panel
    Friend WithEvents pnlLicNum As System.Windows.Forms.Panel
    Friend WithEvents txtLicNum As System.Windows.Forms.TextBox
    Friend WithEvents pnlLicType As System.Windows.Forms.Panel
    Friend WithEvents txtLicType As System.Windows.Forms.TextBox
    Friend WithEvents pnlLicExp As System.Windows.Forms.Panel
    Friend WithEvents txtLicExp As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents btnAddDB As System.Windows.Forms.Button
    Friend WithEvents lstVSSDBs As System.Windows.Forms.ListBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents lstUsers As System.Windows.Forms.ListBox
    Friend WithEvents btnRemoveDb As System.Windows.Forms.Button
    Friend WithEvents btnAddUser As System.Windows.Forms.Button
    Friend WithEvents btnRemoveUser As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblAddPack As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents txtAuthUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateAuth As System.Windows.Forms.Label
    Friend WithEvents txtAuthPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblAuthDesc As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.pnlName = New System.Windows.Forms.Panel
        Me.txtName = New System.Windows.Forms.TextBox
        Me.pnlEmail = New System.Windows.Forms.Panel
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.pnlLicNum = New System.Windows.Forms.Panel
        Me.txtLicNum = New System.Windows.Forms.TextBox
        Me.pnlLicType = New System.Windows.Forms.Panel
        Me.txtLicType = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.pnlLicExp = New System.Windows.Forms.Panel
        Me.txtLicExp = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblAddPack = New System.Windows.Forms.Label
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.lstVSSDBs = New System.Windows.Forms.ListBox
        Me.btnRemoveDb = New System.Windows.Forms.Button
        Me.btnAddDB = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.btnAddUser = New System.Windows.Forms.Button
        Me.btnRemoveUser = New System.Windows.Forms.Button
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.lstUsers = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.txtAuthPassword = New System.Windows.Forms.TextBox
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.txtAuthUserName = New System.Windows.Forms.TextBox
        Me.lblAuthDesc = New System.Windows.Forms.Label
        Me.lblUpdateAuth = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.pnlName.SuspendLayout()
        Me.pnlEmail.SuspendLayout()
        Me.pnlLicNum.SuspendLayout()
        Me.pnlLicType.SuspendLayout()
        Me.pnlLicExp.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(730, 48)
        Me.Panel1.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(688, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(216, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Server Manager"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DarkGray
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(730, 1)
        Me.Panel2.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(23, 176)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 19)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Email Address:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(35, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 19)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Licensed To:"
        '
        'pnlName
        '
        Me.pnlName.BackColor = System.Drawing.Color.DarkGray
        Me.pnlName.Controls.Add(Me.txtName)
        Me.pnlName.DockPadding.All = 1
        Me.pnlName.Location = New System.Drawing.Point(120, 152)
        Me.pnlName.Name = "pnlName"
        Me.pnlName.Size = New System.Drawing.Size(224, 18)
        Me.pnlName.TabIndex = 10
        '
        'txtName
        '
        Me.txtName.BackColor = System.Drawing.Color.White
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtName.Location = New System.Drawing.Point(1, 1)
        Me.txtName.Name = "txtName"
        Me.txtName.ReadOnly = True
        Me.txtName.Size = New System.Drawing.Size(222, 16)
        Me.txtName.TabIndex = 0
        Me.txtName.Text = "<NONE>"
        '
        'pnlEmail
        '
        Me.pnlEmail.BackColor = System.Drawing.Color.DarkGray
        Me.pnlEmail.Controls.Add(Me.txtEmail)
        Me.pnlEmail.DockPadding.All = 1
        Me.pnlEmail.Location = New System.Drawing.Point(120, 176)
        Me.pnlEmail.Name = "pnlEmail"
        Me.pnlEmail.Size = New System.Drawing.Size(224, 18)
        Me.pnlEmail.TabIndex = 11
        '
        'txtEmail
        '
        Me.txtEmail.BackColor = System.Drawing.Color.White
        Me.txtEmail.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEmail.Location = New System.Drawing.Point(1, 1)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.ReadOnly = True
        Me.txtEmail.Size = New System.Drawing.Size(222, 16)
        Me.txtEmail.TabIndex = 0
        Me.txtEmail.Text = "<NONE>"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(106, 19)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Licence Details"
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.DarkGray
        Me.Panel7.Location = New System.Drawing.Point(120, 64)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(224, 1)
        Me.Panel7.TabIndex = 14
        '
        'pnlLicNum
        '
        Me.pnlLicNum.BackColor = System.Drawing.Color.DarkGray
        Me.pnlLicNum.Controls.Add(Me.txtLicNum)
        Me.pnlLicNum.DockPadding.All = 1
        Me.pnlLicNum.Location = New System.Drawing.Point(120, 104)
        Me.pnlLicNum.Name = "pnlLicNum"
        Me.pnlLicNum.Size = New System.Drawing.Size(224, 18)
        Me.pnlLicNum.TabIndex = 19
        '
        'txtLicNum
        '
        Me.txtLicNum.BackColor = System.Drawing.Color.White
        Me.txtLicNum.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicNum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLicNum.Enabled = False
        Me.txtLicNum.Location = New System.Drawing.Point(1, 1)
        Me.txtLicNum.Name = "txtLicNum"
        Me.txtLicNum.ReadOnly = True
        Me.txtLicNum.Size = New System.Drawing.Size(222, 16)
        Me.txtLicNum.TabIndex = 0
        Me.txtLicNum.Text = "<NONE>"
        '
        'pnlLicType
        '
        Me.pnlLicType.BackColor = System.Drawing.Color.DarkGray
        Me.pnlLicType.Controls.Add(Me.txtLicType)
        Me.pnlLicType.DockPadding.All = 1
        Me.pnlLicType.Location = New System.Drawing.Point(120, 80)
        Me.pnlLicType.Name = "pnlLicType"
        Me.pnlLicType.Size = New System.Drawing.Size(224, 18)
        Me.pnlLicType.TabIndex = 18
        '
        'txtLicType
        '
        Me.txtLicType.BackColor = System.Drawing.Color.White
        Me.txtLicType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLicType.Enabled = False
        Me.txtLicType.Location = New System.Drawing.Point(1, 1)
        Me.txtLicType.Name = "txtLicType"
        Me.txtLicType.ReadOnly = True
        Me.txtLicType.Size = New System.Drawing.Size(222, 16)
        Me.txtLicType.TabIndex = 0
        Me.txtLicType.Text = "<NONE>"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(29, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 19)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "License Type:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(18, 104)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(97, 19)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Licensed Users:"
        '
        'pnlLicExp
        '
        Me.pnlLicExp.BackColor = System.Drawing.Color.DarkGray
        Me.pnlLicExp.Controls.Add(Me.txtLicExp)
        Me.pnlLicExp.DockPadding.All = 1
        Me.pnlLicExp.Location = New System.Drawing.Point(120, 128)
        Me.pnlLicExp.Name = "pnlLicExp"
        Me.pnlLicExp.Size = New System.Drawing.Size(224, 18)
        Me.pnlLicExp.TabIndex = 22
        '
        'txtLicExp
        '
        Me.txtLicExp.BackColor = System.Drawing.Color.White
        Me.txtLicExp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicExp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLicExp.Enabled = False
        Me.txtLicExp.Location = New System.Drawing.Point(1, 1)
        Me.txtLicExp.Name = "txtLicExp"
        Me.txtLicExp.ReadOnly = True
        Me.txtLicExp.Size = New System.Drawing.Size(222, 16)
        Me.txtLicExp.TabIndex = 0
        Me.txtLicExp.Text = "<NONE>"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 128)
        Me.Label9.Name = "Label9"
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "License Expires:"
        '
        'lblAddPack
        '
        Me.lblAddPack.AutoSize = True
        Me.lblAddPack.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAddPack.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddPack.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAddPack.Location = New System.Drawing.Point(16, 216)
        Me.lblAddPack.Name = "lblAddPack"
        Me.lblAddPack.Size = New System.Drawing.Size(101, 19)
        Me.lblAddPack.TabIndex = 26
        Me.lblAddPack.Text = "Add License Key"
        '
        'Panel12
        '
        Me.Panel12.BackColor = System.Drawing.Color.DarkGray
        Me.Panel12.Location = New System.Drawing.Point(0, 496)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(736, 1)
        Me.Panel12.TabIndex = 27
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Location = New System.Drawing.Point(624, 504)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 24)
        Me.Button1.TabIndex = 28
        Me.Button1.Text = "Close"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(384, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 19)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "VSS Databases"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.DarkGray
        Me.Panel5.Location = New System.Drawing.Point(512, 64)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(208, 1)
        Me.Panel5.TabIndex = 31
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.DarkGray
        Me.Panel6.Controls.Add(Me.lstVSSDBs)
        Me.Panel6.DockPadding.All = 1
        Me.Panel6.Location = New System.Drawing.Point(392, 80)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(328, 112)
        Me.Panel6.TabIndex = 33
        '
        'lstVSSDBs
        '
        Me.lstVSSDBs.BackColor = System.Drawing.Color.White
        Me.lstVSSDBs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstVSSDBs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstVSSDBs.Enabled = False
        Me.lstVSSDBs.IntegralHeight = False
        Me.lstVSSDBs.ItemHeight = 16
        Me.lstVSSDBs.Items.AddRange(New Object() {"<NONE>"})
        Me.lstVSSDBs.Location = New System.Drawing.Point(1, 1)
        Me.lstVSSDBs.Name = "lstVSSDBs"
        Me.lstVSSDBs.Size = New System.Drawing.Size(326, 110)
        Me.lstVSSDBs.TabIndex = 0
        '
        'btnRemoveDb
        '
        Me.btnRemoveDb.Enabled = False
        Me.btnRemoveDb.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRemoveDb.Location = New System.Drawing.Point(584, 200)
        Me.btnRemoveDb.Name = "btnRemoveDb"
        Me.btnRemoveDb.Size = New System.Drawing.Size(136, 24)
        Me.btnRemoveDb.TabIndex = 34
        Me.btnRemoveDb.Text = "Remove Selected DB"
        '
        'btnAddDB
        '
        Me.btnAddDB.Enabled = False
        Me.btnAddDB.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAddDB.Location = New System.Drawing.Point(392, 200)
        Me.btnAddDB.Name = "btnAddDB"
        Me.btnAddDB.Size = New System.Drawing.Size(96, 24)
        Me.btnAddDB.TabIndex = 35
        Me.btnAddDB.Text = "Add VSS DB"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(384, 240)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(83, 19)
        Me.Label12.TabIndex = 38
        Me.Label12.Text = "SSWI Users"
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.DarkGray
        Me.Panel8.Location = New System.Drawing.Point(440, 248)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(280, 1)
        Me.Panel8.TabIndex = 37
        '
        'btnAddUser
        '
        Me.btnAddUser.Enabled = False
        Me.btnAddUser.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAddUser.Location = New System.Drawing.Point(392, 464)
        Me.btnAddUser.Name = "btnAddUser"
        Me.btnAddUser.Size = New System.Drawing.Size(72, 24)
        Me.btnAddUser.TabIndex = 41
        Me.btnAddUser.Text = "Add User"
        '
        'btnRemoveUser
        '
        Me.btnRemoveUser.Enabled = False
        Me.btnRemoveUser.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRemoveUser.Location = New System.Drawing.Point(568, 464)
        Me.btnRemoveUser.Name = "btnRemoveUser"
        Me.btnRemoveUser.Size = New System.Drawing.Size(152, 24)
        Me.btnRemoveUser.TabIndex = 40
        Me.btnRemoveUser.Text = "Remove Selected User"
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.DarkGray
        Me.Panel9.Controls.Add(Me.lstUsers)
        Me.Panel9.DockPadding.All = 1
        Me.Panel9.Location = New System.Drawing.Point(392, 264)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(328, 192)
        Me.Panel9.TabIndex = 39
        '
        'lstUsers
        '
        Me.lstUsers.BackColor = System.Drawing.Color.White
        Me.lstUsers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstUsers.ColumnWidth = 143
        Me.lstUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstUsers.Enabled = False
        Me.lstUsers.IntegralHeight = False
        Me.lstUsers.ItemHeight = 16
        Me.lstUsers.Items.AddRange(New Object() {"<NONE>"})
        Me.lstUsers.Location = New System.Drawing.Point(1, 1)
        Me.lstUsers.MultiColumn = True
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Size = New System.Drawing.Size(326, 190)
        Me.lstUsers.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 248)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 19)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Server Config"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.DarkGray
        Me.Panel3.Location = New System.Drawing.Point(120, 256)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(224, 1)
        Me.Panel3.TabIndex = 42
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(24, 408)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(69, 19)
        Me.Label11.TabIndex = 45
        Me.Label11.Text = "Username:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(32, 432)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(65, 19)
        Me.Label13.TabIndex = 44
        Me.Label13.Text = "Password:"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.DarkGray
        Me.Panel4.Controls.Add(Me.txtAuthPassword)
        Me.Panel4.DockPadding.All = 1
        Me.Panel4.Location = New System.Drawing.Point(112, 432)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(224, 18)
        Me.Panel4.TabIndex = 47
        '
        'txtAuthPassword
        '
        Me.txtAuthPassword.BackColor = System.Drawing.Color.White
        Me.txtAuthPassword.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAuthPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAuthPassword.Location = New System.Drawing.Point(1, 1)
        Me.txtAuthPassword.Name = "txtAuthPassword"
        Me.txtAuthPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtAuthPassword.Size = New System.Drawing.Size(222, 16)
        Me.txtAuthPassword.TabIndex = 0
        Me.txtAuthPassword.Text = ""
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.DarkGray
        Me.Panel10.Controls.Add(Me.txtAuthUserName)
        Me.Panel10.DockPadding.All = 1
        Me.Panel10.Location = New System.Drawing.Point(112, 408)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(224, 18)
        Me.Panel10.TabIndex = 46
        '
        'txtAuthUserName
        '
        Me.txtAuthUserName.BackColor = System.Drawing.Color.White
        Me.txtAuthUserName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAuthUserName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAuthUserName.Location = New System.Drawing.Point(1, 1)
        Me.txtAuthUserName.Name = "txtAuthUserName"
        Me.txtAuthUserName.Size = New System.Drawing.Size(222, 16)
        Me.txtAuthUserName.TabIndex = 0
        Me.txtAuthUserName.Text = ""
        '
        'lblAuthDesc
        '
        Me.lblAuthDesc.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAuthDesc.ForeColor = System.Drawing.Color.Red
        Me.lblAuthDesc.Location = New System.Drawing.Point(8, 280)
        Me.lblAuthDesc.Name = "lblAuthDesc"
        Me.lblAuthDesc.Size = New System.Drawing.Size(336, 96)
        Me.lblAuthDesc.TabIndex = 50
        Me.lblAuthDesc.Text = "SSWI requires that you specify a user account that has permission to read/write t" & _
        "o you vss database directory and the sswi\tempfiles directory.  A domain user wil" & _
        "l usually have these rights.  Please enter the user details below.  Not doing thi" & _
        "s will cause sswi to fail."
        '
        'lblUpdateAuth
        '
        Me.lblUpdateAuth.AutoSize = True
        Me.lblUpdateAuth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblUpdateAuth.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateAuth.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUpdateAuth.Location = New System.Drawing.Point(200, 464)
        Me.lblUpdateAuth.Name = "lblUpdateAuth"
        Me.lblUpdateAuth.Size = New System.Drawing.Size(134, 19)
        Me.lblUpdateAuth.TabIndex = 51
        Me.lblUpdateAuth.Text = "Update Configuration."
        Me.lblUpdateAuth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 512)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(592, 16)
        Me.Label10.TabIndex = 52
        Me.Label10.Text = "Your users will need to point there web browser at http://servername/sswi to use " & _
        "SSWI"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.ClientSize = New System.Drawing.Size(730, 536)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblUpdateAuth)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblAddPack)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel10)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.btnAddUser)
        Me.Controls.Add(Me.btnRemoveUser)
        Me.Controls.Add(Me.Panel9)
        Me.Controls.Add(Me.Panel8)
        Me.Controls.Add(Me.btnAddDB)
        Me.Controls.Add(Me.btnRemoveDb)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Panel12)
        Me.Controls.Add(Me.pnlLicExp)
        Me.Controls.Add(Me.pnlLicNum)
        Me.Controls.Add(Me.pnlLicType)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.pnlEmail)
        Me.Controls.Add(Me.pnlName)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblAuthDesc)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Source Safe Web Interface"
        Me.Panel1.ResumeLayout(False)
        Me.pnlName.ResumeLayout(False)
        Me.pnlEmail.ResumeLayout(False)
        Me.pnlLicNum.ResumeLayout(False)
        Me.pnlLicType.ResumeLayout(False)
        Me.pnlLicExp.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
