''' <summary>
''' Loads the monitor profile: the file monitor_parameters.txt in the settings folder, one MONITOR
''' command a line, as frmListProfile lists it.
''' </summary>
Module mod_MonitorParams

    ''' <summary>
    ''' Hands each line of the profile to cli_main with its line number. Without the file the
    ''' monitors stay as they are.
    ''' </summary>
    Public Sub read_params()
        Dim strProfile As String = cThisApp.strSettingsFolder & "\monitor_parameters.txt"
        If Not My.Computer.FileSystem.FileExists(strProfile) Then
            Log("Monitor profile " & strProfile & " not found", "Program", "W")
            Return
        End If
        Dim strLines() As String = System.IO.File.ReadAllLines(strProfile)
        For intLine As Integer = 1 To strLines.Length
            cli_main(strLines(intLine - 1), intLine)
        Next
    End Sub

    ''' <summary>
    ''' Asks the web logger about the loaded profile, logs its answer, then reloads the profile and
    ''' redraws Form1.
    ''' </summary>
    Public Sub read_params_web()
        MonitorProfileCheck()
        Log("Monitor profile check : " & InternetStatus.strCommandStatus)
        read_params()
        Form1.display_general()
        Form1.display_monitors()
    End Sub

End Module
