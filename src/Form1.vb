''' <summary>
''' Main monitoring window: it wires three timers to a shared performance object (`myPerformance`)
''' and a shared `Scheduler`, and its menus open settings forms, folders and the web site. Each
''' second it advances the uptime and counts down to a single automatic update check. Each minute it
''' runs the monitors, sends their results when they change, redraws the overall and per-monitor
''' status boxes, and counts down the periodic web-log, mail and info sends. `init_app` runs on load
''' before the form is shown, and `exit_app` is called from closing, disposal and the Exit menu
''' item.
''' </summary>
Public Class Form1

    Public Sub New()
        InitializeComponent()
        ' The minute timer has no Handles clause, so this line is its only link to
        ' `tmrEveryMinute_Tick`; without it no monitors run, no status is redrawn and no periodic
        ' send happens.
        AddHandler tmrEveryMinute.Tick, AddressOf tmrEveryMinute_Tick
    End Sub

    Private Sub Form1_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
    End Sub


    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        exit_app()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        exit_app()
    End Sub


    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' `init_app` runs before `Show`, so whatever it sets up already exists when the window
        ' first appears.
        init_app()
        Me.Show()
    End Sub


    Private Sub tmrEmail_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CheckForUpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdateToolStripMenuItem.Click
        check4update(True)
    End Sub

    Private Sub ProbleemoplosingsinformatieToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProbleemoplosingsinformatieToolStripMenuItem.Click

        Dim strMsg As String

        ' Builds a multi-line troubleshooting text from the OS name and version, the startup
        ' folder, the app data folder and the configuration file path.
        strMsg = "Operating System = " & GetOSName() & ", Version " & GetOSVersion()
        strMsg = strMsg & ControlChars.CrLf & "Program Path = " & Application.StartupPath
        strMsg = strMsg & ControlChars.CrLf & "App Data Path = " & cThisApp.strAppDataPath
        strMsg = strMsg & ControlChars.CrLf & "Configuration file = " & cThisApp.strIniFilePath

        MsgBox(strMsg, MsgBoxStyle.MsgBoxSetForeground, cThisApp.strTitle & " Probleemoplossingsinformatie")
    End Sub


    Sub display_general()
        Dim intCount As Integer
        Dim strSeverity As String
        rtbOverallStatus.Clear()

        ' The monitor count and the highest severity both come from `myPerformance`, so this
        ' summary matches whatever the last `do_monitor` call left there.
        intCount = myPerformance.monitor_count

        ' Severity codes run from -1 to 2. Any other value is shown as asterisks rather than
        ' raising an error.
        Select Case myPerformance.monitor_highest_severity
            Case -1
                strSeverity = "Unknown"
            Case 0
                strSeverity = "Normal"
            Case 1
                strSeverity = "Warning"
            Case 2
                strSeverity = "Error"
            Case Else
                strSeverity = "*******"
        End Select

        rtbOverallStatus.AppendText("Overview of monitoring stationname '" & StationInfo.StationCode & "'" & ControlChars.CrLf &
                                    "ProfileName=" & myPerformance.ProfileName & " Version " & myPerformance.ProfileVersion & ControlChars.CrLf &
                                    intCount & " monitors, highest severity = " & strSeverity)
    End Sub

    Sub display_monitors()
        Dim intCount As Integer
        Dim i As Integer

        rtbMonitorStatus.Clear()

        ' When the count is zero the box stays cleared and no lines are written.
        intCount = myPerformance.monitor_count

        If intCount > 0 Then


            ' Monitors are indexed from 1 up to `monitor_count`, both in the default property
            ' `myPerformance(i)` and in `get_monitor_status_text(i)`.
            For i = 1 To intCount
                ' The background colour is set before the text is appended, so the new line gets
                ' that colour. A code outside -1 to 2 keeps the colour used for the previous line.
                Select Case myPerformance(i)
                    Case -1 : rtbMonitorStatus.SelectionBackColor = Color.Gray
                    Case 0 : rtbMonitorStatus.SelectionBackColor = Color.LightGreen
                    Case 1 : rtbMonitorStatus.SelectionBackColor = Color.Orange
                    Case 2 : rtbMonitorStatus.SelectionBackColor = Color.OrangeRed
                End Select
                rtbMonitorStatus.AppendText(myPerformance.get_monitor_status_text(i) & ControlChars.CrLf)
            Next

        End If

    End Sub

    Private Sub WebInfoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WebInfoToolStripMenuItem.Click
        Dim strMsg As String

        strMsg = "Status text= " & InternetStatus.StatusText & ControlChars.CrLf &
        "Register : " & InternetStatus.strRegisterStatus & ControlChars.CrLf &
        "Log status : " & InternetStatus.strLogStatus & ControlChars.CrLf &
        "Command status : " & InternetStatus.strCommandStatus & ControlChars.CrLf

        If cThisApp.webProtocol = "https://" Then
            strMsg = strMsg & "HTTPS"
        Else
            strMsg = strMsg & "HTTP"
        End If

        strMsg = strMsg & " Send : " & InternetStatus.intHTTPSend &
             ", Failed : " & InternetStatus.intHTTPFailed &
             ControlChars.CrLf & "SMTP Send : " & InternetStatus.intSMTPSend &
             ", Failed : " & InternetStatus.intSMTPFailed &
             ", Error : " & InternetStatus.strSMTPErrorMessage

        MsgBox(strMsg, MsgBoxStyle.Information, cThisApp.strTitle)
    End Sub

    Private Sub CheckForUpdateToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdateToolStripMenuItem.Click

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click

        exit_app()

    End Sub

    Private Sub StartAtLogonToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartAtLogonToolStripMenuItem.Click
        ' The checkmark is flipped first and then the matching add or remove routine runs, so the
        ' menu state tracks the last action taken from this item.
        With StartAtLogonToolStripMenuItem
            If .Checked = True Then
                .Checked = False
                RemoveRunAtStartup()
            Else
                .Checked = True
                AddRunAtStartup()
            End If
        End With

    End Sub

    Private Sub tmrEverySecond_Tick(sender As Object, e As EventArgs) Handles tmrEverySecond.Tick

        myPerformance.Tick()    ' add one second to the uptime

        ' display performance information
        ToolStripStatusLabel3.Text = "App Uptime " & myPerformance.AppUptimeString


        ' only check automatic once
        Scheduler.CheckForUpdateAfterStartup -= 1

        If Scheduler.CheckForUpdateAfterStartup = 0 Then
            check4update(False)
        ElseIf Scheduler.CheckForUpdateAfterStartup < 0 Then
            ' Below zero the counter is clamped back to -1. The next tick takes it to -2 and back
            ' to -1 again, so it never returns to 0 and the check does not repeat.
            Scheduler.CheckForUpdateAfterStartup = -1
        End If

    End Sub

    Private Sub EmailSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailSettingsToolStripMenuItem.Click
        frmEmailSettings.Show()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub MonitorSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonitorSettingsToolStripMenuItem.Click
        frmListProfile.Show()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)      ' clear monitors button
        Debug.Print(" Clear Monitors returns : " & myPerformance.clear_monitors())

    End Sub

    Private Sub tmrEvery10Seconds_Tick(sender As Object, e As EventArgs) Handles tmrEvery10Seconds.Tick

    End Sub

    ''' <summary>
    ''' Runs the monitors each minute, reports their state changes, redraws the window and counts the
    ''' periodic reports down.
    ''' </summary>
    Private Sub tmrEveryMinute_Tick(sender As Object, e As EventArgs)
        ' The minute counter is advanced before `do_monitor` receives it, so the first tick passes
        ' 1.
        Scheduler.Minute += 1
        myPerformance.do_monitor(Scheduler.Minute)
        ' A state change sends the monitor results at once, passing True. The periodic send
        ' further down passes False.
        If myPerformance.monitor_StateChanged Then websend_monitors(True)
        ' Both displays are redrawn after `do_monitor`, so they show this minute's results.
        display_general()
        display_monitors()

        ' Each countdown is a separate `Scheduler` field passed ByRef, so `CountDown` updates the
        ' stored value for the next minute.
        If CountDown(Scheduler.TimeToWebLogger, Scheduler.WebLoggerEvery) Then websend_monitors(False)
        If CountDown(Scheduler.TimeToSendMail, Scheduler.SendMailEvery) Then do_sendmail()
        If CountDown(Scheduler.TimeToSendInfo, Scheduler.SendInfoEvery) Then WebSendInfo()
    End Sub

    ''' <summary>
    ''' Counts a countdown of minutes down by one. At zero it starts again from its interval and
    ''' returns True.
    ''' </summary>
    Private Function CountDown(ByRef lngTimeTo As Long, ByVal intEvery As Integer) As Boolean
        ' Worked example: with `lngTimeTo` at 1 and `intEvery` at 15, the value drops to 0, is
        ' reset to 15 and True is returned. The next firing is then 15 minutes later.
        lngTimeTo -= 1
        ' When `intEvery` is zero or negative, the reset value is never above zero after the next
        ' decrement, so the action fires every minute.
        If lngTimeTo > 0 Then Return False
        lngTimeTo = intEvery
        Return True
    End Function

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' start monitors
        myPerformance.start_monitors()
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs)
        ' test for richtext box colors
        Dim c As Color
        c = Color.Orange
        Debug.Print(c.ToString)

        With rtbMonitorStatus
            .BackColor = Color.Azure
            .AppendText("regel 1")
            .AppendText(ControlChars.CrLf & "regel 2")
            .SelectionColor = Color.Green
            .SelectionBackColor = Color.Orange
            .AppendText(ControlChars.CrLf & "regel 3")
        End With


    End Sub

    Private Sub CheckReloadProfileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CheckReloadProfileToolStripMenuItem.Click
        read_params_web()
    End Sub

    Private Sub GotoWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GotoWebsiteToolStripMenuItem.Click

        Dim myUrl As String

        myUrl = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath
        Try
            ' `Process.Start` with a URL opens it in the default browser. Any exception is caught
            ' and reported to the user instead of ending the program.
            System.Diagnostics.Process.Start(myUrl)

        Catch ex As Exception
            MsgBox("Error starting webbrowser for " & myUrl, MsgBoxStyle.Exclamation, cThisApp.strTitle)
        End Try

    End Sub

    Private Sub OpenLogfileFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLogfileFolderToolStripMenuItem.Click
        Try
            ' Explorer is started with the logfile folder as its argument. Failures show the
            ' folder path and the exception message.
            System.Diagnostics.Process.Start("explorer.exe", cThisApp.strLogfileFolder)
        Catch ex As Exception
            MsgBox("Can not open the logfile folder : " & cThisApp.strLogfileFolder & ControlChars.CrLf &
                ex.Message, MsgBoxStyle.Critical, cThisApp.strTitle & " , Error")
        End Try
    End Sub

    Private Sub OpenSettingsFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenSettingsFolderToolStripMenuItem.Click
        Try
            ' Works like the logfile folder item, using the settings folder path instead.
            System.Diagnostics.Process.Start("explorer.exe", cThisApp.strSettingsFolder)
        Catch ex As Exception
            MsgBox("Can not open the settings folder : " & cThisApp.strSettingsFolder & ControlChars.CrLf &
                ex.Message, MsgBoxStyle.Critical, cThisApp.strTitle & " , Error")
        End Try
    End Sub

    Private Sub UTCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UTCToolStripMenuItem.Click
        Dim strMsg As String

        ' Shows the time zone name, whether daylight saving time is in effect, and the UTC offset
        ' in seconds.
        strMsg = "Name " & Name_Timezone() & ControlChars.CrLf &
        "DST " & Is_DST() & ControlChars.CrLf &
        "UTC offset(seconds): " & UTC_Offset_seconds()

        MsgBox(strMsg, MsgBoxStyle.Information, "Timezone information")
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub
End Class
