''' <summary>
''' Edits the e-mail settings. OK stores them and writes the ini file; Cancel leaves them as they were.
''' </summary>
Public Class frmEmailSettings

    ''' <summary>
    ''' The boxes start from the current values in Email, not from the ini file.
    ''' </summary>
    Private Sub frmEmailSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtAddressFrom.Text = Email.AddressFrom
        txtSMTP.Text = Email.SMTP
        txtAddressTo.Text = Email.AddressTo
        txtAddressCc.Text = Email.AddressCc
        txtSubjectPrefix.Text = Email.SubjectPrefix
        txtUsername.Text = Email.Username
        txtPassword.Text = Email.Password
    End Sub

    ''' <summary>
    ''' All seven fields are copied before Ini_Write, so the ini file stores what was just entered;
    ''' MailTests checks AddressTo both in Email and in the ini's Email section.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Email.AddressFrom = txtAddressFrom.Text
        Email.SMTP = txtSMTP.Text
        Email.AddressTo = txtAddressTo.Text
        Email.AddressCc = txtAddressCc.Text
        Email.SubjectPrefix = txtSubjectPrefix.Text
        Email.Username = txtUsername.Text
        Email.Password = txtPassword.Text
        Ini_Write()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Nothing is copied back, so Email and the ini file keep their values and the typed text is
    ''' dropped.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
