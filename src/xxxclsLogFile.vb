' Writes application log entries to a daily text file and mirrors each entry to a remote web
' logger over HTTP. The same HTTP path also registers station details, polls for remote commands
' and checks monitor profiles. Every request goes through WebSend, which stores the raw reply, a
' status text and counters in the shared InternetStatus structure and refreshes a status label on
' Form1. Callers read InternetStatus.strResponse right after their own WebSend call, before
' another send overwrites it. Log tries the web logger first, then appends to the day's file; text
' whose write failed is buffered and written ahead of the next entry.
Imports System.IO

Public Class xxxclsLogFile
    ''' <summary>
    ''' Shared by every web call in this class: WebSend overwrites the response and status fields on
    ''' each request, and the callers copy strResponse into the log, register or command status
    ''' field that belongs to them.
    ''' </summary>
    Public InternetStatus As InternetStatus_Struct

    ''' <summary>
    ''' Holds log text whose file write failed; Log writes it out, wrapped in marker lines, in front
    ''' of the next entry that reaches the file and then clears it.
    ''' </summary>
    Private strLogBuffer As String = ""

    Public Structure InternetStatus_Struct
        Public StatusText As String
        Public blnAvailable As Boolean
        Public blnAllowed As Boolean
        Public strResponse As String
        Public strKey As String
        Public strRegisterStatus As String
        Public strLogStatus As String
        Public strCommandStatus As String
        ''' <summary>
        ''' Incremented on every WebSend call, with intHTTPFailed counting the calls that returned
        ''' False, so the difference is the number of successful sends.
        ''' </summary>
        Public intHTTPSend As Int64
        Public intHTTPFailed As Int64
        Public intSMTPSend As Int64
        Public intSMTPFailed As Int64
        Public strSMTPErrorMessage As String
    End Structure

    ''' <summary>
    ''' Deletes a file from the log folder only if its name contains the log prefix and it was
    ''' created more than 14 whole days ago. TimeSpan.Days truncates, so a file 14 days and 23 hours
    ''' old is kept and one 15 days old is removed.
    ''' </summary>
    Public Sub purge_old_logfiles()

        Dim strDirectory As String

        strDirectory = cThisApp.strLogfileFolder

        'loop through the files
        Try

            Dim di As New IO.DirectoryInfo(strDirectory)
            Dim aryFi As IO.FileInfo() = di.GetFiles()
            Dim fi As IO.FileInfo
            Dim ts As TimeSpan

            For Each fi In aryFi
                If fi.Name.Contains(cThisApp.strLogfileNamePrefix) Then
                    ts = Now - fi.CreationTime
                    If ts.Days > 14 Then
                        fi.Delete()
                    End If
                End If
            Next

        Catch ex As Exception
            'swallow
        End Try
    End Sub

    ''' <summary>
    ''' The web logger is tried before the file is touched, so a web failure can be noted in the
    ''' same file entry. Severity is expected to be I, W or E; WebLogger sends nothing for any other
    ''' value and still reports success.
    ''' </summary>
    Public Sub Log(ByVal strEventText As String, Optional ByVal strOrigin As String = "Program", Optional ByVal strSeverity As String = "I")

        Dim newFile As Boolean = False
        Dim logtext As String
        Dim logtextheader As String
        Dim webloggerstatus As Boolean
        Dim webloggererror As String

        ' Builds the pipe-separated command that WebLogger splits by position. Event text that
        ' contains pipes still arrives whole, because WebLogger rejoins all middle fields.
        If WebLogger(AppEnvironment.strHostWebLogger & "|" & StationInfo.StationCode & "|" & strEventText & "|" & strSeverity) Then
            webloggerstatus = True
            webloggererror = ""
        Else
            webloggerstatus = False
            webloggererror = "Log:" & TimeStamp() & " - E - " & strOrigin & " : Failed to log to WebLogger, network down?"
        End If

        ' The file name carries today's date, so the first entry after midnight goes to a new
        ' file, which triggers the header and a purge of old files.
        cThisApp.strLogfileName = cThisApp.strLogfileFolder & "\" & cThisApp.strLogfileNamePrefix & "_" & System.DateTime.Now.ToString("yyyyMMdd") & ".txt"

        If My.Computer.FileSystem.FileExists(cThisApp.strLogfileName) = False Then
            newFile = True
        End If

        logtext = "Log:" & TimeStamp() & " - " & strSeverity & " - " & strOrigin & " : " & strEventText

        If newFile Then
            logtextheader = "###########################################################################" & vbNewLine _
                & "# logfile of app " & cThisApp.strTitle & vbNewLine _
                & "# logfile started at " & TimeStamp() & vbNewLine _
                & "###########################################################################"

            logtext = logtextheader & vbNewLine & logtext
            ' The purge runs only when a day's file is first created, so at most once per new file
            ' rather than on every entry.
            purge_old_logfiles()
        End If

        If webloggerstatus = False Then
            logtext = logtext & vbNewLine & webloggererror
        End If

        ' Buffered text from earlier failed writes goes before the current entry, so the file
        ' keeps the order in which events were logged.
        If strLogBuffer <> "" Then
            logtext = "# buffered text>>>" & vbNewLine _
                      & strLogBuffer & vbNewLine _
                      & "# <<<buffered text" & vbNewLine _
                      & logtext
            strLogBuffer = ""
        End If

        Try
            Dim sw As New StreamWriter(cThisApp.strLogfileName, True)
            sw.WriteLine(logtext)
            sw.Flush()
            sw.Close()
        Catch ex As Exception
            ' Failed to log event to logfile
            Debug.Print("Exception is : " & ex.ToString)
            ' Consecutive failures are concatenated into the buffer with no separator between
            ' them, and the whole buffer is retried with the next call to Log.
            strLogBuffer = strLogBuffer + logtext
        End Try
    End Sub

    ''' <summary>
    ''' Both the file entries and the header use this second-resolution format, e.g. 2024-03-05
    ''' 14:07:09.
    ''' </summary>
    Public Function TimeStamp() As String
        Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Returns one line that combines OS details with memory and drive C free-space figures taken
    ''' from myPerformance, all in megabytes.
    ''' </summary>
    Public Function GetOS() As String

        Return "OS Fullname: " & My.Computer.Info.OSFullName _
            & ", OS Platform: " & My.Computer.Info.OSPlatform _
            & ", OS Version: " & My.Computer.Info.OSVersion _
            & ", TotalPhysicalMemory: " & myPerformance.PhysicalMemoryMB _
            & "Mb, AvailablePhysicalMemory: " & myPerformance.AvailableMemoryMB() _
            & "Mb, Drive C: Free space:" & myPerformance.DriveC_FreeMB & "Mb."

    End Function

    Public Function WebLogger(ByVal strCommand As String) As Boolean
        Dim strDebug As String = ""
        Dim strDestination As String
        Dim strSeverity As String
        Dim strLocation As String
        Dim strStatus As String
        Dim strDateTime As String
        Dim strKey As String = "YOUR_WEBLOGGER_KEY"
        Dim strURL As String = ""
        Dim strFields() As String
        Dim webloggeroutput As Boolean = True

        ' Only one quote is removed from each end, so a command passed with surrounding quotes is
        ' parsed the same as one without them.
        If Left(strCommand, 1) = """" Then
            strCommand = Mid(strCommand, 2, Len(strCommand) - 1)
        End If
        If Right(strCommand, 1) = """" Then
            strCommand = Mid(strCommand, 1, Len(strCommand) - 1)
        End If
        ' Fields are read by position: 0 is the host, 1 the station code, the last the severity and
        ' all between them the event text. Fewer than three fields raise an exception, which is not
        ' caught here.
        strFields = strCommand.Split("|"c)

        strDestination = Trim(strFields(0))
        strLocation = Trim(strFields(1))
        ' With the input "host|ST01|disk a|b|E" there are five fields, so this joins fields 2 and
        ' 3 into "disk a|b", and the severity becomes "E".
        strStatus = Trim(String.Join("|", strFields, 2, strFields.Length - 3))
        strSeverity = Trim(strFields(strFields.Length - 1))

        strDebug = strDebug & "Using these arguments" & vbNewLine _
                    & "  Server        --> " & strDestination & vbNewLine _
                    & "  Location      --> " & strLocation & vbNewLine _
                    & "  Status        --> " & strStatus & vbNewLine _
                    & "  Severity      --> " & strSeverity & vbNewLine

        ' Any severity other than I, W or E skips the request and leaves strLogStatus unchanged,
        ' and the function still returns True because webloggeroutput starts as True.
        Select Case strSeverity
            Case "I", "W", "E"
                strDateTime = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                ' Every value supplied by the caller is escaped with Uri.EscapeDataString so
                ' spaces, pipes and ampersands in the status cannot break the query string. The
                ' host and path are inserted unescaped.
                strURL = cThisApp.webProtocol & strDestination & "/" _
                    & AppEnvironment.strWebLoggerPath & "/logdata.php?majic=" & strKey _
                    & "&stationcode=" & Uri.EscapeDataString(strLocation) _
                    & "&datetime=" & Uri.EscapeDataString(strDateTime) _
                    & "&status=" & Uri.EscapeDataString(strStatus) _
                    & "&severity=" & Uri.EscapeDataString(strSeverity)

                If WebSend(strURL) Then
                    webloggeroutput = True
                Else
                    webloggeroutput = False
                End If
                InternetStatus.strLogStatus = InternetStatus.strResponse
            Case Else

        End Select

        Return webloggeroutput
    End Function

    ''' <summary>
    ''' Registers the station details with the server; whether the send succeeds is also stored in
    ''' InternetStatus.blnAllowed.
    ''' </summary>
    Public Function WebSendInfo() As Boolean
        Dim strURL As String = ""
        Dim strKey As String = "YOUR_WEBLOGGER_KEY"
        Dim webinfo As Boolean = True
        Dim intIsRMSRelay As Integer

        ' Sends the relay flag as 1 or 0 rather than as True or False text.
        intIsRMSRelay = 0
        If StationInfo.IsRMSRelay = True Then
            intIsRMSRelay = 1
        End If

        strURL = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath & "/sendinfo.php?majic=" & strKey _
            & "&callsign=" & Uri.EscapeDataString(StationInfo.Callsign) & "&stationcode=" & Uri.EscapeDataString(StationInfo.StationCode) _
            & "&contact=" & Uri.EscapeDataString(StationInfo.ContactInfo) _
            & "&address=" & Uri.EscapeDataString(StationInfo.StreetAddress) _
            & "&mhlocator=" & Uri.EscapeDataString(StationInfo.MH_Locator) _
            & "&phg=" & Uri.EscapeDataString(StationInfo.PHG) _
            & "&frequency=" & Uri.EscapeDataString(StationInfo.Frequency) _
            & "&rmsrelay=" & intIsRMSRelay _
            & "&swversion=" & Uri.EscapeDataString(cThisApp.strTitle)

        If WebSend(strURL) Then
            InternetStatus.blnAllowed = True
            webinfo = True
        Else
            InternetStatus.blnAllowed = False
            webinfo = False
        End If

        InternetStatus.strRegisterStatus = InternetStatus.strResponse

        Return webinfo
    End Function

    ''' <summary>
    ''' A send counts as successful only when the network is up, the download does not throw, and
    ''' the reply starts with "OK :". Any other reply, including an empty one, counts as a failure.
    ''' </summary>
    Public Function WebSend(ByVal strURL As String) As Boolean
        Dim strResponse As String
        Dim webclient As System.Net.WebClient
        Dim retval As Boolean = True

        ' Reset first so a caller never reads the reply from an earlier request when the network
        ' is down.
        InternetStatus.strResponse = "N/A"

        If NetworkAvailable() Then
            InternetStatus.StatusText = "Network Up"
            InternetStatus.blnAvailable = True

            Try
                webclient = New System.Net.WebClient
                strResponse = webclient.DownloadString(strURL)
                InternetStatus.strResponse = strResponse

                If Left(strResponse, 4) = "OK :" Then
                    InternetStatus.StatusText = "websend succesfull"
                    InternetStatus.blnAvailable = True
                Else
                    InternetStatus.StatusText = "websend failed"
                    InternetStatus.blnAvailable = False
                    retval = False
                End If
            Catch ex As Exception
                InternetStatus.StatusText = "Webserver unavailable"
                InternetStatus.blnAvailable = False
                ' The exception message is stored as the response, so callers that copy
                ' strResponse into their status field record the cause of the failure.
                InternetStatus.strResponse = "FATAL : Error = " & ex.Message

                retval = False
            End Try
        Else
            InternetStatus.StatusText = "Network Down"
            InternetStatus.blnAvailable = False
            retval = False
        End If
        ' The label text and colour are set after every attempt. Green follows blnAvailable, which
        ' is True only for an OK reply, while the label shows the matching status text.
        Form1.ToolStripStatusLabel2.Text = InternetStatus.StatusText

        If InternetStatus.blnAvailable = True Then
            Form1.ToolStripStatusLabel2.BackColor = System.Drawing.Color.DarkSeaGreen
        Else
            Form1.ToolStripStatusLabel2.BackColor = System.Drawing.Color.OrangeRed
        End If
        Form1.Update()
        ' Pumps pending window messages so the label change is drawn before this blocking call
        ' returns to its caller.
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        InternetStatus.intHTTPSend = InternetStatus.intHTTPSend + 1
        If retval = False Then
            InternetStatus.intHTTPFailed = InternetStatus.intHTTPFailed + 1
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Lists every monitor that is not in the normal state when blnStateChanged is False; when it
    ''' is True, only monitors whose own state changed are listed. Texts are grouped by state, and
    ''' each non-empty group produces one Log call with the matching severity.
    ''' </summary>
    Public Sub websend_monitors(ByVal blnStateChanged As Boolean)
        Dim intMaxCount As Integer
        Dim i As Integer

        Dim errormsg As String = ""
        Dim infomsg As String
        Dim severity As String
        Dim warningmsg As String = ""

        Dim blnMonitorChanged As Boolean

        infomsg = ""
        severity = "I"

        intMaxCount = myPerformance.monitor_count
        If intMaxCount > 0 Then
            ' Monitors are indexed from 1 to monitor_count inclusive.
            For i = 1 To intMaxCount

                blnMonitorChanged = myPerformance.monitor_statechanged(i)

                Select Case myPerformance(i)
                    Case StateManager.StateMachine.SM_STATE_NORMAL       'state normal
                        'nothing to report
                    Case StateManager.StateMachine.SM_STATE_INFORMATIONAL
                        If blnStateChanged Then
                            If blnMonitorChanged Then
                                ' Each text is preceded by a space. With monitor 1 in warning and
                                ' monitor 2 in error, this produces two calls, "OS Monitor
                                ' <text2>" with severity E and "OS Monitor  <text1>" with severity
                                ' W.
                                infomsg = infomsg & " " & myPerformance.get_monitor_status_text(i)
                            End If
                        Else
                            infomsg = infomsg & " " & myPerformance.get_monitor_status_text(i)
                        End If
                    Case StateManager.StateMachine.SM_STATE_WARNING     'state warning
                        If blnStateChanged Then
                            If blnMonitorChanged Then
                                warningmsg = warningmsg & " " & myPerformance.get_monitor_status_text(i)
                            End If
                        Else
                            warningmsg = warningmsg & " " & myPerformance.get_monitor_status_text(i)
                        End If
                    Case StateManager.StateMachine.SM_STATE_ERROR     'state error
                        If blnStateChanged Then
                            If blnMonitorChanged Then
                                errormsg = errormsg & " " & myPerformance.get_monitor_status_text(i)
                            End If
                        Else
                            errormsg = errormsg & " " & myPerformance.get_monitor_status_text(i)
                        End If
                End Select
            Next

            Select Case myPerformance.monitor_highest_severity
                Case StateManager.StateMachine.SM_STATE_NORMAL       'state normal
                Case StateManager.StateMachine.SM_STATE_INFORMATIONAL
                    severity = "I"
                Case StateManager.StateMachine.SM_STATE_WARNING
                    severity = "W"
                Case StateManager.StateMachine.SM_STATE_ERROR
                    severity = "E"
            End Select

            ' Groups are logged in the order error, warning, information.
            If errormsg <> "" Then
                If blnStateChanged Then
                    ModLogging.Log("OS State Change " & errormsg, "Program", "E")
                Else
                    ModLogging.Log("OS Monitor " & errormsg, "Program", "E")
                End If
            End If

            If warningmsg <> "" Then
                If blnStateChanged Then
                    ModLogging.Log("OS State Change " & warningmsg, "Program", "W")
                Else
                    ModLogging.Log("OS Monitor " & warningmsg, "Program", "W")
                End If
            End If

            If infomsg <> "" Then
                If blnStateChanged Then
                    ModLogging.Log("OS State Change " & infomsg, "Program", "I")
                Else
                    ModLogging.Log("OS Monitor " & infomsg, "Program", "I")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' When sending to the web logger is turned off, returns True without contacting the server.
    ''' </summary>
    Public Function WebCommand() As Boolean
        Dim strURL As String = ""
        Dim strKey As String = "YOUR_WEBLOGGER_KEY"
        Dim strWebCommand As String
        Dim blnWebCommand As Boolean = True
        Dim intStartSequence As Integer
        Dim intEndSequence As Integer
        Dim strRemainder As String

        If Not cThisApp.blnSendToWeblogger Then
            Return True
        End If

        strURL = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath & "/remote_command.php?majic=" & strKey _
            & "&stationcode=" & Uri.EscapeDataString(StationInfo.StationCode)

        If WebSend(strURL) Then
            blnWebCommand = True
            strWebCommand = InternetStatus.strResponse
            ' InStr is 1-based and returns 0 when the marker is absent, in which case
            ' RemoteCommand.strCommand keeps its earlier value.
            intStartSequence = InStr(strWebCommand, "OK : Command: SET ")
            If intStartSequence > 0 Then
                ' The requested length is larger than the text left after the marker, so Mid
                ' simply returns everything to the end. For "OK : Command: SET reboot;" (25
                ' characters, marker at 1), this is Mid(s, 19, 11), which gives "reboot;".
                strRemainder = Mid(strWebCommand, intStartSequence + Len("OK : Command: SET "), Len(strWebCommand) - intStartSequence - Len("Command: SET "))
                intEndSequence = InStr(strRemainder, ";")
                ' A command is accepted only when it ends with a semicolon; the text before the
                ' first semicolon becomes the command, e.g. "reboot".
                If intEndSequence > 0 Then
                    strRemainder = Mid(strRemainder, 1, intEndSequence - 1)
                    RemoteCommand.strCommand = strRemainder
                End If
            End If
        Else
            blnWebCommand = False
        End If
        InternetStatus.strCommandStatus = InternetStatus.strResponse
        Return blnWebCommand
    End Function

    ''' <summary>
    ''' Asks the server about the monitor profile and parses the reply exactly as WebCommand does,
    ''' so a SET reply here also overwrites RemoteCommand.strCommand.
    ''' </summary>
    Public Function MonitorProfileCheck() As Boolean
        Dim strURL As String = ""
        Dim strKey As String = "YOUR_WEBLOGGER_KEY"
        Dim strProfileResponse As String
        Dim retval As Boolean = True
        Dim intStartSequence As Integer
        Dim intEndSequence As Integer
        Dim strRemainder As String

        If Not cThisApp.blnSendToWeblogger Then
            Return True
        End If

        ' Fixed profile values are written into StationInfo before each request, so every check
        ' reports the same profile name and version.
        StationInfo.ProfileName = "notthedefault"
        StationInfo.ProfileVersion = "20140615.1625"

        strURL = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath & "/monitor_profile.php?stationcode=" & Uri.EscapeDataString(StationInfo.StationCode) _
            & "&profilename=" & Uri.EscapeDataString(StationInfo.ProfileName) _
            & "&profileversion=" & Uri.EscapeDataString(StationInfo.ProfileVersion)

        If WebSend(strURL) Then
            retval = True
            strProfileResponse = InternetStatus.strResponse
            intStartSequence = InStr(strProfileResponse, "OK : Command: SET ")
            If intStartSequence > 0 Then
                ' Same parsing as in WebCommand: Mid takes everything after the 18-character
                ' marker, and the next step cuts it at the first semicolon.
                strRemainder = Mid(strProfileResponse, intStartSequence + Len("OK : Command: SET "), Len(strProfileResponse) - intStartSequence - Len("Command: SET "))
                intEndSequence = InStr(strRemainder, ";")
                If intEndSequence > 0 Then
                    strRemainder = Mid(strRemainder, 1, intEndSequence - 1)
                    RemoteCommand.strCommand = strRemainder
                End If
            End If
        Else
            retval = False
        End If

        ' Both this check and WebCommand write to strCommandStatus, so the field holds the reply
        ' from whichever of them ran last.
        InternetStatus.strCommandStatus = InternetStatus.strResponse
        Return retval
    End Function

    Public Function NetworkAvailable() As Boolean
        Dim status As Boolean = False

        ' Only shows whether any network connection is up. It does not show that the logging
        ' server can be reached, which WebSend learns from the download itself.
        If My.Computer.Network.IsAvailable = True Then
            status = True
        End If
        Return status
    End Function
End Class
