' Test form that calls Main as soon as it loads.
Imports Monitor.modEncryption
Public Class frmTestEncrypt

    Private Sub frmTestEncrypt_Load(sender As Object, e As EventArgs) Handles Me.Load

        Main()
    End Sub
End Class
