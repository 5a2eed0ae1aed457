''' <summary>
''' The status mail, sent to the SMTP server on this machine, and the Email Settings form.
''' </summary>
Public Class MailTests

    ''' <summary>
    ''' Each mail the local SMTP server receives shows up as a new file here, so a test finds its
    ''' own mails by comparing file lists.
    ''' </summary>
    Private ReadOnly strMailbox As String = Path.Combine(StubsData, "mail", "new")

    ''' <summary>Runs work on the UI thread and returns the text of each mail that it sent.</summary>
    Private Function MailsOf(ByVal intCount As Integer, ByVal work As Action) As String()
        ' The snapshot leaves out mails from earlier tests.
        Dim strBefore() As String = Directory.GetFiles(strMailbox)
        OnUi(work)
        ' Exactly intCount new files must appear; if WaitFor never sees that count, the test
        ' fails.
        Assert.True(WaitFor(Function() Directory.GetFiles(strMailbox).Length = strBefore.Length + intCount))
        ' Except leaves only the new files, in the order Directory.GetFiles lists them, which need
        ' not be the order of sending.
        Return Directory.GetFiles(strMailbox).Except(strBefore).Select(Function(strFile) File.ReadAllText(strFile)).ToArray()
    End Function

    <Fact>
    Public Sub SendMail_SendsTheStatusWithTheDaysLog_AndTheAlertSubjectWhenAnAlarmIsPresent()
        Dim strMails() As String = MailsOf(1, Sub()
                                                  MainForm()
                                                  do_sendmail()
                                              End Sub)
        ' Removing carriage returns lets the subject line match with a bare line feed, whatever
        ' line ending the stored mail has.
        Assert.Contains("Subject: TEST-ERNET Station info from TST01" & vbLf, strMails(0).Replace(vbCr, ""))
        Assert.Contains("To: operator@station.example", strMails(0))
        Assert.Contains("Status overview of TST01 at ", strMails(0))
        ' The body carries the loaded monitor profile as MONITOR command lines, and the log goes
        ' along as an attachment under its file name.
        Assert.Contains("MONITOR SET NAME=Station VERSION=1.0", strMails(0))
        Assert.Contains("MONITOR ADD PING NAME=Ping INSTANCE=localhost WARNING=-1 ERROR=1 INTERVAL=1 REPEATCOUNT=1", strMails(0))
        Assert.Contains("filename=" & Path.GetFileName(cThisApp.strLogfileName), strMails(0))

        Dim strLog As String = ""
        ' The alarm is set only for this send and cleared in Finally, so a failing do_sendmail
        ' cannot leave later tests with an active alarm.
        strMails = MailsOf(1, Sub()
                                  AlarmStatus.blnAlarmPresent = True
                                  AlarmStatus.Description = "Fire in the shack"
                                  Try
                                      strLog = NewLog(Sub() do_sendmail())
                                  Finally
                                      AlarmStatus.blnAlarmPresent = False
                                      AlarmStatus.Description = "No active alarm."
                                  End Try
                              End Sub)
        ' With an alarm the subject becomes the alert with its description, the overview is left
        ' out, and the log names the subject.
        Assert.Contains("Subject: TEST- !!! ERNET Station alert from TST01 Fire in the shack !!!", strMails(0))
        Assert.DoesNotContain("Status overview of", strMails(0))
        Assert.Contains("SendMail, subject: TEST- !!! ERNET Station alert from TST01 Fire in the shack !!!", strLog)
    End Sub

    <Fact>
    Public Sub SendMail_WithoutAServer_CountsTheFailure_AndKeepsItsReason()
        OnUi(Sub()
                 MainForm()
                 ' Other tests send too, so only the increase by one is checked, not the totals.
                 Dim intSend As Long = InternetStatus.intSMTPSend
                 Dim intFailed As Long = InternetStatus.intSMTPFailed
                 Dim strSmtp As String = Email.SMTP
                 ' A name under the reserved ".invalid" domain never resolves, so this send is
                 ' sure to fail.
                 Email.SMTP = "no-server.invalid"
                 Try
                     do_sendmail()
                 Finally
                     ' Restored before any assertion, so a failing assertion cannot leave later
                     ' tests without a server.
                     Email.SMTP = strSmtp
                 End Try
                 Assert.Equal(intSend + 1, InternetStatus.intSMTPSend)
                 Assert.Equal(intFailed + 1, InternetStatus.intSMTPFailed)
                 Assert.NotEqual("N/A", InternetStatus.strSMTPErrorMessage)
                 Assert.NotEmpty(InternetStatus.strSMTPErrorMessage)
                 ' The failure also ends up as the last log line, with severity E.
                 Assert.EndsWith(" - E - Program : SendMail failed", LogText().TrimEnd())
             End Sub)
    End Sub

    <Fact>
    Public Sub EmailSettings_CancelKeepsTheAddress_OkStoresItForTheNextMailAndTheIni()
        Try
            Dim strMails() As String = MailsOf(1, Sub()
                                                      Dim myForm As Form1 = MainForm()
                                                      Raise(myForm, "EmailSettingsToolStripMenuItem_Click")
                                                      ' The form is reached through its default instance;
                                                      ' the checks rely on the menu handler having opened
                                                      ' that same instance.
                                                      Dim mySettings As frmEmailSettings = Global.Monitor.My.MyProject.Forms.frmEmailSettings
                                                      Assert.Equal("operator@station.example", mySettings.txtAddressTo.Text)
                                                      Assert.Equal("localhost", mySettings.txtSMTP.Text)
                                                      mySettings.txtAddressTo.Text = "other@station.example"
                                                      mySettings.btnCancel.PerformClick()
                                                      Assert.Equal("operator@station.example", Email.AddressTo)

                                                      Raise(myForm, "EmailSettingsToolStripMenuItem_Click")
                                                      ' Fetched again so the test works on the form the
                                                      ' second click opened, not the one Cancel closed.
                                                      mySettings = Global.Monitor.My.MyProject.Forms.frmEmailSettings
                                                      mySettings.txtAddressTo.Text = "other@station.example"
                                                      mySettings.btnOK.PerformClick()
                                                      Assert.Equal("other@station.example", Email.AddressTo)
                                                      ' A new IniFile reads from disk, which shows that OK
                                                      ' wrote the value to the file and not only to Email.
                                                      Assert.Equal("other@station.example", New IniFile(cThisApp.strIniFilePath).GetString("Email", "AddressTo", ""))
                                                      do_sendmail()
                                                  End Sub)
            Assert.Contains("To: other@station.example", strMails(0))
        Finally
            ' The original recipient goes back into Email and the ini file even when an assertion
            ' failed.
            OnUi(Sub()
                     Email.AddressTo = "operator@station.example"
                     Ini_Write()
                 End Sub)
        End Try
    End Sub

End Class
