''' <summary>
''' Sets a new master password: OK requires the two entries to match, then stores the text in
''' passToLoad and hands it with strPathForNewFile to SaveSettingsEncrypted; Cancel just closes.
''' </summary>
Public Class frmSetPassword

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' On a mismatch the dialog stays open, focused on the confirmation box, and the password
        ' box keeps its text.
        If Not txtPassword.Text = txtConfirm.Text Then
            MessageBox.Show("The password and its confirmation do not match.", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtConfirm.Focus()
            Exit Sub
        End If
        passToLoad = txtPassword.Text
        SaveSettingsEncrypted(passToLoad, strPathForNewFile)
        txtPassword.Text = ""
        txtConfirm.Text = ""
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
