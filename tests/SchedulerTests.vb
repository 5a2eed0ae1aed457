''' <summary>
''' The monitors' rules in do_monitor and the minute tick that runs them and the periodic reports.
''' The readings come from a PROCESS monitor that counts the test's own sleeping processes.
''' </summary>
Public Class SchedulerTests
    Implements IDisposable

    ''' <summary>
    ''' Both the PROCESS monitor and this test count the sleepers by this process name, so no other
    ''' process should carry it.
    ''' </summary>
    Private Const SLEEPER As String = "montestsleeper"
    Private ReadOnly strSleeper As String = Path.Combine(Path.GetTempPath(), SLEEPER)
    Private ReadOnly mySleepers As New List(Of Process)

    Public Sub New()
        ' /bin/sleep is copied under that name once, so these processes count apart from any other
        ' sleep; later runs reuse the copy.
        If Not File.Exists(strSleeper) Then Process.Start("cp", "/bin/sleep " & strSleeper).WaitForExit()
    End Sub

    ''' <summary>Makes the number of running sleepers intCount.</summary>
    Private Sub Sleepers(ByVal intCount As Integer)
        ' Starts new sleepers or kills the oldest until intCount of this list run; WaitForExit
        ' makes sure a killed one is gone before the count below.
        Do While mySleepers.Count < intCount
            mySleepers.Add(Process.Start(strSleeper, "300"))
        Loop
        Do While mySleepers.Count > intCount
            mySleepers(0).Kill()
            mySleepers(0).WaitForExit()
            mySleepers.RemoveAt(0)
        Loop
        ' The count is system-wide by name, so another process under that name makes this fail.
        Assert.True(WaitFor(Function() Process.GetProcessesByName(SLEEPER).Length = intCount))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test, so no sleeper outlives the test that started it.
        Sleepers(0)
    End Sub

    ' The status of one monitor after each reading, with "!" where the state changed.
    <Theory>
    <InlineData(2, 3, 1, "1,2,3,1", "0!,1!,2!,0!")>
    <InlineData(2, 1, 1, "3,2,1", "0!,1!,2!")>
    <InlineData(-1, 1, 1, "1,0,2,1", "0!,2!,2,0!")>
    <InlineData(0, 0, 1, "0,1,1", "2!,0!,0")>
    <InlineData(2, 3, 2, "3,3,1", "-1,2!,2")>
    <InlineData(2, 3, 2, "2,3", "-1,1!")>
    Public Sub DoMonitor_TakesTheStatusByScaleAndRepeatCount(ByVal intWarning As Integer, ByVal intCritical As Integer, ByVal intRepeats As Integer,
                                                             ByVal strCounts As String, ByVal strStatuses As String)
        ' Rising scale (warning < critical), falling scale (warning > critical), critical only
        ' (warning -1: any other reading is an error), warning = critical (that reading is an error),
        ' and the repeats a status needs, where a critical reading can complete the warning count.
        Dim myMonitors As New clsOS_Performance
        myMonitors.define_monitor(1, intRepeats, "Sleepers", "PROCESS", SLEEPER, "x", intWarning, intCritical, "OK", "missing")
        myMonitors.start_monitors()
        Dim strSeen As New List(Of String)
        Dim intMinute As Integer = 0
        For Each strCount As String In strCounts.Split(","c)
            Sleepers(CInt(strCount))
            intMinute += 1
            myMonitors.do_monitor(intMinute)
            ' After every reading the monitor set's flag and monitor 1's own flag must agree.
            Assert.Equal(myMonitors.monitor_StateChanged, myMonitors.monitor_statechanged(1))
            ' For example, warning 2, critical 3, one repeat: readings 1,2,3,1 give 0,1,2,0, each
            ' a change; with two repeats, readings 3,3,1 give -1 (too few readings yet), then 2,
            ' and one reading of 1 keeps 2.
            strSeen.Add(myMonitors(1) & If(myMonitors.monitor_StateChanged, "!", ""))
        Next
        Assert.Equal(strStatuses, String.Join(",", strSeen))
    End Sub

    <Fact>
    Public Sub MinuteTick_SendsAStateChangeWithItsSeverity_AndRedrawsTheList()
        Dim intBefore As Integer = WebRecords().Length
        Try
            OnUi(Sub()
                     Dim myForm As Form1 = MainForm()
                     ' The profile is replaced, through the same command lines a profile file
                     ' holds, by one PROCESS monitor that errs on any count but 1; Finally reloads
                     ' the profile with read_params.
                     cli_main("MONITOR STOP", 1)
                     cli_main("MONITOR CLEAR", 2)
                     cli_main("MONITOR ADD PROCESS NAME=Sleepers INSTANCE=" & SLEEPER & " WARNING=-1 ERROR=1 INTERVAL=1 REPEATCOUNT=1", 3)
                     cli_main("MONITOR START", 4)
                     Sleepers(1)
                     ' The tick handler is raised directly, so a minute passes without waiting for
                     ' the timer.
                     Raise(myForm, "tmrEveryMinute_Tick")
                     Assert.Equal("Sleepers " & SLEEPER & " 1x OK", myForm.rtbMonitorStatus.Text.Trim())
                     Sleepers(0)
                     Raise(myForm, "tmrEveryMinute_Tick")
                     Assert.Equal("Sleepers " & SLEEPER & " 0x process missing", myForm.rtbMonitorStatus.Text.Trim())
                     Assert.Contains("highest severity = Error", myForm.rtbOverallStatus.Text)
                 End Sub)
            ' The stub logger stores station, date and time, severity and status per tab-separated
            ' line; fields 0, 2 and 3 are kept for state changes only.
            Dim strSent() As String = WebRecords().Skip(intBefore).Select(Function(strRecord) strRecord.Split(CChar(vbTab))).
                Where(Function(strField) strField(3).StartsWith("OS State Change")).Select(Function(strField) strField(0) & " " & strField(2) & " " & strField(3)).ToArray()
            Assert.Equal({"TST01 I OS State Change  Sleepers " & SLEEPER & " 1x OK",
                          "TST01 E OS State Change  Sleepers " & SLEEPER & " 0x process missing"}, strSent)
        Finally
            OnUi(Sub() read_params())
        End Try
    End Sub

    <Fact>
    Public Sub MinuteTick_ACountdownAtZeroDoesItsWork_AndStartsAgainFromItsInterval()
        Dim strMailbox As String = Path.Combine(StubsData, "mail", "new")
        Dim intMails As Integer = Directory.GetFiles(strMailbox).Length
        Dim intBefore As Integer = WebRecords().Length
        Dim mySaved As Scheduler_Struct
        OnUi(Sub()
                 Dim myForm As Form1 = MainForm()
                 mySaved = Scheduler
                 Try
                     ' At 1, this tick brings each countdown to zero, so all three do their work
                     ' and start again: web logger at 10, mail at SendMailEvery (7), station info
                     ' at 15.
                     Scheduler.TimeToWebLogger = 1
                     Scheduler.TimeToSendMail = 1
                     Scheduler.TimeToSendInfo = 1
                     Scheduler.SendMailEvery = 7
                     StationInfo.Callsign = "PA9CNT"
                     Raise(myForm, "tmrEveryMinute_Tick")
                     Assert.Equal(10, Scheduler.TimeToWebLogger)
                     Assert.Equal(7, Scheduler.TimeToSendMail)
                     Assert.Equal(15, Scheduler.TimeToSendInfo)
                     ' A countdown above zero only drops by one, 10 to 9.
                     Raise(myForm, "tmrEveryMinute_Tick")
                     Assert.Equal(9, Scheduler.TimeToWebLogger)
                     ' The station info sent when its countdown reached zero carries the changed
                     ' callsign.
                     Assert.Contains("callsign=PA9CNT", File.ReadAllLines(Path.Combine(StubsData, "weblogger", "stations", "TST01.txt")))
                 Finally
                     ' The old schedule and callsign are restored and sent again, so the stub's
                     ' station file holds the usual callsign for later tests.
                     Scheduler = mySaved
                     StationInfo.Callsign = "PA0TST"
                     WebSendInfo()
                 End Try
             End Sub)
        ' The full report reads "OS Monitor  " and its monitors; "OS Monitor started" is the program's start.
        Assert.Contains(WebRecords().Skip(intBefore), Function(strRecord) strRecord.Contains(vbTab & "OS Monitor  "))
        ' The mail is checked after the UI work, waiting for one new file in the mailbox.
        Assert.True(WaitFor(Function() Directory.GetFiles(strMailbox).Length = intMails + 1))
    End Sub

End Class
