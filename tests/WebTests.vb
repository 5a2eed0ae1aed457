''' <summary>
''' The web logger on this machine, the update site and the installer that an update starts.
''' </summary>
Public Class WebTests

    ''' <summary>
    ''' This folder holds the web logger's data: station files, command queues, profile records and
    ''' logdata.txt.
    ''' </summary>
    Private ReadOnly strWebLogger As String = Path.Combine(StubsData, "weblogger")

    <Fact>
    Public Sub Start_RegistersTheStation()
        OnUi(Sub() MainForm())
        ' MainForm deleted this station file before the first show, so its contents come from this
        ' run's registration.
        Dim strInfo() As String = File.ReadAllLines(Path.Combine(strWebLogger, "stations", "TST01.txt"))
        Assert.Contains("callsign=PA0TST", strInfo)
        Assert.Contains("stationcode=TST01", strInfo)
        Assert.Contains("mhlocator=JO22NC", strInfo)
        Assert.Equal("OK : station info stored", InternetStatus.strRegisterStatus)

        ' Each value reaches the web logger whole, whatever characters it holds.
        Dim strAddress As String = StationInfo.StreetAddress
        Try
            ' The address mixes spaces, #, & and +, which would alter or split a form or query
            ' value unless each value is encoded. The stored line must show it unchanged.
            StationInfo.StreetAddress = "Kerkstraat 2 #3 & 4+5"
            OnUi(Sub() WebSendInfo())
            Assert.Contains("address=Kerkstraat 2 #3 & 4+5", File.ReadAllLines(Path.Combine(strWebLogger, "stations", "TST01.txt")))
        Finally
            StationInfo.StreetAddress = strAddress
        End Try
    End Sub

    <Fact>
    Public Sub Log_WritesTheDaysFileAndOneWebRecord_AndSaysSoWhenTheWebLoggerIsDown()
        ' The record count is taken first, so only the records this test adds are checked.
        Dim intBefore As Integer = WebRecords().Length
        ' One Log call appends one line to the day's log (time, severity, source, text). It also
        ' adds exactly one tab-separated web record (station code, time, severity, text).
        Assert.Matches("^Log:[-0-9 :]+ - W - Test : Test event #1 & more reaches the logger\r?\n$", NewLog(Sub() Log("Test event #1 & more reaches the logger", "Test", "W")))
        Dim strNew() As String = WebRecords().Skip(intBefore).ToArray()
        Assert.Single(strNew)
        Assert.Matches("^TST01\t[-0-9 :]+\tW\tTest event #1 & more reaches the logger$", strNew(0))

        Dim strHost As String = AppEnvironment.strHostWebLogger
        ' Nothing answers on port 1, so the send fails. Log then adds a second E line saying the
        ' web logger failed, and no web record is added.
        AppEnvironment.strHostWebLogger = "localhost:1"
        Try
            Assert.Matches("^Log:[-0-9 :]+ - E - Test : Test event without logger\r?\nLog:[-0-9 :]+ - E - Test : Failed to log to WebLogger, network down\?\r?\n$",
                           NewLog(Sub() Log("Test event without logger", "Test", "E")))
        Finally
            AppEnvironment.strHostWebLogger = strHost
        End Try
        ' Exactly one record was added across both calls: the one from the working logger.
        Assert.Equal(intBefore + 1, WebRecords().Length)
    End Sub

    <Fact>
    Public Sub WebCommand_StoresTheCommandQueuedForTheStation()
        Dim strQueue As String = Path.Combine(strWebLogger, "commands", "TST01.txt")
        ' A command is queued for the station. WebCommand must take it, keep its text and remove
        ' the file.
        File.WriteAllText(strQueue, "RESTART MONITOR")
        OnUi(Sub()
                 MainForm()
                 ' The command is cleared first, so the check below proves that this call set it.
                 RemoteCommand.strCommand = ""
                 Assert.True(WebCommand())
                 Assert.Equal("RESTART MONITOR", RemoteCommand.strCommand)
                 ' The second call finds the queue empty. It still returns True and reports that
                 ' there is no command.
                 Assert.True(WebCommand())
                 Assert.Equal("OK : No command", InternetStatus.strCommandStatus)
             End Sub)
        Assert.False(File.Exists(strQueue))
    End Sub

    ''' <summary>
    ''' The server's profile record holds a name and a version, which the check compares with the
    ''' loaded profile, Station 1.0.
    ''' </summary>
    <Fact>
    Public Sub CheckReloadProfile_LogsWhetherTheServersProfileDiffers()
        Dim strHeld As String = Path.Combine(strWebLogger, "profiles", "TST01.txt")
        Try
            Dim myForm As Form1 = Nothing
            OnUi(Sub() myForm = MainForm())
            ' Version 2.0 differs from the loaded 1.0, so the logged reply says an update is
            ' needed.
            File.WriteAllLines(strHeld, {"Station", "2.0"})
            Assert.Contains(" - I - Program : Monitor profile check : OK : Profile needs update to Station version 2.0;",
                            NewLog(Sub() Raise(myForm, "CheckReloadProfileToolStripMenuItem_Click")))
            ' What the reply holds after its marker, up to the ";", is kept as the remote command.
            Assert.Equal(" to Station version 2.0", RemoteCommand.strCommand)
            ' With 1.0 on the server, the reply says the profile is up to date and the overview
            ' still shows the loaded profile.
            File.WriteAllLines(strHeld, {"Station", "1.0"})
            Assert.Contains(" - I - Program : Monitor profile check : OK : Profile up to date",
                            NewLog(Sub() Raise(myForm, "CheckReloadProfileToolStripMenuItem_Click")))
            Assert.Contains("ProfileName=Station Version 1.0", myForm.rtbOverallStatus.Text)
        Finally
            ' The record is removed so that no later check finds a server profile for the station.
            File.Delete(strHeld)
        End Try
    End Sub

    <Fact>
    Public Sub CheckForUpdate_StartsTheInstallerOnlyForANewerVersion_AndNotAfterAFailedDownload()
        ' The update info file is rewritten for each case and restored from strShipped in the
        ' Finally block.
        Dim strInfo As String = Path.Combine(StubsData, "site", "www.velsavio.example", "downloads", "update_info3.txt")
        Dim strInstaller As String = Path.Combine(StubsData, "site", "www.velsavio.example", "downloads", "installer.exe")
        Dim strRecord As String = Path.Combine(StubsData, "installer.txt")
        Dim strShipped As String = File.ReadAllText(strInfo)
        ' The running program is the test runner: the update site offers a version of it.
        Dim strProgram As String = Application.ExecutablePath
        Dim myVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(strProgram)
        ' offer writes a section named after the running program. It keeps that program's minor
        ' part and sets the major, build and revision parts, so each case changes only the parts
        ' it concerns.
        Dim offer = Sub(intMajor As Integer, intBuild As Integer, intRevision As Integer) File.WriteAllLines(strInfo, {
            "[Application_" & Path.GetFileNameWithoutExtension(strProgram) & "]", "Name=Test", "InstallFile=installer.exe",
            "Available_Version=" & intMajor & "." & myVersion.ProductMinorPart & "." & intBuild & "." & intRevision})
        File.Delete(strRecord)
        Try
            Dim myForm As Form1 = Nothing
            OnUi(Sub() myForm = MainForm())
            ' The build outranks the revision: a lower build with a higher revision is older.
            For Each intOffer() As Integer In {({0, 0}), ({-1, 1})}
                ' Offsets {0,0} give the same version, and {-1,1} a lower build with a higher
                ' revision. Both must answer with one "No update available" box.
                offer(myVersion.ProductMajorPart, myVersion.ProductBuildPart + intOffer(0), myVersion.ProductPrivatePart + intOffer(1))
                Assert.Equal({Path.GetFileNameWithoutExtension(strProgram) & ", manual check for update: No update available"},
                             Answering(Sub() myForm.CheckForUpdateToolStripMenuItem.PerformClick()))
            Next
            ' A major part one higher is newer, so no box appears and the installer is started.
            ' Its record line must end with the program's path.
            offer(myVersion.ProductMajorPart + 1, myVersion.ProductBuildPart, myVersion.ProductPrivatePart)
            Assert.Empty(Answering(Sub() myForm.CheckForUpdateToolStripMenuItem.PerformClick()))
            Assert.True(WaitFor(Function() File.Exists(strRecord)))
            Assert.EndsWith(" " & strProgram, Assert.Single(File.ReadAllLines(strRecord)))
            ' The installer comes over HTTPS.
            Assert.Contains("200 https://www.velsavio.example/downloads/installer.exe", File.ReadAllText(Path.Combine(StubsData, "webstubs.log")))

            ' A failed download is reported, and no installer is started.
            File.Move(strInstaller, strInstaller & ".away")
            ' The installer file has been moved away, so the download fails. The record is deleted
            ' so that any new start would show up.
            File.Delete(strRecord)
            Assert.StartsWith("Manual check for update: An error occurred: " & vbCrLf & "Error accessing https://www.velsavio.example/downloads/installer.exe",
                              Assert.Single(Answering(Sub() myForm.CheckForUpdateToolStripMenuItem.PerformClick())))
            ' The one-second pause gives a started installer time to write its record before the
            ' check that none exists.
            Threading.Thread.Sleep(1000)
            Assert.False(File.Exists(strRecord))
        Finally
            File.WriteAllText(strInfo, strShipped)
            ' The installer is moved back only if it was moved, so the Finally block also works
            ' when an earlier assertion failed.
            If File.Exists(strInstaller & ".away") Then File.Move(strInstaller & ".away", strInstaller)
        End Try
    End Sub

End Class
