Imports System.IO
Public Class frmReadme

    Private Sub frmReadme_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reads Readme.txt from the application's own folder, not from the working directory; if
        ' the file is missing, Load throws.
        txtReadme.Text = File.ReadAllText(Path.Combine(My.Application.Info.DirectoryPath, "Readme.txt"))
    End Sub
End Class
