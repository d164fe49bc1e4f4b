' Dialog that collects a database name and an ini file path. It hands them back through public
' fields, with DialogResult OK, or Cancel if the user backs out. The browse button opens a file
' dialog that fills the path box. OK will not close the form while either box is empty.
Option Strict Off
Option Explicit On
Public Class frmAddDb

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' These are assigned only on a successful OK, so callers should read them only after
    ''' DialogResult is OK.
    ''' </summary>
    Public DataBaseName As String
    Public DataBasePath As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If txtDbName.Text.Length = 0 Or txtDbDir.Text.Length = 0 Then
            MsgBox("Please enter a Database name and a SourceSafe Ini file location.", MsgBoxStyle.Information + _
               MsgBoxStyle.OKOnly, "Error...")
        Else
            DataBaseName = txtDbName.Text
            DataBasePath = txtDbDir.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDir.Click
        OpenFileDialog1.ShowDialog(Me)
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' FileOk fires only when the user confirms a file, so cancelling the file dialog leaves
        ' the typed path unchanged.
        txtDbDir.Text = OpenFileDialog1.FileName
    End Sub
End Class
