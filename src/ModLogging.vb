''' <summary>
''' Logs program events to a daily local text file and mirrors each event to a remote web logger
''' over HTTP, and uses the same server to register station details, poll for remote commands and
''' check the monitor profile. Log counts the severity, passes a "|"-joined command to WebLogger,
''' which builds a URL and calls WebSend. WebSend performs the request, records the reply and
''' counters in the shared InternetStatus structure and updates the status label on Form1; each
''' caller reads InternetStatus.strResponse right after WebSend returns, so that field holds only
''' the latest reply. Text that cannot be written to the file is kept in a module-level buffer and
''' put in front of the next write. websend_monitors groups monitor status texts by severity and
''' sends them through Log.
''' </summary>
Module ModLogging

    ''' <summary>
    ''' Shared connection state: WebSend writes it on every request and the callers copy strResponse
    ''' into their own status field afterwards.
    ''' </summary>
    Public InternetStatus As InternetStatus_Struct
    ''' <summary>
    ''' Log only increments NumErrors and NumWarnings; the other fields are not touched in this
    ''' module.
    ''' </summary>
    Public LoggerStatus As Logger_Struct
    ' The four statuses of a monitor (myPerformance(i)), as StateManager.StateMachine defines them:
    ' not evaluated yet, normal, warning, error.
    Public Const VeryGood As Integer = StateManager.StateMachine.SM_STATE_NORMAL, Good As Integer = StateManager.StateMachine.SM_STATE_INFORMATIONAL,
                 Weak As Integer = StateManager.StateMachine.SM_STATE_WARNING, Bad As Integer = StateManager.StateMachine.SM_STATE_ERROR

    Public Structure Logger_Struct
        Public Severity As String
        Public NumWarnings As Integer
        Public NumErrors As Integer
        Public ThresholdWarnings As Integer
        Public ThresholdErrors As Integer
    End Structure

    ''' <summary>
    ''' strResponse holds the last server reply, "N/A" when the network was down, or "FATAL : Error
    ''' = ..." after an exception; intHTTPSend and intHTTPFailed count every WebSend call and its
    ''' failures. The SMTP fields are not used in this module.
    ''' </summary>
    Public Structure InternetStatus_Struct
        Public StatusText As String
        Public blnAvailable As Boolean
        Public blnAllowed As Boolean
        Public strResponse As String
        Public strKey As String
        Public strRegisterStatus As String
        Public strLogStatus As String
        Public strCommandStatus As String
        Public intHTTPSend As Long
        Public intHTTPFailed As Long
        Public intSMTPSend As Long
        Public intSMTPFailed As Long
        Public strSMTPErrorMessage As String
    End Structure

    ' buffer for logmessages that could not be written
    Private strLogBuffer As String = ""

    ''' <summary>
    ''' Deletes files in the log folder whose name contains the log prefix and that are older than
    ''' 14 whole days. Any exception ends the loop silently, so files after the one that failed are
    ''' not visited. Log calls this only when it starts a new daily file.
    ''' </summary>
    Public Sub purge_old_logfiles()
        Dim strLogfileFolder As String = cThisApp.strLogfileFolder
        Dim oDI As System.IO.DirectoryInfo
        Dim oFI As System.IO.FileInfo
        Try
            oDI = New System.IO.DirectoryInfo(strLogfileFolder)

            For Each oFI In oDI.GetFiles()
                If oFI.Name.Contains(cThisApp.strLogfileNamePrefix) Then
                    ' TimeSpan.Days truncates: a file created 14 days and 23 hours ago gives 14
                    ' and is kept, one created 15 days ago gives 15 and is deleted.
                    If (Now - oFI.CreationTime).Days > 14 Then
                        oFI.Delete()
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends the event to the web logger first and then appends it to today's file, so every call
    ''' waits for an HTTP request while the network is up. Severities other than "E" and "W" are not
    ''' counted, and WebLogger skips any severity other than "I", "W" or "E" while still reporting
    ''' success.
    ''' </summary>
    Public Sub Log(ByVal strEventText As String, Optional ByVal strOrigin As String = "Program", _
                   Optional ByVal strSeverity As String = "I")


        Dim blnCreateNewFileAndAddHeading As Boolean = False
        Dim blnWebLogged As Boolean
        Dim strHeading As String
        Dim strLogText As String
        Dim strWebLogging As String
        Dim sw As System.IO.StreamWriter


        Select Case strSeverity
            Case "E"
                LoggerStatus.NumErrors += 1
            Case "W"
                LoggerStatus.NumWarnings += 1
            Case Else

        End Select


        ' The fields are joined with "|" and split again in WebLogger, which takes the last field as
        ' the severity, so a "|" inside the event text stays in the text.
        If WebLogger(AppEnvironment.strHostWebLogger & "|" & StationInfo.StationCode & "|" & _
                      strEventText & "|" & strSeverity) Then
            ' webweblog message send succesfully
            ' do nothing
            ' it will be send soon enaugh
            ' to local logfile
            blnWebLogged = True
            strWebLogging = ""
        Else
            ' webweblog message send failed
            ' so append status message to logbuffer
            blnWebLogged = False
            ' This note is appended below the event line with an "E" marker, but it is not counted
            ' in LoggerStatus.NumErrors.
            strWebLogging = "Log:" & TimeStamp() & " - E - " & strOrigin & " : Failed to log to WebLogger, network down?"
        End If

        ' The name is rebuilt from the current date on each call, so the first call after midnight
        ' writes to a new file named prefix_yyyyMMdd.txt.
        cThisApp.strLogfileName = cThisApp.strLogfileFolder & "\" & cThisApp.strLogfileNamePrefix & "_" & System.DateTime.Now.ToString("yyyyMMdd") & ".txt"

        If Not My.Computer.FileSystem.FileExists(cThisApp.strLogfileName) Then
            blnCreateNewFileAndAddHeading = True
        End If

        ' Example line: "Log:yyyy-MM-dd HH:mm:ss - W - Program : disk low".
        strLogText = "Log:" & TimeStamp() & " - " & strSeverity & " - " & strOrigin & " : " & _
                strEventText

        If blnCreateNewFileAndAddHeading = True Then
            strHeading = "###########################################################################" & _
                          vbCrLf & "# logfile of app " & cThisApp.strTitle & _
                          vbCrLf & "# logfile started at " & TimeStamp() & _
                          vbCrLf & "###########################################################################"
            strLogText = strHeading & vbCrLf & strLogText
            ' The purge runs before today's file exists, so the new file cannot be among the
            ' deleted ones.
            Call purge_old_logfiles()
        End If

        If Not blnWebLogged Then
            ' addition of failed weblogging message
            strLogText = strLogText & vbCrLf & strWebLogging
        End If

        ' voeg buffer toe indien aanwezig
        If strLogBuffer <> "" Then
            ' The buffer is cleared before the write is tried; if the write fails, the whole
            ' combined text, old buffer included, goes back into the buffer, so no buffered text
            ' is dropped. On a new day's file the buffered block comes before the heading.
            strLogText = "# buffered text>>>" & vbCrLf & strLogBuffer & vbCrLf & "# <<<buffered text" & vbCrLf & strLogText
            strLogBuffer = ""
        End If

        ' write new text
        ' in try / catch block , when fails simply buffer text
        Try
            ' Opening in append mode creates the file when it does not exist yet.
            sw = New System.IO.StreamWriter(cThisApp.strLogfileName, True)
            sw.WriteLine(strLogText)
            sw.Flush()
            sw.Close()
        Catch ex As Exception
            Debug.Print("Exception is : " & ex.ToString)
            strLogBuffer = strLogBuffer & strLogText
        End Try

    End Sub

    ''' <summary>
    ''' Local time in 24-hour form, year-month-day then hours:minutes:seconds.
    ''' </summary>
    Function TimeStamp() As String
        Return System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Builds one line with the OS name, platform and version plus the memory and drive C figures
    ''' that myPerformance reports.
    ''' </summary>
    Function GetOS() As String
        GetOS = "OS Fullname: " & My.Computer.Info.OSFullName & _
                ", OS Platform: " & My.Computer.Info.OSPlatform & _
                ", OS Version: " & My.Computer.Info.OSVersion & _
                ", TotalPhysicalMemory: " & myPerformance.PhysicalMemoryMB & "Mb" & _
                ", AvailablePhysicalMemory: " & myPerformance.AvailableMemoryMB() & "Mb" & _
                ", Drive C: Free space:" & myPerformance.DriveC_FreeMB & "Mb."

    End Function

    ''' <summary>
    ''' Expects "server|station|text|severity"; the last field is the severity and all between
    ''' the station and it the text. With fewer than three fields the indexing below throws.
    ''' Returns True only when WebSend succeeds or when the severity is skipped.
    ''' </summary>
    Public Function WebLogger(ByVal strCommand As String) As Boolean
#If DEBUG Then
        Dim strDebug As String = ""
#End If
        ' Fields are: server, station code, event text (which may itself contain "|"), and
        ' severity last.
        Dim strFields() As String

        Dim strURL As String = ""
        Dim strDestination As String
        Dim strCreDate As String
        Dim strPW As String = "YOUR_WEBLOGGER_PASSWORD"
        Dim strLocation As String
        Dim strStatus As String
        Dim strSeverity As String

        Dim blnResult As Boolean = True


        'if first character is a quotation mark then remove it
        If Left(strCommand, 1) = Chr(34) Then strCommand = Mid(strCommand, 2, Len(strCommand) - 1)

        'if last character is a quotation mark then remove it
        If Right(strCommand, 1) = Chr(34) Then strCommand = Mid(strCommand, 1, Len(strCommand) - 1)

        'split command in part and obtain location code and status code
        strFields = strCommand.Split("|"c)

        strDestination = Trim(strFields(0))
        strLocation = Trim(strFields(1))
        ' Joins every field between the station and the last one. For "host|ST1|a|b|W" there are 5
        ' fields, so it joins 2 fields from index 2, giving "a|b", and the severity is "W". For
        ' "host|ST1|W" the count is 0 and the status is empty.
        strStatus = Trim(String.Join("|", strFields, 2, strFields.Length - 3))
        strSeverity = Trim(strFields(strFields.Length - 1))

#If DEBUG Then
        strDebug = strDebug & "Using these arguments" & vbCrLf & _
                               "  Server        --> " & strDestination & vbCrLf & _
                               "  Location      --> " & strLocation & vbCrLf & _
                               "  Status        --> " & strStatus & vbCrLf & _
                               "  Severity      --> " & strSeverity & vbCrLf
#End If


        ' Any other severity returns True without sending, so Log adds no failure note for it.
        Select Case strSeverity
            Case "I", "W", "E"
            Case Else
                Return blnResult
        End Select

        'set variables with current date-time and date stamp
        strCreDate = Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss")

        ' Only the station, date, status and severity are escaped; the server name and logger path
        ' are inserted as given.
        strURL = cThisApp.webProtocol & strDestination & "/" & AppEnvironment.strWebLoggerPath & _
                   "/logdata.php?majic=" & strPW & _
                    "&stationcode=" & Uri.EscapeDataString(strLocation) & _
                    "&datetime=" & Uri.EscapeDataString(strCreDate) & _
                    "&status=" & Uri.EscapeDataString(strStatus) & _
                    "&severity=" & Uri.EscapeDataString(strSeverity) & "&UTC_Offset=" & UTC_Offset_seconds()

        'stuur de webcommand
        If WebSend(strURL) Then
            blnResult = True
        Else
            blnResult = False
        End If

        ' Copies the reply even when the send failed, so strLogStatus shows either the server
        ' text, "N/A" or the exception message.
        InternetStatus.strLogStatus = InternetStatus.strResponse

        Return blnResult

    End Function

    ''' <summary>
    ''' Registers the station's details with the web logger host. The outcome also sets
    ''' InternetStatus.blnAllowed, and the reply is kept in strRegisterStatus.
    ''' </summary>
    Public Function WebSendInfo() As Boolean
        Dim intIsRMSRelay As Integer
        Dim strURL As String = ""
        Dim strPW As String = "YOUR_WEBLOGGER_PASSWORD"
        Dim blnResult As Boolean = True

        intIsRMSRelay = 0
        ' The relay flag is sent as 0 or 1.
        If StationInfo.IsRMSRelay Then intIsRMSRelay = 1
        strURL = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath & _
                   "/sendinfo.php?majic=" & strPW & _
                    "&callsign=" & Uri.EscapeDataString(StationInfo.Callsign) & _
                    "&stationcode=" & Uri.EscapeDataString(StationInfo.StationCode) & _
                    "&contact=" & Uri.EscapeDataString(StationInfo.ContactInfo) & _
                    "&address=" & Uri.EscapeDataString(StationInfo.StreetAddress) & _
                    "&mhlocator=" & Uri.EscapeDataString(StationInfo.MH_Locator) & _
                    "&phg=" & Uri.EscapeDataString(StationInfo.PHG) & _
                    "&frequency=" & Uri.EscapeDataString(StationInfo.Frequency) & _
                    "&rmsrelay=" & intIsRMSRelay & _
                    "&swversion=" & Uri.EscapeDataString(cThisApp.strTitle) & _
                    "&utc_offset=" & UTC_Offset_seconds()


        If WebSend(strURL) Then
            InternetStatus.blnAllowed = True
            blnResult = True
        Else
            InternetStatus.blnAllowed = False
            blnResult = False
        End If

        InternetStatus.strRegisterStatus = InternetStatus.strResponse

        Return blnResult

    End Function

    ''' <summary>
    ''' Returns True only when the network is reported up and the reply starts with "OK :". On every
    ''' call it also updates the status label on Form1 and runs DoEvents, so pending events such as
    ''' timer ticks or clicks can run before this function returns.
    ''' </summary>
    Public Function WebSend(ByVal strURL As String) As Boolean
        Dim blnCorrect As Boolean = True
        Dim objWebClient As System.Net.WebClient
        Dim strHTMLCode As String
        Dim ex As Exception
        ' Stays "N/A" when the network is down and no request is made.
        InternetStatus.strResponse = "N/A"

        If NetworkAvailable() = True Then
            InternetStatus.StatusText = "Network Up"
            InternetStatus.blnAvailable = True

            Try
                objWebClient = New System.Net.WebClient
                strHTMLCode = objWebClient.DownloadString(strURL)
                InternetStatus.strResponse = strHTMLCode

                ' The check is case-sensitive and positional: "OK : logged" succeeds, while "ok :
                ' logged" or " OK : logged" fails.
                If Left(strHTMLCode, 4) = "OK :" Then
                    InternetStatus.StatusText = "websend succesfull"
                    InternetStatus.blnAvailable = True
                Else
                    InternetStatus.StatusText = "websend failed"
                    InternetStatus.blnAvailable = False
                    blnCorrect = False
                End If

            Catch ex

                InternetStatus.StatusText = "Webserver unavailable"
                InternetStatus.blnAvailable = False
                ' The reply text is replaced by the exception message, so the callers store this
                ' text in their status fields.
                InternetStatus.strResponse = "FATAL : Error = " & ex.Message
                blnCorrect = False

            End Try

        Else
            InternetStatus.StatusText = "Network Down"
            InternetStatus.blnAvailable = False
            blnCorrect = False
        End If

        ' The label color follows blnAvailable: green after a reply starting with "OK :",
        ' orange-red otherwise.
        Form1.ToolStripStatusLabel2.Text = InternetStatus.StatusText
        If InternetStatus.blnAvailable Then
            Form1.ToolStripStatusLabel2.BackColor = System.Drawing.Color.DarkSeaGreen
        Else
            Form1.ToolStripStatusLabel2.BackColor = System.Drawing.Color.OrangeRed
        End If
        Form1.Update()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()


        ' Counted on every call, including calls made while the network is down.
        InternetStatus.intHTTPSend += 1

        If blnCorrect = False Then InternetStatus.intHTTPFailed += 1

        Return blnCorrect

    End Function

    Public Sub websend_monitors(ByVal blnStateChanged As Boolean)
        ' websend status of monitors that are not very good
        '
        ' if blnStateChanged is true
        '      list only the statuses that have a state change
        '
        ' if blnStateChanged is false
        '      list every status
        '

        Dim i, intMaxCount As Integer
        Dim blnMonitorChanged As Boolean
        Dim strE As String = ""
        Dim strW As String = ""
        Dim strI As String = ""
        Dim strSeverity As String = "I"

        ' Monitors are numbered from 1 to monitor_count and read through the default property
        ' myPerformance(i).
        intMaxCount = myPerformance.monitor_count

        If intMaxCount <= 0 Then Exit Sub

        ' With blnStateChanged set, a monitor is listed only when monitor_statechanged reports
        ' a change for it.
        For i = 1 To intMaxCount

            blnMonitorChanged = myPerformance.monitor_statechanged(i)

            ' Monitors in the VeryGood state, and any value other than the four constants, add
            ' nothing to the lists.
            Select Case myPerformance(i)
                Case VeryGood
                    ' no action needed
                Case Good
                    If blnStateChanged Then
                        If blnMonitorChanged Then
                            ' Each text is added with a leading space, so two info monitors
                            ' produce " textA textB" and the logged message becomes "OS Monitor
                            ' textA textB".
                            strI = strI & " " & myPerformance.get_monitor_status_text(i)
                        End If
                    Else
                        strI = strI & " " & myPerformance.get_monitor_status_text(i)
                    End If
                Case Weak
                    If blnStateChanged Then
                        If blnMonitorChanged Then
                            strW = strW & " " & myPerformance.get_monitor_status_text(i)
                        End If
                    Else
                        strW = strW & " " & myPerformance.get_monitor_status_text(i)
                    End If
                Case Bad
                    If blnStateChanged Then
                        If blnMonitorChanged Then
                            strE = strE & " " & myPerformance.get_monitor_status_text(i)
                        End If
                    Else
                        strE = strE & " " & myPerformance.get_monitor_status_text(i)
                    End If

            End Select

        Next

        Select Case myPerformance.monitor_highest_severity
            Case Good
                strSeverity = "I"
            Case Weak
                strSeverity = "W"
            Case Bad
                strSeverity = "E"

        End Select

        ' Each nonempty group is logged once with its own severity, errors first, so each call to
        ' Log increments the matching counter and sends one web request.
        If Not strE = "" Then
            If blnStateChanged Then
                Log("OS State Change " & strE, , "E")
            Else
                Log("OS Monitor " & strE, , "E")
            End If
        End If
        If Not strW = "" Then
            If blnStateChanged Then
                Log("OS State Change " & strW, , "W")
            Else
                Log("OS Monitor " & strW, , "W")
            End If
        End If
        If Not strI = "" Then
            If blnStateChanged Then
                Log("OS State Change " & strI, , "I")
            Else
                Log("OS Monitor " & strI, , "I")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Polls the server for a remote command. From a reply containing "OK : Command: SET ", it
    ''' stores the text after that marker up to the first ";" in RemoteCommand.strCommand. It
    ''' returns True without sending when web logging is switched off.
    ''' </summary>
    Function WebCommand() As Boolean

        Dim strURL As String = ""
        Dim strPW As String = "YOUR_WEBLOGGER_PASSWORD"
        Dim strResponse As String
        Dim blnResult As Boolean = True
        Dim intStartSequence As Integer
        Dim intEndSequence As Integer
        Dim strCleanBuffer As String

        If cThisApp.blnSendToWeblogger = False Then Return blnResult

        strURL = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath & _
                   "/remote_command.php?majic=" & strPW & _
                    "&stationcode=" & Uri.EscapeDataString(StationInfo.StationCode)

        If WebSend(strURL) Then

            blnResult = True
            strResponse = InternetStatus.strResponse

            intStartSequence = InStr(strResponse, "OK : Command: SET ")

            If intStartSequence > 0 Then

                ' Mid returns only the characters that exist. For "OK : Command: SET reboot;" (25
                ' chars) the marker is at 1, so the start is 19 and the length is 25 - 1 - 13 =
                ' 11, giving "reboot;".
                strCleanBuffer = Mid(strResponse, _
                                     intStartSequence + _
                                     Len("OK : Command: SET "), _
                                     Len(strResponse) - _
                                     intStartSequence - _
                                     Len("Command: SET "))

                intEndSequence = InStr(strCleanBuffer, ";")
                ' Without a ";" nothing is stored, and RemoteCommand.strCommand keeps its previous
                ' value.
                If intEndSequence > 0 Then
                    strCleanBuffer = Mid(strCleanBuffer, 1, _
                                         intEndSequence - 1)

                    RemoteCommand.strCommand = strCleanBuffer

                End If
            End If

        Else
            blnResult = False

        End If

        ' Written after every poll, including failed ones, so this field shows the last reply of
        ' either WebCommand or MonitorProfileCheck.
        InternetStatus.strCommandStatus = InternetStatus.strResponse

        Return blnResult

    End Function

    ''' <summary>
    ''' Reports the current monitor profile name and version. When the reply contains "OK : Profile
    ''' needs update", the text after it up to the first ";" goes into RemoteCommand.strCommand, the
    ''' same field WebCommand fills. It returns True without sending when web logging is switched
    ''' off.
    ''' </summary>
    Function MonitorProfileCheck() As Boolean

        Dim blnResult As Boolean = True
        Dim strURL As String = ""
        Dim strPW As String = "YOUR_WEBLOGGER_PASSWORD"
        Dim strResponse As String
        Dim intStartSequence As Integer
        Dim intEndSequence As Integer
        Dim strCleanBuffer As String

        If cThisApp.blnSendToWeblogger = False Then Return blnResult

        ' The profile fields are copied into StationInfo before sending, so they change even if
        ' the request fails.
        StationInfo.ProfileName = myPerformance.ProfileName
        StationInfo.ProfileVersion = myPerformance.ProfileVersion

        strURL = cThisApp.webProtocol & AppEnvironment.strHostWebLogger & "/" & AppEnvironment.strWebLoggerPath & _
                    "/monitor_profile.php?" & _
                    "stationcode=" & Uri.EscapeDataString(StationInfo.StationCode) & _
                    "&profilename=" & Uri.EscapeDataString(StationInfo.ProfileName) & _
                    "&profileversion=" & Uri.EscapeDataString(StationInfo.ProfileVersion)

        If WebSend(strURL) Then

            blnResult = True
            strResponse = InternetStatus.strResponse

            intStartSequence = InStr(strResponse, "OK : Profile needs update")

            If intStartSequence > 0 Then

                ' For "OK : Profile needs update reload;" (33 chars) the start is 26 and the
                ' length is 33 - 1 - 13 = 19, giving " reload;". The text is not trimmed, so the
                ' stored command keeps its leading space: " reload".
                strCleanBuffer = Mid(strResponse, _
                                     intStartSequence + _
                                     Len("OK : Profile needs update"), _
                                     Len(strResponse) - _
                                     intStartSequence - _
                                     Len("Command: SET "))

                intEndSequence = InStr(strCleanBuffer, ";")
                If intEndSequence > 0 Then
                    strCleanBuffer = Mid(strCleanBuffer, 1, _
                                         intEndSequence - 1)

                    RemoteCommand.strCommand = strCleanBuffer

                End If
            End If

        Else
            blnResult = False

        End If

        InternetStatus.strCommandStatus = InternetStatus.strResponse

        Return blnResult


    End Function

    ''' <summary>
    ''' IsAvailable only tells whether some network connection is up, not whether the server is
    ''' reachable; WebSend makes no request when this returns False.
    ''' </summary>
    Function NetworkAvailable() As Boolean

        Dim blnResult As Boolean = False

        If My.Computer.Network.IsAvailable Then
            blnResult = True
        End If

        Return blnResult

    End Function

End Module
