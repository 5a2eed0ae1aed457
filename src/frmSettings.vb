''' <summary>
''' Settings form whose Load handler is empty, so it adds no behaviour.
''' </summary>
Public Class frmSettings

    Private Sub frmSettings_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
