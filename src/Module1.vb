''' <summary>
''' Holds the shared state and helper routines of a station monitoring app: module-level structures
''' carry station, e-mail, scheduler, alarm and path settings that the main form and other code read
''' and write directly. init_app is the start-up path: it derives the app-data and ini paths, loads
''' the ini file into the structures, seeds the scheduler countdowns, resets the internet counters,
''' sends an info message, calls read_params, refreshes the form and starts its timers. exit_app
''' writes the same settings back before ending the process, and both ini routines depend on
''' init_app having set cThisApp.strIniFilePath first. Other routines manage the per-user Windows
''' Run entry, report the OS and time zone, e-mail a status report, and turn monitor definitions
''' into "MONITOR ADD" command lines for cli_main.
''' </summary>
Module Module1
    Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)
    ''' <summary>
    ''' Both helper objects are created when the module is first used and live for the whole run, so
    ''' monitor definitions and mail state persist between timer ticks.
    ''' </summary>
    Public myPerformance As New clsOS_Performance
    Public myEmail As New clsEmail
    ''' <summary>
    ''' These structures are value types held in module fields, so the With blocks below change the
    ''' shared copy in place; copying one into a local variable and editing it would leave the
    ''' module field unchanged.
    ''' </summary>
    Public Scheduler As Scheduler_Struct
    Public RemoteCommand As RemoteCommand_Struct
    Public StationInfo As StationInfo_Struct
    Public cThisApp As ThisApp
    Public AppEnvironment As AppEnvironment_Struct
    Public Email As Email_Struct
    Public AlarmStatus As Alarm_Struct

    ' ################## WINDOWS AUTOSTART PROCEDURES ##################

    Public Function RunAtStartup() As String
        ' The entry lives under HKEY_CURRENT_USER, so the app starts only when this Windows user
        ' logs on. If the key or value is absent, GetValue yields Nothing, which VB string
        ' comparison treats as equal to "", so init_app's <> "" test reads that as "not set".
        Dim RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        Dim ValueName As String = "VELSAVIO Monitor"
        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & RunKey, ValueName, Nothing)
    End Function

    Public Sub AddRunAtStartup()
        Dim RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        Dim ValueName As String = "VELSAVIO Monitor"
        ' The trailing " Boot" argument is what StartedAtLogon looks for, so a start from this Run
        ' entry can be told apart from a manual start.
        Dim Value As String = Application.ExecutablePath & " Boot"
        ' SetValue creates the Run key if it does not exist and overwrites any earlier value of
        ' the same name.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\" & RunKey, ValueName, Value)
    End Sub

    Public Sub RemoveRunAtStartup()
        Dim RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        Dim ValueName As String = "VELSAVIO Monitor"
        Dim rkRunKey As Microsoft.Win32.RegistryKey = _
       My.Computer.Registry.CurrentUser.OpenSubKey(RunKey, True)
        If Not rkRunKey Is Nothing Then
            Try
                ' DeleteValue throws when the value is not there, so removing an entry that was
                ' never added is harmless.
                rkRunKey.DeleteValue(ValueName)
            Catch exc As Exception
                ' Got an exception -- assume it didn't exist.
            End Try
            rkRunKey.Close()
        End If
    End Sub

    Public Function StartedAtLogon() As Boolean
        Dim arg As String
        StartedAtLogon = False
        ' GetCommandLineArgs also includes the program path as its first element, so the loop
        ' scans that too. UCase makes the match case-insensitive ("boot", "Boot" and "BOOT" all
        ' count), and any argument in any position sets the result.
        For Each arg In Environment.GetCommandLineArgs
            Debug.Print("command line args : " & arg)
            If UCase(arg) = "BOOT" Then
                Debug.Print("BOOT optie")
                StartedAtLogon = True
            End If
        Next arg
    End Function

    ' ################## END OF AUTO RUN PROCEDURES ##################

    Public Sub exit_app()
        ' Settings are saved before End because End stops the process at once, so nothing after it
        ' and no form closing handlers get a chance to save them.
        Ini_Write()
        Log("Closing App " & cThisApp.strTitle)
        End
    End Sub

    ' ################## SETTINGS (ini file at cThisApp.strIniFilePath) ##################

    ''' <summary>
    ''' Reads the station, web logger, e-mail and scheduler settings. An absent file or key gives
    ''' the default, and the start goes on.
    ''' </summary>
    Public Sub Ini_Read_part1()
        ' Relies on init_app having set strIniFilePath before this call; with an empty path the
        ' IniFile would not point at the app's settings file.
        Dim myIni As New IniFile(cThisApp.strIniFilePath)
        With StationInfo
            .Callsign = myIni.GetString("StationInfo", "Callsign", "")
            .MH_Locator = myIni.GetString("StationInfo", "MH_Locator", "")
            .QRG = myIni.GetString("StationInfo", "QRG", "")
            .PHG = myIni.GetString("StationInfo", "PHG", "")
            .StreetAddress = myIni.GetString("StationInfo", "StreetAddress", "")
            .ContactInfo = myIni.GetString("StationInfo", "ContactInfo", "")
            .Frequency = myIni.GetString("StationInfo", "Frequency", "")
            .StationCode = myIni.GetString("StationInfo", "StationCode", "")
            ' Any nonzero integer counts as True; Ini_Write stores it back as 1 or 0, so a value
            ' such as 5 becomes 1 after the next save.
            .IsRMSRelay = myIni.GetInteger("StationInfo", "IsRMSRelay", 0) <> 0
        End With
        AppEnvironment.strHostWebLogger = myIni.GetString("AppEnvironment", "HostWebLogger", "")
        AppEnvironment.strWebLoggerPath = myIni.GetString("AppEnvironment", "WebLoggerPath", "")
        With Email
            .AddressFrom = myIni.GetString("Email", "AddressFrom", "")
            .SMTP = myIni.GetString("Email", "SMTP", "")
            .AddressTo = myIni.GetString("Email", "AddressTo", "")
            .AddressCc = myIni.GetString("Email", "AddressCc", "")
            .SubjectPrefix = myIni.GetString("Email", "SubjectPrefix", "")
            .Username = myIni.GetString("Email", "Username", "")
            .Password = myIni.GetString("Email", "Password", "")
        End With
        ' Intervals in minutes.
        Scheduler.SendMailEvery = myIni.GetInteger("Scheduler", "SendMailEvery", 1440)
        ' Defaults in minutes: 1440 gives a mail once a day, 60 a web log entry every hour, 15 an
        ' info message every quarter hour.
        Scheduler.WebLoggerEvery = myIni.GetInteger("Scheduler", "WebLoggerEvery", 60)
        Scheduler.SendInfoEvery = myIni.GetInteger("Scheduler", "SendInfoEvery", 15)
    End Sub

    ''' <summary>
    ''' Writes back the settings that Ini_Read_part1 reads. Writing twice writes the same values.
    ''' </summary>
    Public Sub Ini_Write()
        ' Writes the same sections and keys that Ini_Read_part1 reads, so a read followed by a
        ' write round-trips them. ProfileName, ProfileVersion and the other AppEnvironment fields
        ' are not stored here.
        Dim myIni As New IniFile(cThisApp.strIniFilePath)
        With StationInfo
            myIni.WriteString("StationInfo", "Callsign", .Callsign)
            myIni.WriteString("StationInfo", "MH_Locator", .MH_Locator)
            myIni.WriteString("StationInfo", "QRG", .QRG)
            myIni.WriteString("StationInfo", "PHG", .PHG)
            myIni.WriteString("StationInfo", "StreetAddress", .StreetAddress)
            myIni.WriteString("StationInfo", "ContactInfo", .ContactInfo)
            myIni.WriteString("StationInfo", "Frequency", .Frequency)
            myIni.WriteString("StationInfo", "StationCode", .StationCode)
            ' Booleans are stored as 1 or 0 to match the GetInteger <> 0 test used when reading.
            myIni.WriteInteger("StationInfo", "IsRMSRelay", If(.IsRMSRelay, 1, 0))
        End With
        myIni.WriteString("AppEnvironment", "HostWebLogger", AppEnvironment.strHostWebLogger)
        myIni.WriteString("AppEnvironment", "WebLoggerPath", AppEnvironment.strWebLoggerPath)
        With Email
            myIni.WriteString("Email", "AddressFrom", .AddressFrom)
            myIni.WriteString("Email", "SMTP", .SMTP)
            myIni.WriteString("Email", "AddressTo", .AddressTo)
            myIni.WriteString("Email", "AddressCc", .AddressCc)
            myIni.WriteString("Email", "SubjectPrefix", .SubjectPrefix)
            myIni.WriteString("Email", "Username", .Username)
            myIni.WriteString("Email", "Password", .Password)
        End With
        myIni.WriteInteger("Scheduler", "SendMailEvery", Scheduler.SendMailEvery)
        myIni.WriteInteger("Scheduler", "WebLoggerEvery", Scheduler.WebLoggerEvery)
        myIni.WriteInteger("Scheduler", "SendInfoEvery", Scheduler.SendInfoEvery)
    End Sub


    Public Function InRange(ByVal strCardIDs As String, intChannel As Integer, _
                            intLower As Integer, intUpper As Integer) As Boolean
        ' strCardIDs is a string with semicolon separated card IDs (e.g 0;1;2)
        ' typical call : InRange("0;1", 12, 1, 3)
        ' returns true if channel 12 on card 0 or 1 is between 1 and 3
        ' card number and monitor card channel in semicolon separated format instead to numbers
        InRange = False
        Dim cardID_ary() As String
        Dim strCardID As String
        Dim intCard As Integer
        Dim intSingleChannel As Integer
        ' An empty strCardIDs splits into one empty element, which Val turns into card 0, so the
        ' channel is then tested as is.
        cardID_ary = Split(strCardIDs, ";")
        For Each strCardID In cardID_ary
            intCard = Val(strCardID)
            ' Each card covers ten channel numbers. Worked call InRange("0;1", 12, 1, 3): card 0
            ' gives 12 - 0 = 12, which is outside 1..3; card 1 gives 12 - 10 = 2, which is inside,
            ' so the result is True.
            intSingleChannel = intChannel - (intCard * 10)
            ' Both limits are inclusive. The loop stops at the first card that matches; if none
            ' match, the result stays False.
            If intSingleChannel >= intLower And intSingleChannel <= intUpper Then
                ' waarde binnen range
                InRange = True
                Exit For
            End If
        Next
    End Function

    Public Sub check4update(Optional ByVal blnInteractive As Boolean = False)
        Dim myUpdater As New clsUpdate
        myUpdater.AppPath = Windows.Forms.Application.ExecutablePath
        myUpdater.DownloadURL = "https://www.velsavio.example/downloads"
        ' Interactive is passed straight to the updater, so the same routine serves both a silent
        ' scheduled check and a check started by the user.
        myUpdater.Interactive = blnInteractive
        myUpdater.Process()
    End Sub

    Public Function getAppDataPath() As String
        'get path for appdata on windows versions : vista, win7 van 32 and 64 bit
        'windows, app meta data V2
        Dim AppDataPath As String
        ' AllUsersApplicationData returns a shared folder that already ends in company, product
        ' and version subfolders.
        AppDataPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
        ' GetDirectoryName drops the last folder, the version one, so the ini file and logs stay
        ' in the same place after the program is updated.
        AppDataPath = System.IO.Path.GetDirectoryName(AppDataPath) ' vista compensation
        Return AppDataPath
    End Function

    Public Function getVersion() As String
        Dim ver As String = "Failed"
        Dim myOS As OperatingSystem = System.Environment.OSVersion
        ' Platform 1 is Win32Windows (the 95/98/Me family) and 2 is Win32NT. Any other platform,
        ' or an unmatched version inside either branch, leaves the initial "Failed".
        Select Case myOS.Platform
            ' Win 95/98/ME/NT4 -----------------------------------------------------
            Case 1

                ' In the 95 family the minor number tells the release apart: 0 for 95, 10 for 98,
                ' 90 for Me.
                Select Case myOS.Version.Minor
                    Case 0
                        ver = "Windows 95"
                        Exit Select
                    Case 10
                        Select Case myOS.Version.Revision.ToString
                            Case "2222A"
                                ver = "Windows 98 Second Edition"
                                Exit Select
                            Case Else
                                ver = "Windows 98"
                                Exit Select
                        End Select
                    Case 90
                        ver = "Windows Me"
                        Exit Select
                End Select
                Exit Select
                ' Win NT/2000/XP 3/4/5 ------------------------------------------------
            Case 2

                ' Only NT major versions 3 to 5 get a name here; major 6 and later fall to Case
                ' Else and return "Failed". GetOSName covers those.
                Select Case myOS.Version.Major
                    Case 3
                        ver = "Windows NT 3.51"
                        Exit Select
                    Case 4
                        ver = "Windows NT 4.0"
                        Exit Select
                    Case 5
                        Select Case myOS.Version.Minor
                            Case 0
                                ver = "Windows 2000"
                                Exit Select
                            Case 1
                                ver = "Windows XP"
                                Exit Select
                            Case 2
                                ver = "Windows Server 2003"
                                Exit Select
                        End Select
                        Exit Select
                    Case Else
                        ver = "Failed"
                        Exit Select
                End Select
                ' Unsupported OS --------------------------------------------------------
                Exit Select
        End Select
        ' Clearing myOS has no effect on the result; ver already holds the name.
        myOS = Nothing

        Return ver
    End Function

    Public Function GetOSName() As String
        Dim strOsName As String = "Unknown"
        ' Returns a short name followed by the service pack text. For example, NT major 5 minor 1
        ' with "Service Pack 3" gives "WinXP Service Pack 3"; with no service pack the result ends
        ' in a single space.
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32S
                strOsName = "Win 3.1"
                ' Win32S returns early, so its name is the only one without the service pack
                ' suffix.
                Return strOsName
            Case PlatformID.Win32Windows
                Select Case Environment.OSVersion.Version.Minor
                    Case 0
                        strOsName = "Win95"
                    Case 10
                        strOsName = "Win98"
                    Case 90
                        strOsName = "WinME"
                    Case Else
                        strOsName = "Unknown"
                End Select
            Case PlatformID.Win32NT
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        strOsName = "NT 3.51"
                    Case 4
                        strOsName = "NT 4.0"
                    Case 5
                        ' A major 5 or 6 version with an unlisted minor number keeps the starting
                        ' value "Unknown". A later NT major falls to Case Else and also gives
                        ' "Unknown".
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                strOsName = "Win2000"
                            Case 1
                                strOsName = "WinXP"
                            Case 2
                                strOsName = "Win2003"
                        End Select
                    Case 6
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                strOsName = "Vista/Win2008Server"
                            Case 1
                                strOsName = "Windows 7"
                            Case 2
                                strOsName = "Windows 8"
                        End Select
                    Case Else
                        strOsName = "Unknown"
                End Select
            Case Else
                ' Non-Windows platforms report the enum's name, such as "Unix" or "MacOSX".
                strOsName = Environment.OSVersion.Platform.ToString()
        End Select
        strOsName = strOsName & " " & Environment.OSVersion.ServicePack
        Return strOsName
    End Function

    Public Function GetOSVersion() As String
        'Create a string to hold the info.
        Dim os As String = System.Environment.OSVersion.VersionString
        Dim i, major, minor, build, revision As Integer

        ' The platform code in i is not used in the returned string; only the four version parts
        ' are.
        Select Case System.Environment.OSVersion.Platform
            Case PlatformID.Win32Windows
                i = 1
            Case PlatformID.Win32NT
                i = 2
            Case PlatformID.Win32S
                i = 0
            Case PlatformID.WinCE
                i = 3
            Case PlatformID.Unix
                i = 4
            Case PlatformID.MacOSX
                i = 6
            Case PlatformID.Xbox
                i = 5
        End Select

        major = System.Environment.OSVersion.Version.Major
        minor = System.Environment.OSVersion.Version.Minor
        build = System.Environment.OSVersion.Version.Build
        revision = System.Environment.OSVersion.Version.Revision

        ' Joins the four version numbers with dots. For example, major 6, minor 1, build 7601 and
        ' revision 0 give "6.1.7601.0".
        os = major & "." & minor & "." & build & "." & revision

        GetOSVersion = os


    End Function

    Public Sub init_app()
        ' ###################################################################
        cThisApp.strTitle = Windows.Forms.Application.ProductName & " V" & Windows.Forms.Application.ProductVersion
        cThisApp.strLogfileNamePrefix = "Monitor_logfile"
        ' All paths below come from this one folder, so the ini file, log files and settings share
        ' the same directory.
        cThisApp.strAppDataPath = getAppDataPath() ' of : My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
        ' Must be set before Ini_Read_part1 runs, because that routine opens the file at
        ' strIniFilePath.
        cThisApp.strIniFilePath = cThisApp.strAppDataPath & "\" & Application.ProductName & ".ini"
        cThisApp.strLogfileFolder = cThisApp.strAppDataPath
        cThisApp.strSettingsFolder = cThisApp.strAppDataPath
        cThisApp.webProtocol = "https://"
        purge_old_logfiles()
        ' ###################################################################
        If RunAtStartup() <> "" Then
            Form1.StartAtLogonToolStripMenuItem.Checked = True
        Else
            Form1.StartAtLogonToolStripMenuItem.Checked = False
        End If

        Ini_Read_part1()
        ' Each countdown starts at its full interval, so the first mail, web log and info message
        ' wait one whole interval instead of firing at start-up.
        Scheduler.TimeToSendMail = Scheduler.SendMailEvery
        Scheduler.TimeToWebLogger = Scheduler.WebLoggerEvery
        Scheduler.TimeToSendInfo = Scheduler.SendInfoEvery
        Scheduler.CheckForUpdateAfterStartup = 20
        ' The update check starts at 1, so it comes due soon after start-up.
        Scheduler.CheckForUpdateEvery = 1 ' gives some time to complete the start up procedure
        Scheduler.CheckForUpdate = Scheduler.CheckForUpdateEvery

        Form1.Text = cThisApp.strTitle
        InternetStatus.StatusText = "Internet status"
        InternetStatus.blnAllowed = True
        InternetStatus.blnAvailable = True
        InternetStatus.intHTTPSend = 0
        InternetStatus.intHTTPFailed = 0
        InternetStatus.intSMTPSend = 0
        InternetStatus.intSMTPFailed = 0
        InternetStatus.strSMTPErrorMessage = "N/A"

        Form1.ToolStripStatusLabel2.Text = InternetStatus.StatusText
        Form1.ToolStripStatusLabel2.BackColor = Color.MediumBlue

        ' sendToWeblogger is standard true (can be changed by command line option --noweblog
        cThisApp.blnSendToWeblogger = True
        ' This fixed value replaces whatever Ini_Read_part1 loaded for SendInfoEvery. Because
        ' Ini_Write saves the field, 15 is also what gets written back on exit.
        Scheduler.SendInfoEvery = 15
        ' Runs before the certificate check below, because that check reads strRegisterStatus
        ' after this call.
        WebSendInfo()
        ' events are only sent over https, login info is never sent in clear
        If InternetStatus.strRegisterStatus.Contains("The underlying connection was closed: Could not establish trust relationship for the SSL/TLS secure channel") Then
            Log("Web logger certificate could not be validated, events are not sent over http", "Program", "E")
        End If

        Log("App " & cThisApp.strTitle & " started, using " & cThisApp.webProtocol)
        Log(" OS : " & GetOS)

        read_params()


        Form1.display_general()
        Form1.display_monitors()

        ' The timers are enabled only after the settings are read and the monitors are shown, so
        ' their handlers never see unset structures.
        Form1.tmrEverySecond.Interval = 1000
        Form1.tmrEverySecond.Enabled = True
        Form1.tmrEveryMinute.Interval = 60000
        Form1.tmrEveryMinute.Enabled = True
        Form1.tmrEvery10Seconds.Interval = 10000
        Form1.tmrEvery10Seconds.Enabled = True


        Dim lngDowntime As Long
        lngDowntime = myPerformance.GetAppDowntime
        ' Only a positive downtime is logged. App downtime is logged as a warning ("W") and system
        ' downtime as an error ("E").
        If lngDowntime > 0 Then
            Log("App down for " & lngDowntime & " seconds.(" & myPerformance.GetAppDowntimeString & ")", "Program", "W")
        End If

        lngDowntime = myPerformance.GetSysDowntime
        If lngDowntime > 0 Then
            Log("System down for " & lngDowntime & " seconds.(" & myPerformance.GetSysDowntimeString & ")", "Program", "E")
        End If

        ' Every alarm starts cleared at each start-up. blnInternetLinkDown and AutomatedAction are
        ' left as they are.
        AlarmStatus.blnFireAlarm = False
        AlarmStatus.blnTempFatalAlarm = False
        AlarmStatus.blnVoltageHighAlarm = False
        AlarmStatus.blnVoltageLowAlarm = False
        AlarmStatus.blnBatteryOnlyAlarm = False
        AlarmStatus.Description = "No active alarm."
        AlarmStatus.blnAlarmPresent = False
        AlarmStatus.blnAlarmEmailSend = False
    End Sub

    Public Function UTC_Offset_minutes() As Double
        ' All three offset functions read the same offset at the current moment in different
        ' units. For UTC+1 in winter they give 60 minutes, 3600 seconds and 1 hour; during
        ' daylight saving time the offset includes the extra hour.
        Return TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now()).TotalMinutes
    End Function

    Public Function UTC_Offset_seconds() As Double
        Return TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now()).TotalSeconds
    End Function

    Public Function UTC_Offset_hours() As Double
        Return TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now()).TotalHours
    End Function

    Public Function Is_DST() As Boolean
        Return TimeZone.CurrentTimeZone.IsDaylightSavingTime(DateTime.Now())
    End Function

    Public Function Name_Timezone() As String
        ' StandardName is returned even while daylight saving time is active; use Is_DST to tell
        ' the two apart.
        Return TimeZone.CurrentTimeZone.StandardName
    End Function

    Public Sub do_sendmail()
        ' send one log file to an email address
        Dim strTime As String = ""
        Dim strMailBody As String
        Dim strError As String = ""
        Dim strSubject As String = Email.SubjectPrefix & "ERNET Station info from " & StationInfo.StationCode
        ' When an alarm is active, the alert subject replaces the routine subject completely, and
        ' the alarm description goes into the subject line.
        If AlarmStatus.blnAlarmPresent = True Then
            strSubject = Email.SubjectPrefix & " !!! ERNET Station alert from " & StationInfo.StationCode & " " & AlarmStatus.Description & " !!!"
        End If

        strMailBody = get_current_status()


        ' The send counter goes up before the attempt, so intSMTPSend counts attempts and
        ' intSMTPFailed counts the failed subset of them.
        InternetStatus.intSMTPSend = InternetStatus.intSMTPSend + 1
        If Not (myEmail.SendMail(Email.Username, Email.Password, Email.AddressFrom, Email.SMTP, Email.AddressTo, Email.AddressCc, strSubject, strMailBody, cThisApp.strLogfileName, strError)) Then
            InternetStatus.intSMTPFailed = InternetStatus.intSMTPFailed + 1
            ' Keeps the error text left in strError after the call, which the status display can
            ' show in place of the initial "N/A".
            InternetStatus.strSMTPErrorMessage = strError
            Log("SendMail failed", "Program", "E")
        Else
            Log("SendMail, subject: " & strSubject)
        End If
    End Sub

    Public Function get_current_status() As String
        Dim i As Integer
        Dim intMonitors As Integer
        Dim strText As String = "Status overview of " & StationInfo.StationCode & " at " & Now() & vbCrLf
        If AlarmStatus.blnAlarmPresent Then
            ' On an alarm, this text replaces the header instead of being added to it, so the
            ' station code, time line is dropped and the report opens with the alert and the
            ' automated action.
            strText = " !!! ERNET Station alert from " & StationInfo.StationCode & " " & AlarmStatus.Description & " !!!" & vbCrLf & vbCrLf & AlarmStatus.AutomatedAction & vbCrLf & vbCrLf
        End If


        strText = strText & vbCrLf
        intMonitors = myPerformance.monitor_count
        If intMonitors > 0 Then
            strText = strText & vbCrLf & vbCrLf & cThisApp.strTitle & " settings:"
            strText = strText & vbCrLf & "MONITOR SET NAME=" & myPerformance.ProfileName & " VERSION=" & myPerformance.ProfileVersion
            ' Monitor numbers start at 1 and run up to monitor_count, giving one CLI-style
            ' definition line per monitor.
            For i = 1 To intMonitors
                strText = strText & vbCrLf & myPerformance.get_monitor_CLI(i)
            Next i
        Else
            strText = strText & vbCrLf & "No monitorig information available."
        End If

        strText = strText & vbCrLf & vbCrLf & "Contact info:" & vbCrLf & StationInfo.ContactInfo

        Return strText
    End Function

    Public Sub define_monitors(ByVal strMonitor As String, ByVal strParameter As String)
        ' input format strMonitor = ProgramType,Name

        Dim strText As String = ""
        Dim strName As String = ""
        Dim blnOK As Boolean
        Dim intMonitorWarning As Integer
        Dim intMonitorCritical As Integer
        Dim intMonitorInterval As Integer
        Dim intMonitorRepeats As Integer

        ' Split on an empty strMonitor returns one empty element, so strType is "" and the routine
        ' returns before touching strParameter.
        Dim name_ary() As String = Split(strMonitor, ",")
        Dim strType As String = name_ary(0)
        If name_ary.Count > 1 Then strName = name_ary(1)
        If strType = "" Then Exit Sub

        ' strParameter must hold four comma-separated integers: warning, critical, interval,
        ' repeats. Fewer than four parts throw an index error, and non-numeric parts throw a cast
        ' error.
        Dim parameter_ary() As String = Split(strParameter, ",")
        intMonitorWarning = CType(parameter_ary(0), Integer)
        intMonitorCritical = CType(parameter_ary(1), Integer)
        intMonitorInterval = CType(parameter_ary(2), Integer)
        intMonitorRepeats = CType(parameter_ary(3), Integer)

        ' Worked example: strMonitor "PROCESS,notepad" with strParameter "80,90,60,3" builds
        ' "MONITOR ADD PROCESS NAME=Process INSTANCE=notepad WARNING=80 ERROR=90 INTERVAL=60
        ' REPEATCOUNT=3".
        strText = "MONITOR ADD " & strType
        Select Case strType
            Case "MEM"
                strText = strText & " NAME=Memory INSTANCE= WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "PROCESS"
                strText = strText & " NAME=Process INSTANCE=" & strName & " WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "APPUPTIME"
                strText = strText & " NAME=AppUptime INSTANCE= WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "SYSUPTIME"
                strText = strText & " NAME=SysUptime INSTANCE= WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "CPU_BUSY"
                strText = strText & " NAME=CPU INSTANCE= WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "CPU_QL"
                strText = strText & " NAME=CPU_QL INSTANCE= WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "DISK_FREEMB"
                strText = strText & " NAME=Disk INSTANCE=" & strName & " WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "PINGLIST"
                ' PINGLIST is the only type that takes the monitor name from the input; it needs
                ' three parts, type, name and instance, otherwise name_ary(2) throws.
                strText = strText & " NAME=" & name_ary(1) & " INSTANCE=" & name_ary(2) & " WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case "PING"
                strText = strText & " NAME=Ping INSTANCE=" & strName & " WARNING=" & intMonitorWarning & _
                          " ERROR=" & intMonitorCritical & _
                          " INTERVAL=" & intMonitorInterval & _
                          " REPEATCOUNT=" & intMonitorRepeats
                blnOK = True
            Case Else
                ' An unknown type shows a message and then End stops the whole app, so one wrong
                ' definition prevents start-up.
                MsgBox("Invalid command line option : " & strType & ", expected one of MEM,PROCESS,APPUPTIME,SYSUPTIME,CPU_BUSY,CPU_QL,DISK_FREEMB,PINGLIST,PING", MsgBoxStyle.Critical, cThisApp.strTitle)
                blnOK = False
                End
        End Select

        If blnOK Then
            Debug.Print("CLI : " & strText)
            ' Only a recognised type reaches cli_main; each type takes the same path cli_main uses
            ' for typed commands.
            cli_main(strText, 1)
        End If


    End Sub

    Public Function DblBetween(dblVal As Double, dblBorder1 As Double, dblBorder2 As Double) As Boolean
        ' check if value is between value1 and value2 (ora if valie is >= value1 and < value2), order lower-upper or higher-lower is no matter
        Dim dblLower As Double = DblMin(dblBorder1, dblBorder2)
        Dim dblUpper As Double = DblMax(dblBorder1, dblBorder2)
        DblBetween = False
        If dblVal >= dblLower And dblVal < dblUpper Then
            DblBetween = True
        Else
            DblBetween = False

        End If

    End Function

    Public Function DblMax(ByVal dblVal1 As Double, ByVal dblVal2 As Double) As Double
        ' return the max of 2 doubles
        DblMax = dblVal1
        ' On a tie, or when either value is NaN so the comparison fails, the first argument is
        ' returned; DblMin below behaves the same way.
        If dblVal2 > dblVal1 Then DblMax = dblVal2
    End Function

    Public Function DblMin(ByVal dblVal1 As Double, ByVal dblVal2 As Double) As Double
        ' return the min of 2 doubles
        DblMin = dblVal1
        If dblVal2 < dblVal1 Then DblMin = dblVal2
    End Function

    ' ######################################################################################################
    ' structs
    ' ######################################################################################################
    Public Structure Alarm_Struct
        ''' <summary>
        ''' blnAlarmPresent and Description drive the alert subject and the alert report text; the
        ''' other flags name the specific condition.
        ''' </summary>
        Public blnAlarmPresent As Boolean
        Public Description As String
        Public AutomatedAction As String
        Public blnFireAlarm As Boolean
        Public blnTempFatalAlarm As Boolean
        Public blnVoltageHighAlarm As Boolean
        Public blnVoltageLowAlarm As Boolean
        Public blnBatteryOnlyAlarm As Boolean
        Public blnInternetLinkDown As Boolean
        Public blnAlarmEmailSend As Boolean
    End Structure
    Public Structure AppEnvironment_Struct
        Public blnACMain As Boolean
        Public dblTemp As Double
        Public dblMainBattery As Double
        Public K8055_CardIDs As String
        ''' <summary>
        ''' Of this structure, only the two web logger strings are loaded from and saved to the ini
        ''' file.
        ''' </summary>
        Public strHostWebLogger As String
        Public strWebLoggerPath As String
        Public blnConnected As Boolean
        Public strWinlinkServers As String
    End Structure

    Public Structure Email_Struct
        Public AddressFrom As String
        Public SMTP As String
        Public AddressTo As String
        Public AddressCc As String
        Public SubjectPrefix As String
        Public Username As String
        Public Password As String
    End Structure

    Public Structure Monitoring_Struct
        Public label As String
        Public name As String
        Public type As String
        Public unit As String
        Public warning As Long
        Public critical As Long
        Public ok_message As String
        Public error_message As String
    End Structure

    Public Structure RemoteCommand_Struct
        Public strCommand As String
        Public strPreviousCommand As String
    End Structure

    Public Structure Scheduler_Struct
        Public Minute As Integer
        ''' <summary>
        ''' Each TimeTo field is a countdown seeded in init_app from the matching Every interval,
        ''' which is in minutes. The Every fields are the ones saved in the ini file.
        ''' </summary>
        Public TimeToSendMail As Long
        Public SendMailEvery As Integer
        Public TimeToWebLogger As Long
        Public WebLoggerEvery As Integer
        Public TimeToSendInfo As Long
        Public SendInfoEvery As Integer
        ''' <summary>
        ''' Set to fixed values in init_app and never stored in the ini file.
        ''' </summary>
        Public CheckForUpdateAfterStartup As Integer
        Public CheckForUpdate As Integer
        Public CheckForUpdateEvery As Integer
    End Structure

    Public Structure StationInfo_Struct
        Public Callsign As String
        Public MH_Locator As String
        Public QRG As String
        Public PHG As String
        Public StreetAddress As String
        Public ContactInfo As String
        Public Frequency As String
        Public StationCode As String
        Public IsRMSRelay As Boolean
        ''' <summary>
        ''' Neither the ini routines nor the status report use these two fields; get_current_status
        ''' takes the profile name and version from myPerformance.
        ''' </summary>
        Public ProfileName As String
        Public ProfileVersion As String
    End Structure
    Public Structure ThisApp
        Public strTitle As String
        Public strIniFilePath As String
        Public strLogfileFolder As String
        ''' <summary>
        ''' init_app does not set this field, yet do_sendmail passes it along with every mail.
        ''' </summary>
        Public strLogfileName As String
        Public strLogfileNamePrefix As String
        Public strSettingsFolder As String
        Public AppStarted As DateTime
        Public strAppUptime As String
        Public unixAppUptime As Long
        Public ComputerStarted As DateTime
        Public blnLite As Boolean
        ''' <summary>
        ''' init_app sets this to True at every start.
        ''' </summary>
        Public blnSendToWeblogger As Boolean
        Public strAppDataPath As String
        Public webProtocol As String
    End Structure
End Module
