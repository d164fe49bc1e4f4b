''' <summary>
''' Asks for a licence key (its lines as they were sent); after OK, Key holds what was entered.
''' </summary>
Public Class frmGetLicense
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Key is set only in btnOK_Click, from the whole multi-line box with its line breaks kept. The
    ''' caller reads it after ShowDialog returns OK; after Cancel it stays Nothing.
    ''' </summary>
    Public Key As String

    Friend WithEvents txtKey As New TextBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        MyBase.New()
        Dim label As New Label
        label.Text = "Paste your licence key:"
        label.SetBounds(12, 10, 300, 20)
        txtKey.Multiline = True
        txtKey.ScrollBars = ScrollBars.Vertical
        txtKey.SetBounds(12, 32, 400, 110)
        btnOK.Text = "OK"
        btnOK.SetBounds(251, 152, 75, 24)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(337, 152, 75, 24)
        Me.Controls.AddRange(New Control() {label, txtKey, btnOK, btnCancel})
        ' No AcceptButton is set, so Enter in the key box does not press OK. Only a click on OK,
        ' or a PerformClick, accepts.
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(424, 188)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Add License Key"
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Nothing is checked here. An empty or malformed key is handed to the caller as typed, and
        ' judging it is left to that caller.
        Key = txtKey.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
