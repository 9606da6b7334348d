''' <summary>
''' Collects the master password into shared state: OK stores the typed text, sets answer to "OK"
''' and grants permission to save, while Cancel only sets answer to "Cancel".
''' </summary>
Public Class frmMasterPassword

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        passToLoad = txtPassword.Text
        answer = "OK"
        mblnPermissionToSave = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        answer = "Cancel"
        Me.Close()
    End Sub
End Class
