' A dialog that requires both a name and an email. With either box empty, OK shows a message and
' keeps the form open; otherwise OK copies both values into the public fields, returns OK and
' closes. Cancel returns Cancel.
Partial Class frmUserDetails

    Public mUserName As String
    Public mEmail As String

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.txtName.Text.Length = 0 Or Me.txtEmail.Text.Length = 0 Then
            MsgBox("Please enter a Username and Email address", MsgBoxStyle.Information, "Error...")
        Else
            Me.mUserName = Me.txtName.Text
            Me.mEmail = Me.txtEmail.Text
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
