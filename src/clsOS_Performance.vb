' Watches local resources and network hosts against configured thresholds, and tracks how long the
' application and the machine were down across restarts. The constructor opens performance
' counters for CPU load, processor queue length and system uptime once, and keeps a flag per
' counter so readers return -1 instead of touching a counter that could not be created. Callers
' register monitors with define_monitor, enable them with start_monitors, then call do_monitor
' with a running minute number. Each due monitor is sampled, and its status moves between OK,
' warning and critical only after repeat_count agreeing readings; the worst status of the run is
' kept. Tick stores the current time and both uptimes in the current user's registry hive, and at
' the next start checkdowntime compares those values with fresh uptimes to derive downtime.
' Per-monitor results are read back through properties indexed from 1.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Public Class clsOS_Performance



  'Private
  ' CPU Performance Counters
  Private cpuUsageCounter As System.Diagnostics.PerformanceCounter
  Private cpuQueueLengthCounter As System.Diagnostics.PerformanceCounter
  Private sysUptimeCounter As System.Diagnostics.PerformanceCounter
  ' Counter flags - Holds state of whether counter was created ok
  Private blnCPU As Boolean
  Private blnCPUQL As Boolean
  Private blnSysUptime As Boolean

  ' State Variables
  Private lngCPUBusyPercentage As Long
  ''' <summary>
  ''' Cached uptimes in seconds: lngAppUptime changes only in AppUptime and lngSysUptime only in
  ''' SysUptime, so AppUptimeSeconds and SysUptimeSeconds return the value from the last refresh,
  ''' not a live reading.
  ''' </summary>
  Private lngSysUptime As Long
  Private lngAppUptime As Long
  ''' <summary>
  ''' Start moment in local time; app uptime is counted from here to Date.Now.
  ''' </summary>
  Private AppStarted As Date

  Private strProcessStatus As String
  Private strProcessSeverity As String
  ''' <summary>
  ''' Worst monitor_status of the latest do_monitor run, 0 to 2, reset to 0 at the start of each
  ''' run.
  ''' </summary>
  Private intHighestSeverity As Integer

  ' Down time collector variables
  Private appdowntime As Long
  ''' <summary>
  ''' Seconds between the last recorded Tick and this start, filled by checkdowntime; they stay 0
  ''' when no restart is detected.
  ''' </summary>
  Private sysdowntime As Long


  Private blnFirstOccurrences As Boolean
  ''' <summary>
  ''' True when at least one monitor changed status during the latest do_monitor run.
  ''' </summary>
  Private blnStateChanged As Boolean

  ''' <summary>
  ''' Gate for do_monitor: start_monitors sets it only when monitors exist, and stop_monitors and
  ''' clear_monitors clear it.
  ''' </summary>
  Private blnActivated As Boolean

  ' Monitor Variables
  Private cProfileName As String = "unset"
  Private cProfileVersion As String = "unset"


  'Collector Structure
  Private Structure Scheduler_Struct
    Dim TimeTo_Collect As Long
    Dim Collect_Every As Integer
    Dim TimeTo_xx As Long
    Dim xx_Every As Integer

  End Structure
  Private Scheduler As Scheduler_Struct
  Structure Collector_Struct
    Dim lngCPUBusyPercent As Long
    Dim lngCPUQueueLength As Long

  End Structure
  ' Monitor List Structure
  Structure MonitorList_Struct
    Dim type As String      'type of object to monitor
    Dim name As String      ' Monitor Name displayed
    Dim instance As String  ' instance of typed object, ie drive letter, pid ect
    Dim current As Long     ' current value, read from counter
    ' Warning
    Dim warning As Integer
    Dim critical As Integer


    ' Monitor texts
    Dim critical_text As String
    Dim warning_text As String
    Dim ok_text As String


    Dim monitor_status As Integer         '-1=init 0=OK, 1=Warning 2=Critical
    Dim monitor_status_text As String
    Dim unit As String                    'unit - ie MB, %

    Dim occurrences As Integer            'NOT USED !!!
    ''' <summary>
    ''' Consecutive-reading counters per status: the first to reach repeat_count switches
    ''' monitor_status, and a switch zeroes the other two.
    ''' </summary>
    Dim occ_normal As Integer
    Dim occ_warning As Integer
    Dim occ_error As Integer
    Dim repeat_count As Integer            'number of repeats for monitor

    ''' <summary>
    ''' Starts at -1, so the first status other than -1 counts as a change.
    ''' </summary>
    Dim last_monitor_status As Integer
    Dim state_changed As Boolean
    Dim interval As Integer               'interval of minutes between monitor

  End Structure
  ''' <summary>
  ''' Grows by one element per define_monitor call and is reset to Nothing by clear_monitors;
  ''' Nothing means no monitors are defined.
  ''' </summary>
  Private MonitorList() As MonitorList_Struct


  ''' <summary>
  ''' Each counter is created in its own Try, so a missing category or counter disables only that
  ''' reading. The first NextValue primes the counter, because rate counters such as % Processor
  ''' Time return 0 on their first sample. SysUptime must run before checkdowntime, which compares
  ''' the fresh system uptime with the registry copy. lngAppUptime is still 0 at that point, so any
  ''' stored app uptime marks a restart.
  ''' </summary>
  Public Sub New()

    Try

      cpuUsageCounter = New System.Diagnostics.PerformanceCounter("Processor", "% Processor Time", "_Total")
      Dim i As Integer = cpuUsageCounter.NextValue() ' first measurement
      blnCPU = True

    Catch
      blnCPU = False

    End Try

    Try
      cpuQueueLengthCounter = New System.Diagnostics.PerformanceCounter("System", "Processor Queue Length", "")
      Dim i As Integer = cpuQueueLengthCounter.NextValue() ' first measurement
      blnCPUQL = True
    Catch err As Exception

      Debug.Print(err.Message)
      blnCPUQL = False

    End Try

    Try

      sysUptimeCounter = New System.Diagnostics.PerformanceCounter("System", "System Up Time")
      Dim i As Long = sysUptimeCounter.NextValue() ' first measurement
      blnSysUptime = True

    Catch
      blnSysUptime = False

    End Try

    SysUptime()
    AppStarted = Date.Now


    checkdowntime()

    strProcessSeverity = "I"
    strProcessStatus = ""
    intHighestSeverity = 0

  End Sub

  ''' <summary>
  ''' Drops every definition and deactivates monitoring; start_monitors then has no effect until
  ''' define_monitor is called again.
  ''' </summary>
  Public Function clear_monitors() As Boolean

    If IsNothing(MonitorList) Then
      'do nothing

    Else
      MonitorList = Nothing
    End If



    blnActivated = False

    Return True

  End Function
  ''' <summary>
  ''' Activates only when at least one monitor is defined, yet returns True even when nothing was
  ''' activated.
  ''' </summary>
  Public Function start_monitors() As Boolean
    'only activate if monitored items defined
    If Not IsNothing(MonitorList) Then
      blnActivated = True
    End If
    Return True

  End Function
  Public Function stop_monitors() As Boolean

    blnActivated = False

    Return True

  End Function

  ''' <summary>
  ''' Appends the monitor at the end of MonitorList, so its 1-based index for the read properties
  ''' equals the number of monitors defined so far. error_message serves as both the warning and the
  ''' critical text. interval must not be 0, because do_monitor computes intMinute Mod interval.
  ''' </summary>
  Public Function define_monitor(ByVal interval As Integer, _
                                ByVal RepeatCount As Integer, _
                                ByVal name As String, _
                                ByVal type As String, _
                                ByVal instance As String, _
                                ByVal Unit As String, _
                                ByVal warning As Integer, _
                                ByVal critical As Integer, _
                                ByVal ok_message As String, _
                                ByVal error_message As String) As Boolean

    If IsNothing(MonitorList) Then
      ReDim MonitorList(0)

    Else
      ' ReDim Preserve copies the existing entries into an array one element longer.
      ReDim Preserve MonitorList(UBound(MonitorList) + 1)
    End If

    With MonitorList(UBound(MonitorList))
      .interval = interval
      .repeat_count = RepeatCount
      .name = name
      .type = type
      .instance = instance
      .unit = Unit
      .warning = warning
      .critical = critical
      .ok_text = ok_message
      .warning_text = error_message
      .critical_text = error_message

      .last_monitor_status = -1
      .monitor_status = -1                    'init value - monitor not run yet

    End With

    define_monitor = True

  End Function      ' public function definemonitor()

  ' ######## Tick ######################
  ' Called each minute - updates new minute to registry
  Public Sub Tick()

    Dim lngNow As Long
    ' One timestamp is used for both records so that App and System agree. Uptimes are written
    ' from the cached values, so running do_monitor (or reading an uptime string) beforehand keeps
    ' them current.
    lngNow = UnixSeconds()

    SetAbstime("App", lngNow)
    SetAbstime("System", lngNow)

    SetUptime("App", AppUptimeSeconds())

    SetUptime("System", SysUptimeSeconds())

  End Sub

  ' Ping a list of servers, return i/n alive
  Public Function PingServerList(ByVal strServerList As String, ByRef strStatus As String) As Long

    ' Counts the hosts that reply from a semicolon-separated list. For 'a;b;c' with b silent, it
    ' returns 2 and strStatus becomes ' b:FAIL'.
    Dim i As Integer = 0
    strStatus = ""

    Dim n As Integer
    Dim strServer As String

    Dim entries() As String
    entries = Split(strServerList, ";")
    n = entries.Count

    For Each strServer In entries

      If PingServer(strServer) = 1 Then
        i += 1
      Else
        strStatus = strStatus & " " & strServer & ":FAIL"
      End If

    Next


    'Now i holds the number of replying servers, and n the total
    If i = n Then

      strStatus = "OK"
    End If

    Return i

  End Function

  ' ### PingServer ########################
  ' #
  ' # Return : 0=NoResp
  ' #          1=OK
  ' #######################################
  Public Function PingServer(ByVal Address As String) As Long

    ' Waits up to 4000 ms for a reply, and any exception, such as an unresolvable host name, is
    ' reported as no response, so callers see only 0 or 1.
    Try
      If My.Computer.Network.Ping(Address, 4000) Then
        Return 1
      Else
        Return 0
      End If

    Catch ex As Exception
      Return 0
    End Try

  End Function      ' public function ping_server()

  ''' <summary>
  ''' Downtime found by checkdowntime, either at construction or at its last explicit call.
  ''' </summary>
  Public ReadOnly Property GetAppDowntime() As Long
    Get
      Return appdowntime

    End Get
  End Property

  Public ReadOnly Property GetAppDowntimeString() As String
    Get
      ' The same value shown as days followed by hh:mm:ss.
      Return TimeSecondToString(appdowntime)
    End Get
  End Property

  Public ReadOnly Property GetSysDowntime() As Long
    Get
      Return sysdowntime

    End Get
  End Property

  Public ReadOnly Property GetSysDowntimeString() As String
    Get
      Return TimeSecondToString(sysdowntime)
    End Get
  End Property


  ''' <summary>
  ''' A stored uptime at least as large as the current uptime means the counter restarted since the
  ''' last Tick, so the gap is the time since that Tick's stored absolute time. Example: Tick stored
  ''' Abstime_App 1000 and Uptime_App 600; after a restart the app uptime is 0, 600 &gt;= 0 holds,
  ''' and at now = 1300 appdowntime becomes 300. If the counter did not restart, the stored uptime
  ''' is below the current one and the field keeps its value.
  ''' </summary>
  Public Sub checkdowntime()

    Dim lngNow As Long
    lngNow = UnixSeconds()

    Dim lngAppAbstime As Long
    ' A missing key or value yields Nothing, which becomes 0 on conversion to Long.
    lngAppAbstime = GetAbstime("App")

    'Check if process has run for at least one collection
    Dim lngAppUptimereg As Long
    lngAppUptimereg = GetUptime("App")
    Dim lngAppUptime As Long = AppUptimeSeconds()

    If lngAppUptimereg >= lngAppUptime Then
      appdowntime = lngNow - lngAppAbstime

    End If

    ' The same test for the machine. SysUptimeSeconds is -1 when the uptime counter is
    ' unavailable, so the comparison holds for any non-negative stored value.
    Dim lngSysabstime As Long = GetAbstime("System")

    'Check if system has run for at least one collection

    ' read last minutecount from registry

    Dim lngSysreg_uptime As Long = GetUptime("System")

    ' System start printed in seconds
    Dim lngSystemstart As Long = SysUptimeSeconds()

    ' Check if system has run for at least one collection
    If lngSysreg_uptime >= lngSystemstart Then
      sysdowntime = lngNow - lngSysabstime

    End If

  End Sub


  ''' <summary>
  ''' Values live under HKEY_CURRENT_USER as Abstime_&lt;item&gt; and Uptime_&lt;item&gt;, so each
  ''' Windows user keeps separate records. Value is passed as a Double, which the registry API
  ''' stores as a string; GetAbstime and GetUptime convert the returned object back to Long
  ''' implicitly.
  ''' </summary>
  Public Sub SetAbstime(ByVal strItem As String, ByVal Value As Double)

    Dim key As String = "Software\VELSAVIO\Monitor\Uptimes"

    Dim ValueName As String = "Abstime_" & strItem
    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\" & key, ValueName, Value)

  End Sub

  Public Function GetAbstime(ByVal strItem As String) As Long

    Dim Key As String = "Software\VELSAVIO\Monitor\Uptimes"
    Dim ValueName As String = "Abstime_" & strItem

    Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & Key, ValueName, Nothing)

  End Function

  Public Function GetUptime(ByVal strItem As String) As Long

    Dim key As String = "Software\VELSAVIO\Monitor\Uptimes"
    Dim ValueName As String = "Uptime_" & strItem

    Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & key, ValueName, Nothing)

  End Function
  Public Sub SetUptime(ByVal strItem As String, ByVal Value As Double)

    Dim key As String = "Software\VELSAVIO\Monitor\Uptimes"

    Dim ValueName As String = "Uptime_" & strItem
    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\" & key, ValueName, Value)

  End Sub

  ''' <summary>
  ''' Samples every monitor whose interval divides intMinute; with interval 5 it runs at minutes 0,
  ''' 5 and 10. Uptimes are refreshed once before the loop, so APPUPTIME and SYSUPTIME monitors and
  ''' a later Tick see current values. intHighestSeverity is reset even when monitoring is off, so
  ''' it then reads 0.
  ''' </summary>
  Public Sub do_monitor(ByVal intMinute As Integer)

    Dim tmp_current As Long
    Dim tmp_status_text As String = ""

    intHighestSeverity = 0
    If Not blnActivated Then
      Return
    End If

    If Not IsNothing(MonitorList) Then

      ' Update App Uptime
      AppUptime()

      ' Update System Uptime
      SysUptime()

      blnFirstOccurrences = False
      blnStateChanged = False
      For intMonitor As Integer = 0 To UBound(MonitorList)

        'Check if monitor is to run
        With MonitorList(intMonitor)

          ' Integer Mod 0 throws, so every defined interval must be non-zero.
          If intMinute Mod .interval = 0 Then
            ' Collect current values
            Select Case .type
              Case "MEM"
                tmp_current = AvailableMemoryMB()
              Case "PROCESS"
                tmp_current = Monitor_Process(.instance)
              Case "APPUPTIME"
                tmp_current = AppUptimeSeconds
              Case "SYSUPTIME"
                tmp_current = SysUptimeSeconds
              Case "CPU_BUSY"
                tmp_current = cpubusy_percentage()
              Case "CPU_QL"
                tmp_current = cpuQL()
              Case "DISK_FREEMB"
                tmp_current = Drive_FreeMB(.instance)
              Case "PING"
                tmp_current = PingServer(.instance)
              Case "PINGLIST"
                tmp_current = PingServerList(.instance, tmp_status_text)
                ' The failure list replaces both texts on every PINGLIST run, but it reaches
                ' monitor_status_text only when the status changes.
                .warning_text = tmp_status_text
                .critical_text = tmp_status_text

            End Select   ' CASE .type

            .current = tmp_current
            .state_changed = False

            ' #####################################################################
            ' EVALUATION
            ' ####################################################################
            ' ### Only a critical defined - THEN Only check Critical
            ' All necessary compared, no adjustments below


            ' #############3 Only CRITICAL defined ####################
            If .warning = -1 And .critical > -1 Then 'Critical defined only
              ' Exact-match mode: critical holds the expected value, and any other reading counts
              ' toward critical. Example: PROCESS with critical 1 and repeat 2 turns critical
              ' after two runs that each find 0 or 2 instances.
              If tmp_current <> .critical Then
                .occ_error = .occ_error + 1
                If .occ_error >= .repeat_count Then
                  .monitor_status = 2

                End If

              Else
                .occ_normal = .occ_normal + 1
                If .occ_normal >= .repeat_count Then
                  .monitor_status = 0

                End If

              End If

              ' ### All 3 equal: Normal only, no warning, no critical ###
            ElseIf .warning = .critical Then
              ' Equal thresholds: a reading equal to them counts toward critical, and anything
              ' else toward OK. For example, PING with warning and critical both 0 goes critical
              ' after repeat_count unanswered pings. Both thresholds at -1 also land here, because
              ' the first test needs critical above -1.
              If tmp_current = .warning Then
                .occ_error = .occ_error + 1
                If .occ_error >= .repeat_count Then
                  .monitor_status = 2
                End If
              Else
                .occ_normal = .occ_normal + 1
                If .occ_normal >= .repeat_count Then
                  .monitor_status = 0
                End If

              End If

              ' Warning < Critical : Increase values means worse
            ElseIf .warning < .critical Then
              ' Rising-is-worse mode, for example CPU_BUSY with warning 80 and critical 95. A
              ' critical reading that has not yet repeated often enough may still set warning when
              ' one more warning reading would reach repeat_count: with repeat 3 and occ_warning
              ' 2, a reading of 97 gives status 1.
              If tmp_current >= .critical Then
                .occ_error = .occ_error + 1
                If .occ_error >= .repeat_count Then
                  .monitor_status = 2
                Else
                  If .occ_warning + 1 >= .repeat_count Then
                    .monitor_status = 1
                  End If

                End If

              ElseIf tmp_current >= .warning Then
                .occ_warning = .occ_warning + 1
                If .occ_warning >= .repeat_count Then
                  .monitor_status = 1
                End If

              Else
                .occ_normal = .occ_normal + 1
                If .occ_normal >= .repeat_count Then
                  .monitor_status = 0
                Else
                  ' The same lookahead applies on the way down: with repeat 3 and occ_warning 2
                  ' while critical, a reading of 50 sets warning before three OK readings are
                  ' counted.
                  If .occ_warning + 1 >= .repeat_count Then
                    .monitor_status = 1
                  End If

                End If

              End If

              ' ### Warning > Critical: Decrease means worse ###
            Else  ' .warning > .critical: 
              ' Falling-is-worse mode, for example DISK_FREEMB with warning 1000 and critical 500:
              ' 400 counts toward critical, 800 toward warning and 2000 toward OK, with the same
              ' lookahead as above.
              If tmp_current <= .critical Then
                .occ_error = .occ_error + 1
                If .occ_error >= .repeat_count Then
                  .monitor_status = 2
                Else
                  If .occ_warning + 1 >= .repeat_count Then
                    .monitor_status = 1
                  End If

                End If

              ElseIf tmp_current <= .warning Then
                .occ_warning = .occ_warning + 1
                If .occ_warning >= .repeat_count Then
                  .monitor_status = 1
                End If

              Else
                .occ_normal = .occ_normal + 1
                If .occ_normal >= .repeat_count Then
                  .monitor_status = 0
                Else
                  If .occ_warning + 1 >= .repeat_count Then
                    .monitor_status = 1
                  End If

                End If

              End If


              ' If state has changed since last, update parameters
            End If

            ' Only a change of status updates the text and counters, and the counters for the
            ' other two statuses are zeroed so that a new transition needs repeat_count fresh
            ' readings. Example with repeat 2 and warning 80 below critical: readings 85 and 85
            ' raise occ_warning to 2, the status turns 1, and occ_normal and occ_error restart
            ' from 0.
            If .monitor_status <> .last_monitor_status Then
              blnStateChanged = True
              .state_changed = True
              Select Case .monitor_status
                Case 0
                  .monitor_status_text = .ok_text
                  .occ_warning = 0
                  .occ_error = 0
                Case 1
                  .monitor_status_text = .warning_text
                  .occ_normal = 0
                  .occ_error = 0
                Case 2
                  .monitor_status_text = .critical_text
                  .occ_normal = 0
                  .occ_warning = 0
              End Select

              .last_monitor_status = .monitor_status
            End If

            ' Runs for every evaluated monitor, changed or not; status -1 never raises the
            ' maximum, since the maximum starts at 0.
            Highest_Severity(.monitor_status)

          End If      '  If .interval = 0 Then

        End With    ' With MonitorList
      Next
    End If    ' If MonitorList Is Nothing

  End Sub
  'end public sub do_monitor

  Private Function Monitor_Process(ByVal strProcessName As String) As Long

    ' Counts running processes with a matching name; the name is given without the .exe extension,
    ' and 0 means none is running.
    Return System.Diagnostics.Process.GetProcessesByName(strProcessName).Count()

  End Function
  ' #######################  Private Highest_Severity(ByVal intStatus As Integer) ########
  ' # Checks the current severity, and update global variables
  ' #
  ' ###############################################################################
  Private Sub Highest_Severity(ByVal intStatus As Integer)

    If intStatus > intHighestSeverity Then
      intHighestSeverity = intStatus
    End If
  End Sub
  Public ReadOnly Property monitor_StateChanged() As Boolean
    Get
      Return blnStateChanged

    End Get

  End Property

  Public ReadOnly Property monitor_firstoccurrences() As Boolean
    Get
      Return blnFirstOccurrences

    End Get

  End Property

  Public ReadOnly Property monitor_highest_severity() As Integer
    Get
      Return intHighestSeverity

    End Get

  End Property

  Public ReadOnly Property monitor_count() As Integer
    Get
      If Not IsNothing(MonitorList) Then
        Return UBound(MonitorList) + 1
      Else
        Return 0
      End If
    End Get

  End Property

  ''' <summary>
  ''' Default property, so an instance can be indexed directly. Like the properties below, it takes
  ''' a 1-based index and reads MonitorList(intMonitor - 1), so 0 or a value above monitor_count
  ''' throws. -1 means no list, or a monitor not yet evaluated.
  ''' </summary>
  Default Public ReadOnly Property monitor_severity(ByVal intMonitor As Integer) As Integer
    Get

      If Not IsNothing(MonitorList) Then
        Return MonitorList(intMonitor - 1).monitor_status
      Else
        Return -1
      End If

    End Get
  End Property

  Public ReadOnly Property get_monitor_currentvalue(ByVal intMonitor As Integer) As Long
    Get

      If Not IsNothing(MonitorList) Then
        Return MonitorList(intMonitor - 1).current
      Else
        Return -1
      End If

    End Get
  End Property

  Public ReadOnly Property monitor_statechanged(ByVal intMonitor As Integer) As Boolean
    Get

      If Not IsNothing(MonitorList) Then
        Return MonitorList(intMonitor - 1).state_changed
      Else
        Return False
      End If

    End Get

  End Property
  Public ReadOnly Property get_monitor_name(ByVal intMonitor As Integer) As String
    Get

      If Not IsNothing(MonitorList) Then
        Return MonitorList(intMonitor - 1).name
      Else
        Return "Not Defined"

      End If

    End Get

  End Property

  Public ReadOnly Property monitor_occurrences(ByVal intMonitor As Integer) As Integer
    Get

      If Not IsNothing(MonitorList) Then
        Return MonitorList(intMonitor - 1).occurrences

      Else
        Return -1

      End If

    End Get

  End Property
  Public ReadOnly Property get_monitor_type(ByVal intMonitor As Integer) As String
    Get

      If Not IsNothing(MonitorList) Then
        Return MonitorList(intMonitor - 1).type
      Else
        Return "Not Defined"
      End If

    End Get

  End Property

  ''' <summary>
  ''' Rebuilds a definition line. PINGLIST keeps its semicolon list as the instance; for
  ''' single-instance types, spaces are written as % so the value stays one field; other types need
  ''' only the type.
  ''' </summary>
  Public ReadOnly Property monitor_INI_Monitor(ByVal intMonitor As Integer) As String
    Get

      If Not IsNothing(MonitorList) Then

        With MonitorList(intMonitor - 1)
          Select Case .type
            Case "PINGLIST"
                'INI-format
                Return .type & "," &
                        Replace(.name, " ", "%") & "," &
                                .instance

            Case "PING", "PROCESS", "DISK_FREEMB"

                ' type, instance
                Return .type & "," & Replace(.instance, " ", "%")

              Case Else
                Return .type


          End Select    ' Case .type

        End With

      Else
        Return "Not Defined"

      End If

    End Get

  End Property

  Public ReadOnly Property monitor_INI_Parameter(ByVal intMonitor As Integer) As String
    Get

      If Not IsNothing(MonitorList) Then

        With MonitorList(intMonitor - 1)
          ' Order is warning, critical, interval, repeat count, for example '80,95,5,3'.
          Return .warning & "," & .critical & "," & .interval & "," & .repeat_count

        End With

      Else
        Return "Not Defined"

      End If

    End Get

  End Property
  Public ReadOnly Property get_monitor_CLI(ByVal intMonitor As Integer) As String
    Get

      If Not IsNothing(MonitorList) Then

        With MonitorList(intMonitor - 1)
          ' Builds a command that recreates this monitor, with spaces in name and instance encoded
          ' as %; ERROR carries the critical threshold.
          Return "MONITOR ADD " & .type & " NAME=" & Replace(.name, " ", "%") & " INSTANCE=" & Replace(.instance, " ", "%") & " WARNING=" & .warning & " ERROR=" & .critical & " INTERVAL=" & .interval & " REPEATCOUNT=" & .repeat_count

        End With

      Else
        Return "Not Defined"

      End If

    End Get

  End Property
  Public ReadOnly Property get_monitor_status_text(ByVal intMonitor As Integer) As String
    Get
      Dim Value As String

      If Not IsNothing(MonitorList) Then

        With MonitorList(intMonitor - 1)

          ' The text depends on the type. Value-only types show name, value and unit, for example
          ' 'CPU  42% ' followed by the status text. PING omits the value, since it is only 0 or
          ' 1, and PINGLIST shows the name and its failure-list text.
          Select Case .type
          ' ### No instance, no criticals  ######
            Case "SYSUPTIME", "MEM", "CPU_BUSY", "CPU_QL", "APPUPTIME"
              Value = .name & "  " & .current & .unit & " " & _
                      .monitor_status_text

              ' ### Instance and criticals added text replesentation ######
            Case "PING"
              Value = .name & " " & .instance & " " & _
                      .monitor_status_text

              ' ### Instance and criticals added text representations , NO VALUE ######
            Case "PINGLIST"
              Value = .name & " " & .monitor_status_text

            Case Else
              Value = .name & " " & .instance & " " & _
                      .current & .unit & " " & _
                      .monitor_status_text

              ' ### Instance and criticals added text representations ######

          End Select   ' Case .type

          ' Until the first status is reached, the line is only the name followed by '...'.
          If .monitor_status = -1 Then
            Value = .name & " ..."

          End If

        End With

      Else
        Value = "not defined"

      End If

      Return Value

    End Get

  End Property
  ' ############## ProcessSeverity ################################
  ' # Read current status of process, return status
  ' # 
  ' ###################################################
  Public ReadOnly Property ProcessSeverity() As String
    Get
      'clean for perfomance/enviroment info
      Return strProcessSeverity

    End Get

  End Property

  Private Sub AppUptime()

    ' Refreshes the cached app uptime; do_monitor and AppUptimeString call it.
    lngAppUptime = DateDiff(DateInterval.Second, AppStarted, Date.Now)

  End Sub

  Public Function UnixSeconds() As Long

    ' Counts seconds since 1970 in UTC, so a daylight-saving or time zone change between two of
    ' these values does not shift their difference. In this class only such differences are used.
    UnixSeconds = DateDiff(DateInterval.Second, New System.DateTime(1970, 1, 1, 0, 0, 0, 0), Date.UtcNow)

  End Function
  Public ReadOnly Property AppUptimeSeconds() As Long
    Get
      Return lngAppUptime

    End Get
  End Property
  Public ReadOnly Property AppUptimeString() As String
    Get

      ' Refreshes first, then splits the seconds into days and hh:mm:ss; 90061 seconds gives '1
      ' 01:01:01'.
      AppUptime()

      Dim Days, Hour, Minute As Long
      Dim sec As Long = lngAppUptime
      Days = sec \ 86400
      sec = sec - Days * 86400
      Hour = sec \ 3600
      sec = sec - Hour * 3600

      Minute = sec \ 60
      sec = sec - Minute * 60

      AppUptimeString = Days & " " & Format(Hour, "00") & ":" & Format(Minute, "00") & ":" & Format(sec, "00")
    End Get

  End Property

  Public Function TimeSecondToString(ByVal Seconds As Long) As String

    ' Same split for any second count; 3725 gives '0 01:02:05'.
    Dim Days, Hour, Minute As Long

    Days = Seconds \ 86400
    Seconds = Seconds - Days * 86400
    Hour = Seconds \ 3600
    Seconds = Seconds - Hour * 3600
    Minute = Seconds \ 60
    Seconds = Seconds - Minute * 60

    TimeSecondToString = Days & " " & Format(Hour, "00") & ":" & _
               Format(Minute, "00") & ":" & _
               Format(Seconds, "00")

  End Function
  ' #############3 sysubtime ################
  ' # Get the system uptime from performance counter
  ' # Set same valube in lngSysuptime, 
  ' # if blnSysUptime missing, return -1
  ' # 
  ' ############################################
  Private Sub SysUptime()

    If blnSysUptime Then
      ' NextValue returns a Single in seconds, which is rounded into the Long cache.
      lngSysUptime = sysUptimeCounter.NextValue
    Else
      lngSysUptime = -1

    End If
  End Sub

  Public ReadOnly Property SysUptimeSeconds() As Long
    Get
      Return lngSysUptime

    End Get
  End Property
    Public ReadOnly Property SysUptimeString() As String
        Get
            ' Refreshes the counter reading before formatting with Mod steps; for non-negative
            ' values the result matches TimeSecondToString.
            SysUptime()

            Dim Days, Hour, Minute, Second As Long
            Dim sec As Long = lngSysUptime
            Days = sec \ 86400
            sec = sec Mod (86400)
            Hour = sec \ 3600
            sec = sec Mod (3600)
            Minute = sec \ 60
            sec = sec Mod (60)
            Second = sec

            SysUptimeString = Days & " " & Format(Hour, "00") & ":" & _
                       Format(Minute, "00") & ":" & Format(Second, "00")
        End Get
    End Property


    Public Function AvailableMemoryMB() As Long
        With My.Computer.Info
            ' Bytes divided by 1024^2 give a Double, which is rounded when returned as Long;
            ' 2147483648 bytes gives 2048.
            Return .AvailablePhysicalMemory / (1024 ^ 2)
        End With
    End Function

    Public ReadOnly Property PhysicalMemoryMB() As Integer
        Get
            With My.Computer.Info
                Return .TotalPhysicalMemory / (1024 ^ 2)
            End With
        End Get
    End Property

    Public ReadOnly Property DriveC_FreeMB() As Integer
        Get
            Dim d As IO.DriveInfo
            ' Where there is no drive C: (as under Mono), the free space is unknown: -1.
            Try
                d = My.Computer.FileSystem.GetDriveInfo("C:\")
                Return d.TotalFreeSpace / (1024 ^ 2)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>
    ''' drive is the instance text of a DISK_FREEMB monitor, such as 'D:\'; -1 stands for a drive
    ''' whose free space cannot be read, for example one that is not ready.
    ''' </summary>
    Private Function Drive_FreeMB(ByVal drive As String) As Long
        Dim d As IO.DriveInfo
        d = My.Computer.FileSystem.GetDriveInfo(drive)
        Try
            Return CInt(d.TotalFreeSpace / (1024 ^ 2))
        Catch ex As Exception
            Return -1
        End Try
    End Function


    Private Function cpubusy_percentage() As Long
        If blnCPU Then
            ' Each NextValue reports the average load since the previous call, so the value covers
            ' the span since the last CPU_BUSY run or since construction.
            Return CInt(cpuUsageCounter.NextValue)
        Else
            Return -1

        End If

    End Function
    Private Function cpuQL() As Long
        If blnCPUQL Then
            ' -1 from either reader means the counter could not be opened in the constructor.
            Return CInt(cpuQueueLengthCounter.NextValue)
        Else
            Return -1

        End If

    End Function

    ''' <summary>
    ''' Free-text labels kept for the caller; both default to 'unset'.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Return cProfileName
        End Get
        Set(ByVal value As String)
            cProfileName = value
        End Set
    End Property

    Public Property ProfileVersion() As String
        Get
            Return cProfileVersion
        End Get
        Set(ByVal value As String)
            cProfileVersion = value
        End Set
    End Property

End Class
