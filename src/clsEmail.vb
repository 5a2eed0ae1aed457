Imports System.Net.Mail

''' <summary>
''' Sends one status mail through the SMTP server named in the settings.
''' </summary>
Public Class clsEmail

    ''' <summary>
    ''' Returns True when the mail went out; on failure it returns False with the reason in strError.
    ''' </summary>
    Public Function SendMail(ByVal strUsername As String, ByVal strPassword As String, ByVal strAddressFrom As String, _
                             ByVal strSMTP As String, ByVal strAddressTo As String, ByVal strAddressCc As String, _
                             ByVal strSubject As String, ByVal strBody As String, ByVal strAttachmentPath As String, _
                             ByRef strError As String) As Boolean
        Try
            Using myMessage As New MailMessage(strAddressFrom, strAddressTo, strSubject, strBody)
                If strAddressCc <> "" Then myMessage.CC.Add(strAddressCc)
                ' Attached from a copy in memory: the file stays free for the log's next line.
                myMessage.Attachments.Add(New Attachment(New IO.MemoryStream(IO.File.ReadAllBytes(strAttachmentPath)), IO.Path.GetFileName(strAttachmentPath)))
                Dim mySmtp As New SmtpClient(strSMTP)
                If strUsername <> "" Then mySmtp.Credentials = New System.Net.NetworkCredential(strUsername, strPassword)
                mySmtp.Send(myMessage)
            End Using
            strError = ""
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

End Class
