' Dialog that lists the IIS web sites on the local machine and lets the user pick one. On load it
' walks the children of the W3SVC directory entry and keeps only web server entries. It binds
' these to the combo box as SiteDesc objects. Next stores the chosen entry's name in SelectedSite.
' Both buttons set DialogResult and hide the form, and the caller then reads SelectedSite.
Option Strict On
Option Explicit On
Imports System.DirectoryServices
Imports System.Collections

Public Class frmSelectSite

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mSelectedSite As String

    Public Property SelectedSite() As String
        Get
            Return mSelectedSite
        End Get
        Set(ByVal Value As String)
            mSelectedSite = Value
        End Set
    End Property

    Private Sub frmSelectSite_Load(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles MyBase.Load
        ' Get a list of all the Web Sites and populate the combo box.
        Dim SiteDirList As DirectoryEntry
        Dim Child As DirectoryEntry

        SiteDirList = New DirectoryEntry("IIS://localhost/W3SVC")

        Dim List As New ArrayList
        For Each Child In SiteDirList.Children
            ' W3SVC children can have other schema classes, and those are not offered as sites.
            If Child.SchemaClassName = "IIsWebServer" Then
                ' The display text comes from the ServerComment property, while the directory
                ' entry name becomes the value.
                List.Add(New SiteDesc(CType(Child.Properties("ServerComment").Value, String), _
                         Child.Name))
            End If
        Next

        cboSites.DataSource = List
        ' These strings must match SiteDesc property names, so the list shows ServerComment text
        ' and SelectedValue returns the entry name.
        cboSites.DisplayMember = "SiteName"
        cboSites.ValueMember = "SiteId"
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        SelectedSite = CStr(cboSites.SelectedValue)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
End Class
