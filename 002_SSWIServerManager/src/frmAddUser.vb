''' <summary>
''' Asks for the name of a user to add; after OK, username holds it. An empty name keeps the dialog
''' open, as frmAddDb does.
''' </summary>
Public Class frmAddUser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The constructor lays the controls out in code. btnOK_Click is the only place that sets
    ''' username, so a caller reads it only after ShowDialog returns OK. After Cancel, or after the
    ''' box is closed, username is still Nothing.
    ''' </summary>
    Public username As String

    Friend WithEvents txtUserName As New TextBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        MyBase.New()
        Dim label As New Label
        label.Text = "User name:"
        label.SetBounds(12, 15, 80, 20)
        txtUserName.SetBounds(95, 12, 220, 20)
        btnOK.Text = "OK"
        btnOK.SetBounds(154, 48, 75, 24)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(240, 48, 75, 24)
        Me.Controls.AddRange(New Control() {label, txtUserName, btnOK, btnCancel})
        ' With AcceptButton set, Enter runs btnOK_Click, so the empty-name check also applies to
        ' Enter. Escape goes through btnCancel_Click.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(330, 84)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Add User"
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only an empty box is refused. A name of spaces passes untrimmed, and the dialog stays
        ' open after the message.
        If txtUserName.Text.Length = 0 Then
            MsgBox("Please enter a user name.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Error...")
        Else
            username = txtUserName.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
