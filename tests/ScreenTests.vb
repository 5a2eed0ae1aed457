''' <summary>
''' The About box, Form2's serial information and the encryption test.
''' </summary>
Public Class ScreenTests

    ''' <summary>
    ''' Clicking the menu item shows the default AboutBox1 instance of My.Forms, so the test reads
    ''' that same instance instead of creating one. OK must then hide it again.
    ''' </summary>
    <Fact>
    Public Sub About_ShowsTheProgramsNameAndVersion_AndOkClosesIt()
        OnUi(Sub()
                 MainForm().AboutToolStripMenuItem.PerformClick()
                 Dim myAbout As AboutBox1 = Global.Monitor.My.MyProject.Forms.AboutBox1
                 Assert.True(myAbout.Visible)
                 ' The program that runs is the test runner here.
                 Assert.Equal(Application.ProductName, myAbout.LabelProductName.Text)
                 ' The expected label is "Version " plus the entry assembly's version, so it
                 ' follows whichever assembly started the process, not the Monitor assembly.
                 Assert.Equal("Version " & Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString(), myAbout.LabelVersion.Text)
                 Assert.Equal(Application.CompanyName, myAbout.LabelCompanyName.Text)
                 myAbout.OKButton.PerformClick()
                 Assert.False(myAbout.Visible)
             End Sub)
    End Sub

    ''' <summary>
    ''' MainForm disabled both timers, so the minute tick is raised by hand before Form2 is built.
    ''' Answering closes the one message box that appears while the form is shown.
    ''' </summary>
    <Fact>
    Public Sub Form2_ShowsThisMachinesSerialInformation_ThenARowPerMonitor()
        Dim strTexts As List(Of String) = Answering(Sub()
                                                        Raise(MainForm(), "tmrEveryMinute_Tick")
                                                        Dim myForm As New Form2
                                                        myForm.Show()
                                                        ' Monitors are numbered from 1 to monitor_count. The
                                                        ' form's NumericUpDown controls, in control order,
                                                        ' must hold exactly these current values, one per
                                                        ' monitor. Each value is converted to Decimal to
                                                        ' match NumericUpDown.Value.
                                                        Assert.Equal(Enumerable.Range(1, myPerformance.monitor_count).Select(Function(i) CDec(myPerformance.get_monitor_currentvalue(i))),
                                                                     myForm.Controls.OfType(Of NumericUpDown)().Select(Function(myValue) myValue.Value))
                                                        myForm.Close()
                                                    End Sub)
        ' Only the serial information box may appear. Its "caption: text" starts with the caption,
        ' then comes a CPU ID of 16 hex digits, a serial number without spaces and a final line of
        ' 64 hex digits, joined by CRLF.
        Assert.Single(strTexts)
        Assert.Matches("^Serial Info: CPU ID = [0-9A-F]{16}\r\n   System serial number = \S+\r\n[0-9A-F]{64}$", strTexts(0))
    End Sub

    <Fact>
    Public Sub EncryptionTest_GivesBackTheSampleText()
        ' Showing frmTestEncrypt produces one box whose text has three CRLF lines: the original
        ' sample, the encrypted form and the round trip.
        Dim strTexts As List(Of String) = Answering(Sub()
                                                        Dim myForm As New frmTestEncrypt
                                                        myForm.Show()
                                                        myForm.Close()
                                                    End Sub)
        Dim strLines() As String = Assert.Single(strTexts).Split({vbCrLf}, StringSplitOptions.None)
        Dim strSample As String = strLines(0).Substring(strLines(0).IndexOf("Original:") + "Original:".Length).Trim()
        Dim strEncrypted As String = strLines(1).Substring("Encrypted:".Length).Trim()
        Assert.NotEmpty(strSample)
        ' The encrypted text must be valid Base64, since FromBase64String throws otherwise.
        ' Decoding it must not give the sample back, so plain Base64 of the sample would fail this
        ' check.
        Assert.NotEqual(strSample, Text.Encoding.UTF8.GetString(Convert.FromBase64String(strEncrypted)))
        Assert.Equal("Round trip: " & strSample, strLines(2))
    End Sub

End Class
