Imports System.Security.Cryptography

''' <summary>
''' Tries encryption: a sample text is encrypted with AES and decrypted again.
''' </summary>
Module modEncryption

    ''' <summary>
    ''' Shows the sample text, its encrypted form (Base64) and the text decrypted again in one
    ''' message box.
    ''' </summary>
    Public Sub Main()
        Dim strSample As String = "Here is some data to encrypt!"
        Using myAes As Aes = Aes.Create()
            Dim bytPlain() As Byte = System.Text.Encoding.UTF8.GetBytes(strSample)
            Dim bytEncrypted() As Byte = myAes.CreateEncryptor().TransformFinalBlock(bytPlain, 0, bytPlain.Length)
            Dim bytDecrypted() As Byte = myAes.CreateDecryptor().TransformFinalBlock(bytEncrypted, 0, bytEncrypted.Length)
            MsgBox("Original:   " & strSample & vbCrLf & _
                   "Encrypted:  " & Convert.ToBase64String(bytEncrypted) & vbCrLf & _
                   "Round trip: " & System.Text.Encoding.UTF8.GetString(bytDecrypted), MsgBoxStyle.Information, "Encryption test")
        End Using
    End Sub

End Module
