''' <summary>
''' The ini file, the settings that the start reads and Exit writes, and the monitor profile.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' Section and key lookups ignore case ("one", "b" find "[One]", "B"). Values are trimmed ("B =
    ''' two " gives "two"), but untouched lines keep their exact text when the file is rewritten.
    ''' </summary>
    <Fact>
    Public Sub IniFile_RewritesAKeyInPlace_AddsKeysAndSections_AndGivesDefaults()
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, {"[One]", "A=1", "B = two ", "", "[Two]", "C=3"})
        Dim myIni As New IniFile(strFile)
        Assert.Equal("two", myIni.GetString("one", "b", "x"))
        Assert.Equal(3, myIni.GetInteger("Two", "C", 0))
        ' Rewriting an existing key replaces only its line. A new key goes after the section's
        ' last key and before the blank line. A new section is appended at the end of the file.
        myIni.WriteString("One", "A", "changed")
        myIni.WriteString("One", "New", "n")
        myIni.WriteInteger("Three", "D", 4)
        Assert.Equal({"[One]", "A=changed", "B = two ", "New=n", "", "[Two]", "C=3", "[Three]", "D=4"}, File.ReadAllLines(strFile))
        ' A key missing from its section, or a missing section, gives the default. A value that is
        ' not a number gives the integer default, so B = "two" yields 7.
        Assert.Equal("none", myIni.GetString("Two", "A", "none"))
        Assert.Equal("none", myIni.GetString("Four", "A", "none"))
        Assert.Equal(7, myIni.GetInteger("One", "B", 7))
        ' Once the file is deleted, reads return defaults, and the next write creates the file
        ' holding only that section and key.
        File.Delete(strFile)
        Assert.Equal("none", myIni.GetString("One", "A", "none"))
        myIni.WriteString("S", "K", "v")
        Assert.Equal({"[S]", "K=v"}, File.ReadAllLines(strFile))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub Start_ReadsTheIni_AndExitsSettingsWriteAChangeBack()
        OnUi(Sub()
                 MainForm()
                 ' MainForm copies the shipped ini before the first start, so these values are the
                 ' ones the start read from that ini.
                 Assert.Equal("PA0TST", StationInfo.Callsign)
                 Assert.Equal("TST01", StationInfo.StationCode)
                 Assert.False(StationInfo.IsRMSRelay)
                 Assert.Equal("localhost:8443", AppEnvironment.strHostWebLogger)
                 Assert.Equal("weblogger", AppEnvironment.strWebLoggerPath)
                 Assert.Equal("localhost", Email.SMTP)
                 Assert.Equal("TEST-", Email.SubjectPrefix)
                 Assert.Equal(60, Scheduler.SendMailEvery)
                 Assert.Equal(10, Scheduler.WebLoggerEvery)
                 Dim strFrequency As String = StationInfo.Frequency
                 Try
                     StationInfo.Frequency = "433.500 MHz"
                     StationInfo.IsRMSRelay = True
                     ' Form1 may run exit_app more than once in one shutdown.
                     Ini_Write()
                     ' Writing twice must still leave a single Frequency line (checked below), so
                     ' Ini_Write must rewrite keys rather than append them.
                     Ini_Write()
                     ' Both values are cleared before Ini_Read_part1, which proves they come back
                     ' from the file and not from memory.
                     StationInfo.Frequency = ""
                     StationInfo.IsRMSRelay = False
                     Ini_Read_part1()
                     Assert.Equal("433.500 MHz", StationInfo.Frequency)
                     Assert.True(StationInfo.IsRMSRelay)
                     Assert.Equal("PA0TST", StationInfo.Callsign)
                     Assert.Single(File.ReadAllLines(cThisApp.strIniFilePath), Function(strLine) strLine.StartsWith("Frequency="))
                 Finally
                     ' The ini is copied only once per run, so the original values are restored
                     ' and written back for the tests that follow.
                     StationInfo.Frequency = strFrequency
                     StationInfo.IsRMSRelay = False
                     Ini_Write()
                 End Try
             End Sub)
    End Sub

    ''' <summary>
    ''' Two of the four ADD lines are faulty: the DISK_FREEMB line lacks WARNING, and Ping2 has a
    ''' non-numeric ERROR. Only Memory and Ping are kept, numbered 1 and 2.
    ''' </summary>
    <Fact>
    Public Sub ReadParams_DefinesTheProfile_SkipsAnAddLineThatLacksAKeyOrANumber_AndKeepsTheMonitorsWithoutAFile()
        Try
            ' The expected "Test profile" shows that % in a NAME value is read as a space.
            File.WriteAllLines(ProfilePath(), {"MONITOR STOP", "MONITOR CLEAR", "MONITOR SET NAME=Test%profile VERSION=2.5",
                "MONITOR ADD MEM NAME=Memory INSTANCE= WARNING=500 ERROR=200 INTERVAL=1 REPEATCOUNT=1",
                "MONITOR ADD DISK_FREEMB NAME=Disk INSTANCE=/ ERROR=100 INTERVAL=1 REPEATCOUNT=1",
                "MONITOR ADD PING NAME=Ping INSTANCE=localhost WARNING=-1 ERROR=1 INTERVAL=5 REPEATCOUNT=2",
                "MONITOR ADD PING NAME=Ping2 INSTANCE=localhost WARNING=-1 ERROR=one INTERVAL=5 REPEATCOUNT=2",
                "MONITOR START"})
            Dim strTexts As List(Of String) = Answering(Sub()
                                                            MainForm()
                                                            read_params()
                                                        End Sub)
            Assert.Equal(2, myPerformance.monitor_count)
            Assert.Equal("Test profile", myPerformance.ProfileName)
            Assert.Equal("2.5", myPerformance.ProfileVersion)
            ' get_monitor_CLI returns each kept monitor's line exactly as it was written.
            Assert.Equal("MONITOR ADD MEM NAME=Memory INSTANCE= WARNING=500 ERROR=200 INTERVAL=1 REPEATCOUNT=1", myPerformance.get_monitor_CLI(1))
            Assert.Equal("MONITOR ADD PING NAME=Ping INSTANCE=localhost WARNING=-1 ERROR=1 INTERVAL=5 REPEATCOUNT=2", myPerformance.get_monitor_CLI(2))
            Assert.Equal(4, strTexts.Count)
            Assert.EndsWith("Invalid command line option : ERROR=100, expected WARNING=<value>", strTexts(0))
            Assert.EndsWith(" line 5", strTexts(1))
            Assert.Equal(cThisApp.strTitle & ": one", strTexts(2))
            Assert.EndsWith(" line 7", strTexts(3))

            ' Without the file, read_params logs that it is missing and keeps the two monitors
            ' already loaded instead of clearing them.
            File.Delete(ProfilePath())
            Assert.Contains("monitor_parameters.txt not found", NewLog(Sub() read_params()))
            Assert.Equal(2, myPerformance.monitor_count)
        Finally
            ' The shipped profile is restored and reloaded on the UI thread, so later tests see
            ' its monitors again.
            ShipProfile()
            OnUi(Sub() read_params())
        End Try
    End Sub

    <Fact>
    Public Sub ListProfile_ListsTheLoadedProfile_AndReloadReadsTheEditedFile()
        Dim strShipped() As String = File.ReadAllLines(Path.Combine(ShippedSettings, "monitor_parameters.txt"))
        ' The record is removed first, so WaitFor below can only succeed on a line written after
        ' this test's Edit click.
        File.Delete(Path.Combine(StubsData, "notepad.txt"))
        Try
            OnUi(Sub()
                     Dim myForm As Form1 = MainForm()
                     read_params()
                     Raise(myForm, "MonitorSettingsToolStripMenuItem_Click")
                     Dim myList As frmListProfile = Global.Monitor.My.MyProject.Forms.frmListProfile
                     ' The text box uses CRLF endings. Dropping CR and splitting on LF makes its
                     ' lines comparable with ReadAllLines.
                     Assert.Equal(strShipped, myList.TextBox1.Text.Replace(vbCr, "").Split(CChar(vbLf)))

                     ' After the file is edited to VERSION=1.1, Reload must refresh both the list
                     ' and the main form's overview, which shows the file is read again.
                     File.WriteAllLines(ProfilePath(), strShipped.Select(Function(strLine) strLine.Replace("VERSION=1.0", "VERSION=1.1")))
                     myList.btnReloadProfile.PerformClick()
                     Assert.Contains("MONITOR SET NAME=Station VERSION=1.1", myList.TextBox1.Text)
                     Assert.Contains("ProfileName=Station Version 1.1", myForm.rtbOverallStatus.Text)
                     myList.btnEditProfile.PerformClick()
                     myList.btnQuit.PerformClick()
                 End Sub)
            ' WaitFor is needed because another process writes the record. Its last line must end
            ' with the profile's file name.
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(StubsData, "notepad.txt")) AndAlso
                                    File.ReadAllLines(Path.Combine(StubsData, "notepad.txt")).Last().EndsWith("monitor_parameters.txt")))
        Finally
            ShipProfile()
            OnUi(Sub() read_params())
        End Try
    End Sub

End Class
